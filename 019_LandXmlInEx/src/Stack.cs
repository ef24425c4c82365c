/*
 * Singleton store for data gathered while importing LandXML into Civil 3D: point-group membership,
 * created sites and point groups, COGO point data, station vectors and PI lists. Initialize
 * empties these collections and then reseeds three private name lists from the current drawing.
 * The GetUnique* methods check against those lists and record each name they hand out, so names
 * stay distinct from existing objects and from each other until the next Initialize.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Legacy.WPF;
using LandXmlInEx.Models;
using System.Collections.Generic;
using System.Linq;

namespace LandXmlInEx
{
    /// <summary>
    /// Singleton class to save temporarily variables such for a once open of a dialog
    /// </summary>
    public class Stack : SingletonBase<Stack>
    {
        public void Initialize()
        {
            // LeftPnt, RightPnt and AlignmentId are not reset here and keep their earlier values.
            VectorsInSTA.Clear();
            PointNumbersInPointGroup.Clear();
            CreatedSites.Clear();
            CreatedPointGroups.Clear();

            CgPoint_Locations.Clear();
            CgPoint_Names.Clear();
            CgPoint_Elevations.Clear();
            SpiralPiCollection.Clear();
            AlignPiCollection.Clear();
            ProcessedStaList.Clear();

            _siteNames.Clear();
            _pointGroupNames.Clear();
            _cgpointNames.Clear();

            // Reads in a transaction of its own; objects are opened only for reading, and the
            // transaction is disposed without a commit.
            Database db = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTable bt = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                BlockTableRecord btr = tr.GetObject(
                    bt[BlockTableRecord.ModelSpace],
                    OpenMode.ForRead) as BlockTableRecord;


        
                // COGO points come from model space; sites and point groups come from the Civil
                // document's collections.
                foreach (ObjectId id in btr)
                {
                    // Each object is disposed after inspection. A site found both here and in the
                    // site collection below is added twice, which only repeats an entry for the
                    // uniqueness check.
                    using (Autodesk.AutoCAD.DatabaseServices.DBObject dbObj = tr.GetObject(id, OpenMode.ForRead))
                    {
                        if (dbObj is Site)
                        {
                            _siteNames.Add((dbObj as Site).Name);
                        }
                        if (dbObj is CogoPoint)
                        {
                            _cgpointNames.Add((dbObj as CogoPoint).PointName);
                        }
                    }
                }
                foreach (ObjectId id in CivilApplication.ActiveDocument.GetSiteIds())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.DBObject dbObj = tr.GetObject(id, OpenMode.ForRead))
                    {
                        if (dbObj is Site)
                        {
                            _siteNames.Add((dbObj as Site).Name);
                        }
                    }
                }
                // Point-group names come only from the Civil document's PointGroups collection.
                foreach (ObjectId id in CivilApplication.ActiveDocument.PointGroups)
                {
                    using (Autodesk.AutoCAD.DatabaseServices.DBObject dbObj = tr.GetObject(id, OpenMode.ForRead))
                    {
                        if (dbObj is PointGroup)
                        {
                            _pointGroupNames.Add((dbObj as PointGroup).Name);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Map from sta to  vector of corresponding alignment
        /// </summary>
        public Dictionary<string, VectorOfPoint> VectorsInSTA { get; set; } = new Dictionary<string, VectorOfPoint>();

        /// <summary>
        /// Map from group id to number of point in a group
        /// </summary>
        public Dictionary<ObjectId, List<uint>> PointNumbersInPointGroup = new Dictionary<ObjectId, List<uint>>();

        /// <summary>
        /// Map from alignment name to Id. Used to link the surface name with alignment name of roadway
        /// </summary>
        public Dictionary<string, ObjectId> CreatedSites = new Dictionary<string, ObjectId>();

        /// <summary>
        /// Map of created PointGroups. Used to link the surface name with pointgroup
        /// </summary>
        public Dictionary<string, ObjectId> CreatedPointGroups = new Dictionary<string, ObjectId>();

        //variables of CgPoint
        public Point3dCollection CgPoint_Locations = new Point3dCollection();
        public List<string> CgPoint_Names = new List<string>();
        public List<double> CgPoint_Elevations = new List<double>();
        public List<double> ProcessedStaList = new List<double>();
        public List<Point2d> LeftPnt = new List<Point2d>();
        public List<Point2d> RightPnt = new List<Point2d>();

        //alignment
        public List<PI> SpiralPiCollection = new List<PI>();
        public List<PI> AlignPiCollection = new List<PI>();

        public ObjectId AlignmentId;

        /// <summary>
        /// These three lists start empty, are seeded by Initialize, and grow with every GetUnique*
        /// call.
        /// </summary>
        private List<string> _siteNames = new List<string>();
        private List<string> _pointGroupNames = new List<string>();

        private List<string> _cgpointNames = new List<string>();

        /// <summary>
        /// Creates the list for a group on its first use, then appends the number; duplicate
        /// numbers are kept.
        /// </summary>
        public void AddGroupPoint(ObjectId groupId, uint no)
        {
            if (!PointNumbersInPointGroup.ContainsKey(groupId))
            {
                PointNumbersInPointGroup.Add(groupId, new List<uint>());
            }
            PointNumbersInPointGroup[groupId].Add(no);
        }

        /// <summary>
        /// Compares case-insensitively with the known names. Example: with "Site" and "site(1)"
        /// present, "Site" tries "Site(1)", which is taken, then "Site(2)", which is recorded and
        /// returned. Each suffix is appended to the original name, not to the previous candidate.
        /// </summary>
        public string GetUniqueSiteName(string originalName)
        {
            int inc = 1;
            string name = originalName;
            while (_siteNames.Any(e => string.Compare(e, name, true) == 0))
            {
                name = originalName + "(" + (inc++).ToString() + ")";
            }
            _siteNames.Add(name);
            return name;
        }

        /// <summary>
        /// Same suffix scheme as GetUniqueSiteName, checked against point-group names.
        /// </summary>
        public string GetUniquePointGroupName(string originalName)
        {
            int inc = 1;
            string name = originalName;
            while (_pointGroupNames.Any(e => string.Compare(e, name, true) == 0))
            {
                name = originalName + "(" + (inc++).ToString() + ")";
            }
            _pointGroupNames.Add(name);
            return name;
        }

        /// <summary>
        /// Same suffix scheme as GetUniqueSiteName, checked against COGO point names.
        /// </summary>
        public string GetUniquePointName(string originalName)
        {
            int inc = 1;
            string name = originalName;
            while (_cgpointNames.Any(e => string.Compare(e, name, true) == 0))
            {
                name = originalName + "(" + (inc++).ToString() + ")";
            }
            _cgpointNames.Add(name);
            return name;
        }
    }
}
