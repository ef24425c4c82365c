// Stand-in for Map 3D 2023's platform API (Autodesk.Gis.Map.Platform): the current Map of each drawing with
// its layers and groups, the service factory, Map layers and groups, and the feature entity service. When a
// layer joins the Map, the Map draws the layer's point features into model space as points (feature
// entities) and remembers which feature each one shows.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using OSGeo.MapGuide;

namespace Autodesk.Gis.Map.Platform
{
    public class AcMapMap
    {
        static readonly ConditionalWeakTable<Database, AcMapMap> maps = new ConditionalWeakTable<Database, AcMapMap>();
        readonly MgLayerCollection layers = new MgLayerCollection();
        readonly MgLayerGroupCollection groups = new MgLayerGroupCollection();
        /// <summary>Feature entities by handle: the layer and the identity value of the feature shown.</summary>
        internal readonly Dictionary<long, Tuple<MgLayerBase, int>> FeatureEntities = new Dictionary<long, Tuple<MgLayerBase, int>>();

        AcMapMap(Database db)
        {
            Database = db;
            layers.Added = Draw;
        }
        public Database Database { get; }
        public string Name => "Map";
        public string GetName() => Name;

        /// <summary>The Map of the active drawing.</summary>
        public static AcMapMap GetCurrentMap() => Of(AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database ?? HostApplicationServices.WorkingDatabase);
        internal static AcMapMap Of(Database db) => maps.GetValue(db, d => new AcMapMap(d));

        public MgLayerCollection GetLayers() => layers;
        public MgLayerGroupCollection GetLayerGroups() => groups;

        void Draw(MgLayerBase layer)
        {
            var fs = new MgResourceIdentifier(layer.GetFeatureSourceId());
            var cls = MgFeatureService.ClassOf(fs, layer.GetFeatureClassName());
            var geom = string.IsNullOrEmpty(layer.GetFeatureGeometryName()) ? cls.Geometry : layer.GetFeatureGeometryName();
            var key = cls.Identity.FirstOrDefault();
            if (geom == null || key == null) return;
            var factory = new OSGeo.FDO.Geometry.FgfGeometryFactory();
            using (var tr = Database.TransactionManager.StartTransaction())
            {
                var ms = (BlockTableRecord)tr.GetObject(Database.CurrentSpaceId, OpenMode.ForWrite);
                foreach (var row in cls.Rows)
                {
                    if (!row.TryGetValue(geom, out var g) || !(g is byte[] fgf)) continue;
                    var p = ((OSGeo.FDO.Geometry.IPoint)factory.CreateGeometryFromFgf(fgf)).Position;
                    var pt = new DBPoint(new Point3d(p.X, p.Y, 0));
                    var id = ms.AppendEntity(pt);
                    tr.AddNewlyCreatedDBObject(pt, true);
                    FeatureEntities[id.Handle.Value] = Tuple.Create(layer, Convert.ToInt32(row[key]));
                }
                tr.Commit();
            }
        }
    }

    public static class AcMapServiceFactory
    {
        public static MgService GetService(int serviceType)
        {
            switch (serviceType)
            {
                case MgServiceType.ResourceService: return new MgResourceService();
                case MgServiceType.FeatureService: return new MgFeatureService();
            }
            throw new MgException("Service " + serviceType + " is not available.");
        }
    }

    public class AcMapLayer : MgLayerBase
    {
        AcMapLayer(MgResourceIdentifier layerDefinition, MgResourceService resourceService) : base(layerDefinition, resourceService) { }
        /// <summary>A layer over the layer definition stored in the resource service.</summary>
        public static AcMapLayer Create(MgResourceIdentifier layerDefinition, MgResourceService resourceService) => new AcMapLayer(layerDefinition, resourceService);
    }

    public class AcMapLayerGroup : MgLayerGroup
    {
        public AcMapLayerGroup(string name) : base(name) { }
    }

    public enum AcMapFeatureEntityType { NotFeatureEntity = 0, Unknown = 1, Point = 2 }

    public static class AcMapFeatureEntityService
    {
        static Tuple<MgLayerBase, int> Feature(ObjectId id)
        {
            if (id.IsNull || id.Database == null) return null;
            return AcMapMap.Of(id.Database).FeatureEntities.TryGetValue(id.Handle.Value, out var f) && !id.IsErased ? f : null;
        }
        /// <summary>Point for an entity that shows a Map feature, NotFeatureEntity otherwise.</summary>
        public static AcMapFeatureEntityType GetEntityType(ObjectId id) => Feature(id) == null ? AcMapFeatureEntityType.NotFeatureEntity : AcMapFeatureEntityType.Point;
        /// <summary>The features the selected (sub-)entities show.</summary>
        public static MgSelectionBase GetFeatures(SelectedSubObject[] subObjects)
        {
            var sel = new MgSelectionBase();
            foreach (var s in subObjects ?? new SelectedSubObject[0])
                foreach (var id in s.FullSubentityPath.GetObjectIds())
                {
                    var f = Feature(id);
                    if (f != null) sel.Add(f.Item1, f.Item2);
                }
            return sel;
        }
    }
}

namespace Autodesk.Gis.Map.Platform.Interop
{
    /// <summary>Marks the namespace (the Map platform's interop helpers).</summary>
    internal static class NamespaceDoc { }
}
