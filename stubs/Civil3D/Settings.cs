// Stand-in for Civil 3D's drawing settings (Autodesk.Civil.Settings): ambient units, the unit/zone
// coordinate system, LandXML export settings and the per-feature default styles, shaped after the code
// that calls them (the ambient settings type lives in a namespace Autodesk.Civil.Settings.SettingsAmbient,
// and the enum members are spelled as the code spells them). The values are kept in one object of the
// drawing (CivilSettingsStore), so they are saved with it and LIST shows them.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.Settings.SettingsAmbient;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    /// <summary>
    /// These enums hold only the units shown, with fixed numbers, whereas Civil 3D's unit and angle
    /// enums list many more, imperial units among them.
    /// </summary>
    public enum AreaUnitType { SquareMeters = 2 }
    public enum LinearUnitType { Meters = 2 }
    public enum VolumeUnitType { CubicMeters = 3 }
    public enum PressureUnitType { HPA = 2 }
    public enum AngleUnitType { Radian = 1, DecimalDegree = 2, Gradian = 3 }
    public enum AngleFormatType { DecimalDegrees = 1, DegreesMinutesSeconds = 2, DegreesMinutesSeconds00 = 3, DegreesMinutesSeconds00Suffix = 4, Gradians = 5 }
    public enum LandXMLAngularUnits { DegreesDecimal = 1, DegreesDmsSeconds = 2, Radians = 3, Gradians = 4 }
}

namespace Autodesk.Civil.Settings
{
    /// <summary>The drawing object that keeps every settings value by key.</summary>
    public class CivilSettingsStore : DBObject
    {
        [JsonProperty] public SortedDictionary<string, string> Values { get; set; } = new SortedDictionary<string, string>();
        public override string Describe() => string.Join(" ", Values.Select(kv => kv.Key + "=" + kv.Value));

        /// <summary>The drawing's store; made on the first write (reading a drawing without one adds nothing).</summary>
        internal static CivilSettingsStore Of(Database db, bool create = true)
        {
            var s = db.AllObjects.OfType<CivilSettingsStore>().FirstOrDefault(o => !o.IsErased);
            if (s == null && create) { s = new CivilSettingsStore(); db.AddObject(s, db.NamedObjectsDictionaryId); }
            return s;
        }
    }

    /// <summary>One setting: its Value is read from and written to the drawing's settings store.</summary>
    public class Property<T>
    {
        readonly Database db; readonly string key; readonly T fallback;
        internal Property(Database db, string key, T fallback) { this.db = db; this.key = key; this.fallback = fallback; }
        public T Value
        {
            get
            {
                string s = null;
                // A setting never written reads as the fallback fixed in this stub (the defaults
                // passed in SettingsAmbientSettings and the LandXML classes, or empty text),
                // whereas Civil 3D reads the value the drawing itself holds, set by its template
                // or by the user.
                if (!(CivilSettingsStore.Of(db, false)?.Values.TryGetValue(key, out s) ?? false)) return fallback;
                return typeof(T).IsEnum ? (T)Enum.Parse(typeof(T), s) : (T)Convert.ChangeType(s, typeof(T), System.Globalization.CultureInfo.InvariantCulture);
            }
            set => CivilSettingsStore.Of(db).Values[key] = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    public class SettingsRoot
    {
        readonly Database db;
        internal SettingsRoot(Database db) { this.db = db; }
        public SettingsDrawing DrawingSettings => new SettingsDrawing(db);
        public SettingsLandXML LandXMLSettings => new SettingsLandXML(db);
        /// <summary>The settings of one feature (points, section views…).</summary>
        public T GetSettings<T>() where T : SettingsForFeature => (T)Activator.CreateInstance(typeof(T), db);
    }

    public class SettingsDrawing
    {
        readonly Database db;
        internal SettingsDrawing(Database db) { this.db = db; }
        public SettingsAmbientSettings AmbientSettings => new SettingsAmbientSettings(db);
        public SettingsUnitZone UnitZoneSettings => new SettingsUnitZone(db);
    }

    public class SettingsUnitZone
    {
        readonly Database db;
        internal SettingsUnitZone(Database db) { this.db = db; }
        public string CoordinateSystemCode
        {
            get => new Property<string>(db, "CoordinateSystemCode", "").Value;
            set => new Property<string>(db, "CoordinateSystemCode", "").Value = value;
        }
    }

    public class SettingsLandXML
    {
        internal SettingsLandXML(Database db) { Export = new SettingsLandXMLExport(db); }
        public SettingsLandXMLExport Export { get; }
    }
    public class SettingsLandXMLExport
    {
        internal SettingsLandXMLExport(Database db) { Identification = new SettingsLandXMLIdentification(db); Data = new SettingsLandXMLData(db); }
        public SettingsLandXMLIdentification Identification { get; }
        public SettingsLandXMLData Data { get; }
    }
    public class SettingsLandXMLIdentification
    {
        readonly Database db;
        internal SettingsLandXMLIdentification(Database db) { this.db = db; }
        public bool WriteIdentificationElements { get => new Property<bool>(db, "LandXML.WriteIdentificationElements", false).Value; set => new Property<bool>(db, "LandXML.WriteIdentificationElements", false).Value = value; }
        public string Creator { get => new Property<string>(db, "LandXML.Creator", "").Value; set => new Property<string>(db, "LandXML.Creator", "").Value = value; }
        public string Company { get => new Property<string>(db, "LandXML.Company", "").Value; set => new Property<string>(db, "LandXML.Company", "").Value = value; }
    }
    public class SettingsLandXMLData
    {
        readonly Database db;
        internal SettingsLandXMLData(Database db) { this.db = db; }
        public LandXMLAngularUnits AngleDirectionFormat { get => new Property<LandXMLAngularUnits>(db, "LandXML.AngleDirectionFormat", LandXMLAngularUnits.DegreesDmsSeconds).Value; set => new Property<LandXMLAngularUnits>(db, "LandXML.AngleDirectionFormat", LandXMLAngularUnits.DegreesDmsSeconds).Value = value; }
    }

    /// <summary>Settings of one kind of object; its default styles are named by Styles.</summary>
    public abstract class SettingsForFeature
    {
        protected readonly Database db;
        protected SettingsForFeature(Database db) { this.db = db; }
        protected Property<string> Style(string key) => new Property<string>(db, GetType().Name + "." + key, "");
    }
    public class SettingsPoint : SettingsForFeature
    {
        public SettingsPoint(Database db) : base(db) { }
        public PointStyles Styles => new PointStyles(this);
        public class PointStyles
        {
            readonly SettingsPoint s;
            internal PointStyles(SettingsPoint s) { this.s = s; }
            public Property<string> Point => s.Style("Point");
            public Property<string> PointLabel => s.Style("PointLabel");
        }
    }
    public class SettingsSectionView : SettingsForFeature
    {
        public SettingsSectionView(Database db) : base(db) { }
        public SectionViewStyles Styles => new SectionViewStyles(this);
        public class SectionViewStyles
        {
            readonly SettingsSectionView s;
            internal SectionViewStyles(SettingsSectionView s) { this.s = s; }
            public Property<string> SectionProjectionLabel => s.Style("SectionProjectionLabel");
        }
    }
}

namespace Autodesk.Civil.Settings.SettingsAmbient
{
    /// <summary>The drawing's ambient units: each a unit (and for angles a format).</summary>
    public class SettingsAmbientSettings
    {
        readonly Database db;
        internal SettingsAmbientSettings(Database db) { this.db = db; }
        public UnitSetting<AreaUnitType> Area => new UnitSetting<AreaUnitType>(db, "Area", AreaUnitType.SquareMeters);
        public UnitSetting<LinearUnitType> Distance => new UnitSetting<LinearUnitType>(db, "Distance", LinearUnitType.Meters);
        public UnitSetting<VolumeUnitType> Volume => new UnitSetting<VolumeUnitType>(db, "Volume", VolumeUnitType.CubicMeters);
        public UnitSetting<PressureUnitType> Pressure => new UnitSetting<PressureUnitType>(db, "Pressure", PressureUnitType.HPA);
        public AngleSetting Angle => new AngleSetting(db, "Angle");
        public AngleSetting Direction => new AngleSetting(db, "Direction");
    }
    public class UnitSetting<T>
    {
        internal UnitSetting(Database db, string name, T unit) { Unit = new Property<T>(db, "Ambient." + name + ".Unit", unit); }
        public Property<T> Unit { get; }
    }
    public class AngleSetting : UnitSetting<AngleUnitType>
    {
        internal AngleSetting(Database db, string name) : base(db, name, AngleUnitType.DecimalDegree) { Format = new Property<AngleFormatType>(db, "Ambient." + name + ".Format", AngleFormatType.DegreesMinutesSeconds); }
        public Property<AngleFormatType> Format { get; }
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        public Autodesk.Civil.Settings.SettingsRoot Settings => new Autodesk.Civil.Settings.SettingsRoot(Database);
    }
}
