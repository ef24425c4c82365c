/*
 * Exports one alignment from a LandXML 1.2 file into a new LandXML document in the temp folder.
 * Execute parses the file and gathers the header sections, alignments, CgPoints, roadways and
 * surfaces with namespace-qualified XPath. It asks the user to pick an alignment through
 * DataSelectForm, then rebuilds a document that keeps the shared header plus only the sections
 * tied to that alignment name. IsMultiLine counts alignments so a caller can tell whether a choice
 * is needed. getValue turns an optional attribute result into a string.
 */
using Autodesk.AutoCAD.ApplicationServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.XPath;

namespace LandXmlInEx
{
    public class OutputLandXml
    {
        /// <summary>
        /// 単線データのみ対象のエクスポートプログラム
        /// </summary>
        /// <param name="temppath"></param>
        /// <returns></returns>
        public bool Execute(string temppath)
        {
            string landXmlText = File.ReadAllText(temppath);
            // The text is read whole and parsed through an XmlReader so that the reader's name
            // table can back the namespace manager below; SetLineInfo keeps source line positions
            // on the loaded nodes.
            XmlReader xmlReader = XmlReader.Create(new StringReader(landXmlText));
            XDocument xdoc = XDocument.Load(xmlReader, LoadOptions.SetLineInfo);
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(xmlReader.NameTable);
            // The prefix is only a local alias for the LandXML 1.2 namespace; XPath cannot match
            // elements in a default namespace without one.
            nsmgr.AddNamespace("prefix", "http://www.landxml.org/schema/LandXML-1.2");

            
            // XPathEvaluate returns a boxed sequence for node-set queries: element paths yield
            // XElement items and @ paths yield XAttribute items, which later code casts back to
            // those types.
            List<object> Alignments = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Alignments/prefix:Alignment", nsmgr)).ToList();
            List<object> BaseAlignments = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Alignments", nsmgr)).ToList();
            List<object> CgPoints = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:CgPoints", nsmgr)).ToList();
            List<object> Surfaces = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Surfaces", nsmgr)).ToList();
            List<object> Roadways = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Roadways/prefix:Roadway", nsmgr)).ToList();
            List<object> Units = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Units/prefix:Metric", nsmgr)).ToList();
            List<object> Authors = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Application/prefix:Author", nsmgr)).ToList();
            // FirstOrDefault gives null when the source has no such attribute; getValue later
            // writes that as an empty attribute.
            object Name = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Application/@name", nsmgr)).FirstOrDefault();
            object Version = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Application/@version", nsmgr)).FirstOrDefault();
            object Manufacturer = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Application/@manufacturer", nsmgr)).FirstOrDefault();
            object ManufacturerURL = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Application/@manufacturerURL", nsmgr)).FirstOrDefault();
            object timeStamp = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Application/@timeStamp", nsmgr)).FirstOrDefault();
            List<object> ProFeatures = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Project/prefix:Feature", nsmgr)).ToList();
            object ProName = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Project/@name", nsmgr)).FirstOrDefault();
            List<object> CoordsFeatures = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:CoordinateSystem/prefix:Feature", nsmgr)).ToList();
            object CosName = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:CoordinateSystem/@name", nsmgr)).FirstOrDefault();
            object horizontalDatum = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:CoordinateSystem/@horizontalDatum", nsmgr)).FirstOrDefault();
            object verticalDatum = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:CoordinateSystem/@verticalDatum", nsmgr)).FirstOrDefault();
            object horizontalCoordinateSystemName = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:CoordinateSystem/@horizontalCoordinateSystemName", nsmgr)).FirstOrDefault();
            string lineName = string.Empty;
            Dictionary<String, String> dictionary = new Dictionary<String, String>();

            // Both the key and the display text read the alignment's name attribute, so the combo
            // box shows names and returns a name. Dictionary.Add throws when two alignments share
            // a name, and a missing name gives a null key, which Add also rejects.
            Alignments.ForEach(delegate (object __)
            {
                XAttribute name = (__ as XElement).Attribute("name");
                XAttribute desc = (__ as XElement).Attribute("name");
                dictionary.Add((String)desc, (String)name);
            });

            DataSelectForm dlg = new DataSelectForm(dictionary);
            // ShowDialog blocks until the form closes, so lineName is read only after the user has
            // chosen or cancelled.
            dlg.ShowDialog();
            lineName = dlg.getLineName();
            // An empty name from Cancel or an empty selection ends the export with false. A null
            // name passes this test but matches no alignment below, so the method still returns
            // false at the end.
            if (string.Empty.Equals(lineName))
            {
                return false;
            }

            // Scans each Alignments container for the alignment whose name attribute equals the
            // chosen name. The first match builds the output, saves it and returns, so any later
            // alignment with the same name is ignored.
            foreach (object box in BaseAlignments)
            {
                var alignmentBox = (XElement)box;
                foreach (XElement alignment in alignmentBox.Elements())
                {
                    foreach (XAttribute attribute in alignment.Attributes())
                    {
                        // The string converts to an XName with no namespace, matching LandXML's
                        // unqualified attributes.
                        if (attribute.Name == "name" && attribute.Value.Equals(lineName))
                        {
                            XNamespace xsi = "http://www.w3.org/2001/XMLSchema-instance";
                            XNamespace ns = "http://www.landxml.org/schema/LandXML-1.2";

                            // The root sits in the LandXML 1.2 namespace with an xsi declaration
                            // and schemaLocation; date and time use the current culture's
                            // short-date and long-time patterns. The header sections that follow
                            // copy Units/Metric, Authors, project features and coordinate-system
                            // features from the source. Their attributes go through getValue, so
                            // an attribute missing in the source is written as an empty one rather
                            // than dropped.
                            XElement xLandXml = new XElement(ns + "LandXML",
                            new XAttribute(XNamespace.Xmlns + "xsi", "http://www.w3.org/2001/XMLSchema-instance"),
                            new XAttribute(xsi + "schemaLocation", "http://www.landxml.org/schema/LandXML-1.2 http://www.landxml.org/schema/LandXML-1.2/LandXML-1.2.xsd"),
                            new XAttribute("date", DateTime.Now.ToString("d")),
                            new XAttribute("time", DateTime.Now.ToString("T")),
                            new XAttribute("version", "1.2"),
                            new XAttribute("language", "Japanese"),
                            new XAttribute("readOnly", "false")
                            );
                            // Unitsの要素
                            XElement xUnits = new XElement(ns + "Units", Units.Select(item => item));
                            // Applicationの要素
                            XElement xApplication = new XElement(ns + "Application",
                            new XAttribute("manufacturer", getValue(Manufacturer)),
                            new XAttribute("manufacturerURL", getValue(ManufacturerURL)),
                            new XAttribute("name", getValue(Name)),
                            new XAttribute("version", getValue(Version)),
                            new XAttribute("timeStamp", getValue(timeStamp)),
                            Authors.Select(item => item)
                            );
                            // Projectの要素
                            XElement xProject = new XElement(ns + "Project",
                            new XAttribute("name", getValue(ProName)),
                            ProFeatures.Select(item => item)
                            );
                            // CoordinateSystemの要素
                            XElement xCoordinateSystem = new XElement(ns + "CoordinateSystem",
                            new XAttribute("name", getValue(CosName)),
                            new XAttribute("horizontalDatum", getValue(horizontalDatum)),
                            new XAttribute("verticalDatum", getValue(verticalDatum)),
                            new XAttribute("horizontalCoordinateSystemName", getValue(horizontalCoordinateSystemName)),
                            CoordsFeatures.Select(item => item)
                            );
                            // These sections stay empty unless a match below replaces them, so the
                            // output always holds all four. The Alignments container is copied
                            // with the chosen alignment only. Elements taken from xdoc
                            // already have a parent, so LINQ to XML adds copies and leaves xdoc
                            // unchanged.
                            XElement xCgPoints = new XElement(ns + "CgPoints");
                            // Alignmentsの要素
                            XElement xAlignments = new XElement(ns + "Alignments");
                            // Roadwaysの要素
                            XElement xRoadways = new XElement(ns + "Roadways");
                            // Surfacesの要素
                            XElement xSurfaces = new XElement(ns + "Surfaces");
                            // 特定の名前の線形を使用してxlm配列を再作成
                            xAlignments = new XElement(ns + "Alignments",
                                alignmentBox.Attribute("name"),
                                alignmentBox.Elements().Where(item => item.Name.LocalName != "Alignment" || item == alignment)
                            );

                            // 特定の（線形の）名前に一致するCgPointsを検出（入力画面でdescプロパティーを入力する必要ありき＆アンマッチなデータは検出不可能）
                            foreach (XElement cgPont in CgPoints)
                            {
                                // A CgPoints group is kept only when its desc equals the alignment
                                // name; a group without desc is skipped. Each match replaces the
                                // last, so only the last matching group is written. The Where
                                // condition is already true inside this branch, so all children
                                // are kept.
                                string cgPointDesc = (string)cgPont.Attribute("desc");

                                // The rebuilt group keeps the source name attribute when present,
                                // and copies desc as a new attribute.
                                if (lineName.Equals(cgPointDesc))
                                {
                                    // CogoPointの要素
                                    xCgPoints = new XElement(ns + "CgPoints",
                                        cgPont.Attribute("name"),
                                        new XAttribute("desc", cgPont.Attribute("desc").Value),
                                        cgPont.Elements().Where(item => cgPointDesc == lineName)
                                    );
                                }
                            }

                            // 特定の名前の線形を使用してRoadwayを検出
                            foreach (XElement road in Roadways)
                            {
                                // Reading .Value throws a NullReferenceException if a Roadway has
                                // no alignmentRefs attribute. The comparison is exact, so an
                                // attribute holding anything besides the single chosen name does
                                // not match.
                                string aliRefs = road.Attribute("alignmentRefs").Value;

                                if (aliRefs.Equals(lineName))
                                {
                                    // The rebuilt Roadway gets an empty name and the matched
                                    // alignmentRefs. As with CgPoints, a later match replaces an
                                    // earlier one, and the Where condition is always true here, so
                                    // every child is copied.
                                    xRoadways = new XElement(ns + "Roadways",
                                        string.Empty,
                                        new XElement(ns + "Roadway",
                                            new XAttribute("name", string.Empty),
                                            new XAttribute("alignmentRefs", aliRefs),
                                            road.Elements().Where(item => aliRefs == lineName)
                                        )
                                    );
                                }
                            }

                            // 特定の名前の線形を使用してSurfaceを検出（前提知識：Surfaceの名前がalignment.nameと同一とする）
                            foreach (XElement surface in Surfaces)
                            {
                                // The cast yields null when the Surfaces container has no name,
                                // and Equals(null) is false, so such a container is never kept.
                                string sfName = (string)surface.Attribute("name"); ;

                                // Each matching container replaces the previous one, so only the
                                // last Surfaces with this name is written.
                                if (lineName.Equals(sfName))
                                {
                                    // Surfacesの要素
                                    xSurfaces = new XElement(ns + "Surfaces",
                                        new XAttribute("name", sfName),
                                         surface.Elements().Where(item => sfName == lineName)
                                    );
                                }
                            }

                            // The order of arguments fixes the section order in the saved file:
                            // the header sections first, then points, alignment, roadways and
                            // surfaces.
                            xLandXml.Add(
                                xUnits,
                                xApplication,
                                xProject,
                                xCoordinateSystem,
                                xCgPoints,
                                xAlignments,
                                xRoadways,
                                xSurfaces
                            );
                            XDocument xdoc333 = new XDocument();
                            xdoc333.Add(xLandXml);
                            // Always writes the same file name in the user's temp folder, so each
                            // export overwrites the last one. The path is not returned, and a
                            // reader has to rebuild it from Path.GetTempPath and this file name.
                            xdoc333.Save(Path.Combine(
                                    Path.GetTempPath(),
                                    "newlandxml.xml"
                                    ));

                            // Returns as soon as the first matching alignment has been saved.
                            return true;
                        }
                    }
                }
            }
            // Reached only when no alignment's name equals the chosen name.
            return false;
        }

        /// <summary>
        /// LandXMLに線形が複数含まれるかを判定
        /// </summary>
        /// <param name="xmlPath"></param>
        /// <returns></returns>
        public bool IsMultiLine(string xmlPath)
        {
            // Parses the file the same way as Execute and counts Alignment elements across every
            // Alignments container in it.
            string landXmlText = File.ReadAllText(xmlPath);
            XmlReader xmlReader = XmlReader.Create(new StringReader(landXmlText));
            XDocument xdoc = XDocument.Load(xmlReader, LoadOptions.SetLineInfo);
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(xmlReader.NameTable);
            nsmgr.AddNamespace("prefix", "http://www.landxml.org/schema/LandXML-1.2");

            List<object> Alignments = ((IEnumerable<object>)xdoc.XPathEvaluate(".//prefix:Alignments/prefix:Alignment", nsmgr)).ToList();
            // Two or more alignments give true; zero or one gives false.
            if (Alignments.Count >= 2)
                return true;

            return false;
        }

        /// <summary>
        /// LandXMLの属性値を取得
        /// </summary>
        /// <param name="obj"></param>
        internal string getValue(object obj)
        {
            // Null stands for an attribute the XPath query did not find; returning an empty string
            // keeps the output attribute present but blank.
            if (obj == null)
            {
                return "";
            }

            // The cast throws InvalidCastException for anything other than an XAttribute, so only
            // results of @ attribute queries may be passed.
            return ((XAttribute)obj).Value;
        }
    }
}
