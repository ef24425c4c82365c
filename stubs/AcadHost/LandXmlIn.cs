// The host's LandXML import (Civil 3D's -LANDXMLIN, command-line form): reads a LandXML 1.2 file and creates
// in the drawing its alignments (lines, curves and spirals of CoordGeom, stationed from staStart), their
// profiles (ProfAlign as a finished-ground profile with PVIs and parabolic or circular curves, ProfSurf as an
// existing-ground profile through its points), its TIN surfaces (points and faces) and its COGO points, each
// named CgPoints group becoming a point group. Coordinates in the file are "northing easting [elevation]".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace AcadHost
{
    public static class LandXmlInCommand
    {
        [CommandMethod("-LANDXMLIN")]
        public static void LandXmlIn()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            var r = doc.Editor.GetString(new PromptStringOptions("\nEnter LandXML file name: ") { AllowSpaces = true });
            if (r.Status != PromptStatus.OK) return;
            var path = r.StringResult.Trim().Trim('"');
            if (!File.Exists(path)) { doc.Editor.WriteMessage("\nLandXML file not found: " + path + "\n"); return; }
            doc.Editor.WriteMessage("\n" + Import(doc.Database, path) + "\n");
        }

        static IEnumerable<XElement> Kids(XElement e, string name) => e.Elements().Where(x => x.Name.LocalName == name);
        static XElement Kid(XElement e, string name) => Kids(e, name).FirstOrDefault();
        static double Num(string s) => double.Parse(s, CultureInfo.InvariantCulture);
        static double[] Nums(string s) => s.Split(new[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries).Select(Num).ToArray();
        /// <summary>A "northing easting" element as (easting, northing).</summary>
        static double[] EN(XElement e) { var v = Nums(e.Value); return new[] { v[1], v[0] }; }
        static double Angle(double[] from, double[] to) => Math.Atan2(to[1] - from[1], to[0] - from[0]);
        /// <summary>
        /// LandXML writes INF for the radius at the straight end of a spiral; that end, like a
        /// missing radius attribute, is passed on here as radius 0.
        /// </summary>
        static double Radius(string s) => s == null || s.Trim().ToUpperInvariant() == "INF" ? 0 : Num(s);

        /// <summary>Imports the file into the drawing; returns what was made.</summary>
        public static string Import(Database db, string path)
        {
            var root = XDocument.Load(path).Root;
            var civil = CivilDocument.GetCivilDocument(db);
            var ms = (BlockTableRecord)((BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead))[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);
            int nAl = 0, nProf = 0, nPts = 0, nGroups = 0;
            foreach (var ae in root.Descendants().Where(x => x.Name.LocalName == "Alignment"))
            {
                var id = Alignment.Create(civil, (string)ae.Attribute("name") ?? "Alignment - (" + (nAl + 1) + ")", ObjectId.Null, "0", "", "");
                var al = (Alignment)id.GetObject(OpenMode.ForWrite);
                al.StartingStation = ae.Attribute("staStart") != null ? Num((string)ae.Attribute("staStart")) : 0;
                al.Description = (string)ae.Attribute("desc") ?? "";
                var geom = Kid(ae, "CoordGeom");
                if (geom != null) foreach (var g in geom.Elements()) al.Entities.Add(Definition(g));
                nAl++;
                foreach (var pe in Kids(ae, "Profile"))
                {
                    foreach (var pa in Kids(pe, "ProfAlign")) { ms.AppendEntity(ProfAlign(pa, id)); nProf++; }
                    foreach (var ps in Kids(pe, "ProfSurf")) { ms.AppendEntity(ProfSurf(ps, id)); nProf++; }
                }
            }
            int nSurf = TinSurface.CreateFromLandXml(db, path).Count;
            foreach (var cps in root.Descendants().Where(x => x.Name.LocalName == "CgPoints"))
            {
                var numbers = new List<uint>();
                foreach (var cp in Kids(cps, "CgPoint"))
                {
                    var v = Nums(cp.Value);
                    if (v.Length < 2) continue;
                    var pid = civil.CogoPoints.Add(new Point3d(v[1], v[0], v.Length > 2 ? v[2] : double.NaN), true);
                    var p = (CogoPoint)pid.GetObject(OpenMode.ForWrite);
                    p.PointName = (string)cp.Attribute("name") ?? "";
                    p.RawDescription = (string)cp.Attribute("desc") ?? (string)cp.Attribute("code") ?? "";
                    numbers.Add(p.PointNumber);
                    nPts++;
                }
                var name = (string)cps.Attribute("name");
                if (string.IsNullOrEmpty(name) || numbers.Count == 0) continue;
                var groups = civil.PointGroups;
                if (!groups.Contains(name)) { groups.Add(name); nGroups++; }
                var pg = (PointGroup)groups[name].GetObject(OpenMode.ForWrite);
                pg.SetQuery(new StandardPointGroupQuery { IncludeNumbers = string.Join(",", new[] { pg.IncludeNumbers }.Where(s => !string.IsNullOrEmpty(s)).Concat(numbers.Select(n => n.ToString()))) });
            }
            return "LandXML " + Path.GetFileName(path) + ": " + nAl + " alignment(s), " + nProf + " profile(s), " + nSurf + " surface(s), " + nPts + " point(s), " + nGroups + " point group(s) imported.";
        }

        /// <summary>One Line, Curve or Spiral of CoordGeom, placed at its own start point and direction.</summary>
        static AlignmentEntityDefinition Definition(XElement g)
        {
            var start = EN(Kid(g, "Start"));
            var turn = string.Equals((string)g.Attribute("rot"), "cw", StringComparison.OrdinalIgnoreCase) ? "Right" : "Left";
            switch (g.Name.LocalName)
            {
                case "Line":
                    {
                        var end = EN(Kid(g, "End"));
                        return new AlignmentEntityDefinition { Type = AlignmentEntityType.Line, Start = start, End = end };
                    }
                case "Curve":
                    {
                        var c = EN(Kid(g, "Center")); var end = EN(Kid(g, "End"));
                        double radius = g.Attribute("radius") != null ? Num((string)g.Attribute("radius")) : Math.Sqrt(Math.Pow(start[0] - c[0], 2) + Math.Pow(start[1] - c[1], 2));
                        double a0 = Angle(c, start), a1 = Angle(c, end), sign = turn == "Left" ? 1 : -1;
                        double delta = ((sign * (a1 - a0)) % (2 * Math.PI) + 2 * Math.PI) % (2 * Math.PI);
                        double length = g.Attribute("length") != null ? Num((string)g.Attribute("length")) : radius * delta;
                        return new AlignmentEntityDefinition { Type = AlignmentEntityType.Arc, Start = start, Direction = a0 + sign * Math.PI / 2, Radius = radius, Length = length, Turn = turn };
                    }
                case "Spiral":
                    {
                        var pi = Kid(g, "PI");
                        double dir = pi != null ? Angle(start, EN(pi)) : Angle(start, EN(Kid(g, "End")));
                        return new AlignmentEntityDefinition
                        {
                            Type = AlignmentEntityType.Spiral, Start = start, Direction = dir, Turn = turn, Length = Num((string)g.Attribute("length")),
                            RadiusIn = Radius((string)g.Attribute("radiusStart")), RadiusOut = Radius((string)g.Attribute("radiusEnd")),
                        };
                    }
                // LandXML 1.2 also allows IrregularLine, Chain and Feature children under
                // CoordGeom; each of these throws here, which ends Import before any surface or
                // point is read.
                default: throw new InvalidDataException("CoordGeom element not supported: " + g.Name.LocalName);
            }
        }

        /// <summary>A design profile: PVIs, ParaCurve (length) and CircCurve (radius) as "station elevation".</summary>
        static Profile ProfAlign(XElement pa, ObjectId alignmentId)
        {
            var p = new Profile { Name = (string)pa.Attribute("name") ?? "", AlignmentId = alignmentId, ProfileType = ProfileType.FG };
            foreach (var e in pa.Elements())
            {
                var v = Nums(e.Value);
                var pvi = new ProfilePVI { Station = v[0], Elevation = v[1] };
                if (e.Name.LocalName == "ParaCurve") { pvi.Curve = VerticalCurveType.Parabola; pvi.CurveLength = Num((string)e.Attribute("length")); }
                else if (e.Name.LocalName == "CircCurve") { pvi.Curve = VerticalCurveType.Circular; pvi.Radius = Num((string)e.Attribute("radius")); pvi.CurveLength = e.Attribute("length") != null ? Num((string)e.Attribute("length")) : 0; }
                else if (e.Name.LocalName != "PVI") continue;
                p.PVIList.Add(pvi);
            }
            return p;
        }

        /// <summary>A surface profile through the "station elevation" pairs of its point list.</summary>
        static Profile ProfSurf(XElement ps, ObjectId alignmentId)
        {
            var p = new Profile { Name = (string)ps.Attribute("name") ?? "", AlignmentId = alignmentId, ProfileType = ProfileType.EG };
            var v = Nums(string.Join(" ", Kids(ps, "PntList2D").Select(x => x.Value)));
            for (int i = 0; i + 1 < v.Length; i += 2) p.PVIList.Add(new ProfilePVI { Station = v[i], Elevation = v[i + 1] });
            return p;
        }
    }
}
