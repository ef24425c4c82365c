/*
 * Draws a cross-section surface line at one station and, once per station, creates a sample line
 * across it. AddPnt parses offset-elevation pairs into 2D points. Build places each point from the
 * station's stored VectorOfPoint and joins them into a 3D polyline on a named layer. It attaches
 * an object data record holding section name and station. It then creates a sample line between
 * the first and last points, unless the Stack's ProcessedStaList already holds the station. Build
 * does nothing when no vector is stored for the station.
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
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace LandXmlInEx.Builder
{
    public class CrossSectSurfBuilder : Builder<CrossSectSurfBuilder>
    {
        private readonly List<Autodesk.AutoCAD.Geometry.Point2d> pnts  = new List<Autodesk.AutoCAD.Geometry.Point2d>();

        /// <summary>
        /// Null is ignored. Example: "0 10 5 9.5" adds (0, 10) and (5, 9.5). An odd token count
        /// fails on the last pair with an index error, and doubled spaces yield empty tokens that
        /// fail to parse. Points added before a failure stay in the list.
        /// </summary>
        public void AddPnt(object pntlist)
        {
            if (pntlist != null)
            {
                var splittedValue = pntlist.ToString().Trim().Split(' ');
                try
                {
                    for (int i = 0; i < splittedValue.Count(); i+=2)
                    {
                        pnts.Add(new Autodesk.AutoCAD.Geometry.Point2d(Convert.ToDouble(splittedValue[i]), Convert.ToDouble(splittedValue[i + 1])));
                    }
                }
                catch (Exception exception)
                {
                    throw exception;
                }
            }
        }

        public void Build(DBProvider provider, Autodesk.Gis.Map.ObjectData.Table ODTable, double sta, string crossSectsName, string crossSectSurfName, string crossSectSurfDesc, ObjectId sampleLineGroupId,string crossSectName)
        {
            if (!SingletonBase<Stack>.Instance.VectorsInSTA.ContainsKey(sta.ToString("F6")))
            {
                return;
            }
            var civilDoc = CivilApplication.ActiveDocument;
            // The lookup uses the same signed key as the check above.
            VectorOfPoint vop = SingletonBase<Stack>.Instance.VectorsInSTA[sta.ToString("F6")];
            if (string.IsNullOrEmpty(crossSectsName))
            {
                crossSectsName = "CrossSect";
            }
            var layerName = crossSectsName + "_" + crossSectSurfName +"_"+ crossSectSurfDesc;
            if (LayerUtil.Find(layerName, provider.Database, provider.Transaction) == ObjectId.Null)
            {
                LayerUtil.Create(layerName, -1, provider.Database, provider.Transaction);
            }
            Point3dCollection pCollect = new Point3dCollection();
            pnts.ForEach(e =>
            {
                var p = new Point3d();
                // X is used as the offset from the station position with the right-hand angle, and
                // Y becomes the point's elevation.
                p=vop.Position.Polar(e.X, vop.RightAngle);
                pCollect.Add(new Point3d(p.X, p.Y, e.Y));
            });
            // With fewer than two points, no polyline, record or sample line is made, although the
            // layer may already have been created.
            if (pCollect.Count > 1)
            {
                using (Polyline3d p = new Polyline3d(Poly3dType.SimplePoly, pCollect, false))
                {
                    p.Layer = layerName;
                    provider.BlockTableRecord.AppendEntity(p);
                    provider.Transaction.AddNewlyCreatedDBObject(p, true);
                    using (var records = ODTable.GetObjectTableRecords(Convert.ToUInt32(0), p.Id, Autodesk.Gis.Map.Constants.OpenMode.OpenForReadAndReadShare, true))
                    {
                        if (records.Count == 0)
                        {
                            using (var rec = Record.Create())
                            {
                                // Only fields 0 and 1, section name and station, are written; an
                                // existing first record is overwritten instead.
                                ODTable.InitRecord(rec);
                                rec[0].Assign(crossSectsName);
                                rec[1].Assign(sta);
                                ODTable.AddRecord(rec, p.Id);
                            }
                        }
                        else
                        {
                            using (var rec = records[0])
                            {
                                rec[0].Assign(crossSectsName);
                                rec[1].Assign(sta);
                                records.UpdateRecord(rec);
                            }
                        }
                    }
                }
                // The sample line uses only the first and last vertices, flattened to plan.
                var pCollect2D = new Point2dCollection();
                pCollect2D.Add(pCollect.First().Convert2d(new Plane()));
                pCollect2D.Add(pCollect.Last().Convert2d(new Plane()));
                // Stations within 1e-10 count as already processed, so only the first surface
                // built at a station creates a sample line.
                if (!SingletonBase<Stack>.Instance.ProcessedStaList.Any(s => Math.Abs(sta - s) < 1e-10))
                {
                    ObjectId sampleLineId;
                    try
                    {
                        // If creation throws, the method returns without recording the station, so
                        // a later call for the same station tries again.
                        sampleLineId = SampleLine.Create(crossSectName, sampleLineGroupId, pCollect2D);
                    }
                    catch (Exception)
                    {
                        return;
                    }
                    using (SampleLine sampleLine = provider.Transaction.GetObject(sampleLineId, OpenMode.ForWrite) as SampleLine)
                    {
                        // The first sample line style in the document is always applied.
                        sampleLine.StyleId = civilDoc.Styles.SampleLineStyles[0];
                        var lockToStation = sampleLine.LockToStation;
                        sampleLine.LockToStation = false;
                        // Station is set to sta, then 1, then sta again, with LockToStation
                        // switched off. The earlier lock state is restored on success and also
                        // when an assignment throws.
                        try
                        {
                            sampleLine.Station = sta;
                            sampleLine.Station = 1;
                            sampleLine.Station = sta;
                            sampleLine.LockToStation = lockToStation;
                        }
                        catch
                        {
                            sampleLine.LockToStation = lockToStation;
                        }
                    }
                    // Recording the station after a sample line is created stops later surfaces at
                    // the same station from creating another.
                    SingletonBase<Stack>.Instance.ProcessedStaList.Add(sta);
                }                
            }
        }
    }
}
