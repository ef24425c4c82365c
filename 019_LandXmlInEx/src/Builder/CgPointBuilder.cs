/*
 * Turns collected station values into Civil 3D COGO points along a named alignment. It also stores
 * each station's position and perpendicular directions in the shared Stack singleton for the
 * cross-section builders. AddSta gathers labelled stations into a list. Build finds every
 * alignment whose name matches, ignoring case, and walks that list. For each station it works out
 * a point and a tangent, stores a VectorOfPoint under the station formatted "F6" if that key is
 * not yet present, creates a uniquely named COGO point, and files it under a point group keyed by
 * the same text. All AddSta calls must come before Build, which reads the list as it stands.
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
    public class CgPointBuilder:Builder<CgPointBuilder>
    {
        /// <summary>
        /// Station labels paired with their numeric values, in insertion order; repeats are kept
        /// and told apart only by a suffix on the label.
        /// </summary>
        private readonly List<KeyValuePair<string, double>> stas  = new List<KeyValuePair<string, double>>();

        public bool isFormation { get; set; }
        /// <summary>
        /// Null is ignored. The label is "sta", the value text and "_cl", or "_wl" when isFormation
        /// is set. The number is parsed from the same text, so non-numeric input throws. Example:
        /// adding 100 twice with isFormation false gives "sta100_cl", then "sta100_cl(2)"; a third
        /// gives "sta100_cl(3)".
        /// </summary>
        public void AddSta(object sta)
        {
            if(sta==null) return;
            if(!this.isFormation){
                var staString = "sta" + getValue(sta) + "_cl";
                var staNumber = Convert.ToDouble(getValue(sta));
                // Values within 0.00001 count as the same station, and the count covers both "_cl"
                // and "_wl" entries, so a "_wl" after a "_cl" at the same station gets "(2)".
                var sameCount = stas.Count(ano => Math.Abs(ano.Value - staNumber) < 0.00001);
                if (sameCount > 0)
                {
                    staString += string.Format("({0})", sameCount + 1);
                }
                stas.Add(new KeyValuePair<string, double>(staString, staNumber));
            }
            else
            {
                var staString = "sta" + getValue(sta) + "_wl";
                var staNumber = Convert.ToDouble(getValue(sta));
                var sameCount = stas.Count(ano => Math.Abs(ano.Value - staNumber) < 0.00001);
                if (sameCount > 0)
                {
                    staString += string.Format("({0})", sameCount + 1);
                }
                stas.Add(new KeyValuePair<string, double>(staString, staNumber));                
            }
        }

        /// <summary>
        /// Returns at once when alignmentName is null and creates nothing when no alignment
        /// matches. Each matching alignment gets its own full pass over the stations, so several
        /// matches produce several sets of points.
        /// </summary>
        public void Build(DBProvider provider, object alignmentName, object crossSectsName)
        {
            if (alignmentName == null)
            {
                return;
            }
            foreach (ObjectId objId in provider.BlockTableRecord)
            {
                using (DBObject obj = provider.Transaction.GetObject(objId, OpenMode.ForRead))
                {
                    if (obj is Alignment)
                    {                      
                        var line =obj as Alignment;
                        if (string.Compare(line.Name, getValue(alignmentName), true) == 0)
                        {
                            #region Build civil 3d coordinate data
                            var civilDoc = CivilApplication.ActiveDocument;
                            var cgPoints = civilDoc.CogoPoints;
                            var pgCollects = civilDoc.PointGroups;
                            foreach (var sta in stas)
                            {
                                try
                                {                                    
                                    var p = Point3d.Origin;
                                    // Turns the absolute station into a distance from the
                                    // alignment start. Any exception for one station is caught,
                                    // and the loop simply moves on to the next station.
                                    var stationValue = sta.Value - line.StartingStation;
                                    // Stations at or beyond the alignment's end snap to its end
                                    // point.
                                    if (stationValue > line.Length - 0.00001)
                                    {
                                        p = line.EndPoint;
                                    }
                                    else
                                    {
                                        var endOfLinePoint = line.GetPointAtDist(stationValue);
                                        p = endOfLinePoint;
                                    }
                                    var nextStationValue = stationValue;
                                    // The tangent is sampled at a distance clamped to between
                                    // 0.00001 and Length - 0.00001, so it is read inside the curve
                                    // even for stations at or past either end. Example: Length 200
                                    // and distance 205 give 199.99999.
                                    if (nextStationValue <= 0) nextStationValue = 0.00001;
                                    if (nextStationValue > line.Length-0.00001)nextStationValue = line.Length - 0.00001;
                                    var tan = line.GetFirstDerivative(line.GetPointAtDist(nextStationValue));
                                    ObjectId newPointId;
                                    // Only the first builder to reach a station stores its vector;
                                    // later calls with the same key, such as "12.500000" for 12.5,
                                    // keep the stored one.
                                    if (!SingletonBase<Stack>.Instance.VectorsInSTA.ContainsKey(sta.Value.ToString("F6")))
                                    {
                                        var vop = new VectorOfPoint();
                                        vop.Position = p;
                                        // The tangent's angle in the XY plane plus π/2 gives
                                        // LeftAngle, and minus π/2 gives RightAngle; the
                                        // cross-section builders place their offsets with these.
                                        vop.LeftAngle =  tan.AngleOnPlane(new Plane(Point3d.Origin, Vector3d.ZAxis)) +( Math.PI/2);
                                        vop.RightAngle = tan.AngleOnPlane(new Plane(Point3d.Origin, Vector3d.ZAxis)) - (Math.PI / 2);
                                        SingletonBase<Stack>.Instance.VectorsInSTA.Add(sta.Value.ToString("F6"),vop);
                                    }
                                    newPointId=cgPoints.Add(p, false);
                                    using(CogoPoint point=provider.Transaction.GetObject(newPointId,OpenMode.ForWrite) as CogoPoint)
                                    {
                                        // The unique name made from the station label also becomes
                                        // the raw description; Elevation is then set to NaN, so
                                        // the point gets no height here.
                                        var pointName = SingletonBase<Stack>.Instance.GetUniquePointName(sta.Key);                                       
                                        point.PointName = pointName;
                                        point.RawDescription = pointName;
                                        point.Elevation = Double.NaN;
                                        var groupKey= sta.Value.ToString("F6");
                                        // The group name is passed through GetUniquePointGroupName
                                        // before the lookup. A new point group is created only
                                        // when that resulting name is not yet in
                                        // CreatedPointGroups.
                                        groupKey = SingletonBase<Stack>.Instance.GetUniquePointGroupName(groupKey);
                                        if (!SingletonBase<Stack>.Instance.CreatedPointGroups.ContainsKey(groupKey))
                                        {                                            
                                            SingletonBase<Stack>.Instance.CreatedPointGroups.Add(groupKey, pgCollects.Add(groupKey));
                                        }
                                        var groupId = SingletonBase<Stack>.Instance.CreatedPointGroups[groupKey];
                                        // The point number is handed to the Stack together with
                                        // its group id rather than being added to the group here.
                                        SingletonBase<Stack>.Instance.AddGroupPoint(groupId, point.PointNumber);
                                    }
                                }
                                catch (Exception )
                                {
                                }
                            }
                            #endregion    
                            continue;
                        }
                    }
                }
            }
        }
    }

}
