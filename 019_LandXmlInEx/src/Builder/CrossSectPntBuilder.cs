/*
 * Builds design cross-section geometry at one station. Each CrossSectPnt item becomes a point
 * placed from the station's stored VectorOfPoint. The points are joined into an open 3D polyline
 * on a layer named from section, surface and description, and an object data record is attached to
 * it. Each item's location, unique name and elevation are also appended to the Stack for later
 * point creation. Each point also goes into the Stack's left or right 2D list by the sign of its
 * first parameter. Build depends on a vector already stored under the station's "F6" key; without
 * one it does nothing. All AddPnt calls must precede it.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Gis.Map.ObjectData;
using LandXmlInEx.Models;
using Legacy.Autocad.Lib;
using Legacy.WPF;
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;

namespace LandXmlInEx.Builder
{
    /// <summary>
    /// One CrossSectPnt entry. Value is a space-separated pair that Param1 and Param2 parse again
    /// on every access.
    /// </summary>
    public struct CrossSectPntParam
    {
        public string DataFormat;
        public string Code;
        public string Value;
        public int LineNumber;
        public double Param1 => getParam1;
        public double Param2 => getParam2;

        /// <summary>
        /// Parses the first space-separated token of Value. Any failure, including a null Value, is
        /// rethrown as a plain Exception with a fixed message, so the original cause is lost.
        /// Example: "3.5 -0.2" gives 3.5 here and -0.2 for Param2.
        /// </summary>
        private double getParam1
        {
            get
            {
                try
                {
                    return Convert.ToDouble(Value.Split(' ')[0]);
                }
                catch
                {
                    throw new Exception("CrossSectPnt要素の値に問題があります。");
                }
            }
        }
        /// <summary>
        /// A Value with a single token fails here on the missing index and gets the same
        /// fixed-message exception; doubled spaces produce empty tokens that also fail.
        /// </summary>
        private double getParam2
        {
            get
            {
                try
                {
                    return Convert.ToDouble(Value.Split(' ')[1]);
                }
                catch
                {
                    throw new Exception("CrossSectPnt要素の値に問題があります。");
                }
            }
        }

    }

    public class CrossSectPntBuilder:Builder<CrossSectPntBuilder>
    {
        private readonly List<CrossSectPntParam>  Items = new List<CrossSectPntParam>();

        /// <summary>
        /// Items keep their insertion order, which becomes the polyline's vertex order and the
        /// order of the codes in the object data record.
        /// </summary>
        public void AddPnt(string dataFormat, string code, string value,int lineNumber)
        {
            Items.Add(new CrossSectPntParam()
            {
                DataFormat = dataFormat,
                Code = code,
                Value = value
                , LineNumber = lineNumber
            });
        }
        public void Build(DBProvider provider, Autodesk.Gis.Map.ObjectData.Table ODTable, double sta, string crossSectsName, string designCrossSectSurfName,string desc, string side , string material, string typicalThickness, string closedArea, object heightType, ObjectId profileId, ObjectId sampleLineGroupId)
        {
            var civilDoc = CivilApplication.ActiveDocument;
            var cgPoints = civilDoc.CogoPoints;
            // Exactly one item is reported on the command line with its LandXML line number and
            // skipped. Zero items fall through and produce no polyline, because fewer than two
            // points are collected.
            if(Items.Count==1)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(string.Format("\nLandXML Line:{0}　横断形状が一つしかありません。無視します。", Items.First().LineNumber));
                return;
            }
            string codeString = "";
            if (string.IsNullOrEmpty(crossSectsName))
            {
                crossSectsName = "CrossSect";
            }
            if (SingletonBase<Stack>.Instance.VectorsInSTA.ContainsKey(sta.ToString("F6")))
            {
                VectorOfPoint vop = SingletonBase<Stack>.Instance.VectorsInSTA[sta.ToString("F6")];

                var Points = new Point3dCollection();
                this.Items.ForEach(e =>
                {
                    var cgPoint = new Point3d();
                    var elevation = 0d;
                    var p = new Point3d();
                    // An empty DataFormat, or "Offset Elevation" in any case, uses Param1 with the
                    // right-hand angle for the plan position and Param2 as the elevation.
                    if (string.IsNullOrEmpty(e.DataFormat) || string.Compare(e.DataFormat,"Offset Elevation",true)==0)
                    {
                        cgPoint=vop.Position.Polar(e.Param1, vop.RightAngle);
                        var profileZ = 0d;
                        // With height type fhOffset the elevation is relative to the profile; outside
                        // the profile the elevation of its nearer end is used.
                        if(heightType!=null && getValue(heightType)== "fhOffset" && !profileId.IsNull)
                        {
                            using(Profile profile =provider.Transaction.GetObject(profileId,OpenMode.ForRead) as Profile)
                            {
                                // Example: with a profile running from 0 to 500, station 520 uses
                                // the elevation at 500, and a station before 0 uses the elevation
                                // at 0.
                                if(profile.EndingStation<=sta)
                                {
                                    profileZ = profile.ElevationAt(profile.EndingStation);
                                }
                                else if(sta<profile.StartingStation)
                                {
                                    profileZ = profile.ElevationAt(profile.StartingStation);
                                }
                                else
                                {
                                    profileZ = profile.ElevationAt(sta);
                                }
                            }
                        }
                        // profileZ stays 0 unless the height type is fhOffset and a profile id was
                        // given, so Param2 is otherwise used as the absolute elevation.
                        p = new Point3d(cgPoint.X,cgPoint.Y,e.Param2+profileZ);
                        Points.Add(p);                                               
                        // A negative Param1 goes to the left list; zero and positive values go to
                        // the right list.
                        if (e.Param1 < 0)
                        {
                            SingletonBase<Stack>.Instance.LeftPnt.Add(p.Convert2d(new Plane()));
                        }
                        else
                        {
                            SingletonBase<Stack>.Instance.RightPnt.Add(p.Convert2d(new Plane()));
                        }
                        elevation = e.Param2 + profileZ;

                    }
                    else
                    {
                        // Any other DataFormat takes the angle from the sign of Param2 and passes
                        // a third argument of tan(|Param1| / 100), negated when Param1 is
                        // negative. Example: Param1 -2 gives -tan(0.02), about -0.0200027. The
                        // elevation is read from the resulting point's Z.
                        var angle = e.Param2 < 0 ? vop.LeftAngle : vop.RightAngle;
                        var targetLength = Math.Tan(Math.Abs(e.Param1) / 100.0);
                        if (e.Param1 < 0) targetLength *= -1;
                        cgPoint=vop.Position.Polar(e.Param2, angle, targetLength);
                        Points.Add(cgPoint);
                        // Left or right is still decided by the sign of Param1 here, although the
                        // angle above follows the sign of Param2.
                        if (e.Param1 < 0)
                        {
                            SingletonBase<Stack>.Instance.LeftPnt.Add(cgPoint.Convert2d(new Plane()));
                        }
                        else
                        {
                            SingletonBase<Stack>.Instance.RightPnt.Add(cgPoint.Convert2d(new Plane()));
                        }
                        elevation = cgPoint.Z;
                    }
                    codeString += e.Code + "_";
                    // Example: "CS", station 120.5, surface "S1", description "D" and code "P1"
                    // give "CS_120.500000_S1_D_P1", which the Stack then makes unique.
                    var pointName = string.Format("{0}_{1:F6}_{2}_{3}_{4}", crossSectsName, sta, designCrossSectSurfName, desc, e.Code);
                    // The three Stack lists are appended together for each item, so they stay
                    // index-aligned. In the offset-elevation branch the stored location is the
                    // plan point, and its height goes in the elevation list.
                    SingletonBase<Stack>.Instance.CgPoint_Locations.Add(cgPoint);
                    SingletonBase<Stack>.Instance.CgPoint_Names.Add(SingletonBase<Stack>.Instance.GetUniquePointName(pointName));
                    SingletonBase<Stack>.Instance.CgPoint_Elevations.Add(elevation);
                });
                if (Points.Count > 1)
                {
                    var layerName = crossSectsName + "_" + designCrossSectSurfName +"_"+ desc;
                    // The layer is created only when missing, so repeated builds with the same
                    // names share one layer.
                    if (LayerUtil.Find(layerName, provider.Database, provider.Transaction) == ObjectId.Null)
                    {
                        LayerUtil.Create(layerName, -1, provider.Database, provider.Transaction);
                    }

                    using (Polyline3d p = new Polyline3d(Poly3dType.SimplePoly, Points, false))
                    {
                        p.Layer = layerName;
                        provider.BlockTableRecord.AppendEntity(p);
                        provider.Transaction.AddNewlyCreatedDBObject(p, true);

                        // The new polyline's records in the table are queried: when none exist a
                        // fresh record is filled and added; otherwise the first existing record is
                        // overwritten.
                        using (var records = ODTable.GetObjectTableRecords(Convert.ToUInt32(0), p.Id, Autodesk.Gis.Map.Constants.OpenMode.OpenForReadAndReadShare, true))
                        {
                            if (records.Count == 0)
                            {
                                using (var rec = Record.Create())
                                {
                                    try
                                    {
                                        // Fields 0 to 5 hold section name, station, side,
                                        // material, thickness and the comma-joined codes. Empty
                                        // optional inputs leave the initialised field values, and
                                        // non-numeric thickness text throws and is rethrown.
                                        ODTable.InitRecord(rec);
                                        rec[0].Assign(crossSectsName);
                                        rec[1].Assign(sta);
                                        if (!string.IsNullOrEmpty(side))
                                        {
                                            rec[2].Assign(side);
                                        }
                                        if (!string.IsNullOrEmpty(material))
                                        {
                                            rec[3].Assign(material);
                                        }
                                        if (!string.IsNullOrEmpty(typicalThickness))
                                        {
                                            rec[4].Assign(Convert.ToDouble(typicalThickness));
                                        }
                                        rec[5].Assign(string.Join(",", this.Items.Select(e => e.Code)));
                                        ODTable.AddRecord(rec, p.Id);
                                    }
                                    catch (Exception ex)
                                    {
                                        throw ex;
                                    }
                                }
                            }
                            else
                            {
                                using (var rec = records[0])
                                {
                                    try
                                    {                                     
                                        rec[0].Assign(crossSectsName);
                                        rec[1].Assign(sta);
                                        if (!string.IsNullOrEmpty(side))
                                        {
                                            rec[2].Assign(side);
                                        }
                                        if (!string.IsNullOrEmpty(material))
                                        {
                                            rec[3].Assign(material);
                                        }
                                        if (!string.IsNullOrEmpty(typicalThickness))
                                        {
                                            rec[4].Assign(Convert.ToDouble(typicalThickness));
                                        }
                                        rec[5].Assign(string.Join(",", this.Items.Select(e => e.Code)));
                                        ODTable.AddRecord(rec, p.Id);
                                        records.UpdateRecord(rec);
                                    }
                                    catch (Exception ex)
                                    {
                                        throw ex;
                                    }
                                }
                            }
                        }
                    }            
                }
            }
        }
    }
}
