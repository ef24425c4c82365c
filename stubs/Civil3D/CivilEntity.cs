// Stand-in for the base classes of Civil 3D's drawing objects: Autodesk.Aec.DatabaseServices.Entity
// (AecBaseMgd) and Autodesk.Civil.DatabaseServices.Entity (AeccDbMgd): a named entity with a style.
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Aec.DatabaseServices
{
    public abstract class Entity : Autodesk.AutoCAD.DatabaseServices.Entity
    {
        /// <summary>The class name the host's user interface shows for the object.</summary>
        public virtual string DisplayName => GetType().Name;
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public abstract class Entity : Autodesk.Aec.DatabaseServices.Entity
    {
        [JsonProperty(Order = -7)] public string Name { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string Description { get; set; } = "";
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public ObjectId StyleId { get; set; }
        public string StyleName => StyleId.IsValid && StyleId.GetObject(OpenMode.ForRead) is Styles.StyleBase s ? s.Name : "";
        public override string Describe() => "\"" + Name + "\" " + base.Describe();
        protected static string F(double d) => d.ToString("0.####", System.Globalization.CultureInfo.InvariantCulture);
    }
}
