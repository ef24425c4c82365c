// Stand-in for Civil 3D's profile-view band styles, profile-view styles, profile styles and alignment
// label-set styles (Autodesk.Civil.DatabaseServices.Styles) with their ActiveX side (IAeccBandStyle and
// the typed band styles, display styles, title style, band label style with its first text component and
// tick, IAeccProfileViewStyle with its left axis, IAeccProfileStyle, the alignment's station label sets).
// Each is a named style object of the drawing; what the drawing file holds is what the interfaces answer.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    /// <summary>Layer and colour (ACI, 256 = by layer) of one display component.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class DisplayStyle : AeccDisplayStyle
    {
        [JsonProperty] public string Layer { get; set; } = "0";
        [JsonProperty] public int Color { get; set; } = 256;
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool Invisible { get; set; }
        public bool Visible => !Invisible;
    }

    /// <summary>A label text component: contents with its format codes, height (drawing units at 1:1), colour.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class LabelTextComponent : IAeccLabelStyleTextComponent, AeccPropertyString, IAeccPropertyDouble, IAeccPropertyColor
    {
        [JsonProperty] public string Contents { get; set; } = "";
        [JsonProperty] public double Height { get; set; } = 0.0025;
        [JsonProperty] public int Color { get; set; } = 256;
        AeccPropertyString IAeccLabelStyleTextComponent.Contents => this;
        IAeccPropertyDouble IAeccLabelStyleTextComponent.Height => this;
        IAeccPropertyColor IAeccLabelStyleTextComponent.Color => this;
        string AeccPropertyString.Value => Contents;
        double IAeccPropertyDouble.Value => Height;
        int IAeccPropertyColor.Value => Color;
    }

    class TextComponents : IAeccLabelStyleTextComponents
    {
        readonly List<LabelTextComponent> items;
        public TextComponents(List<LabelTextComponent> items) { this.items = items ?? new List<LabelTextComponent>(); }
        public int Count => items.Count;
        public IAeccLabelStyleTextComponent this[int index] => items[index];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>The band's label style: its text components and its tick size at the band top.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class BandLabelStyle : AeccBandLabelStyle, IAeccBandTickStyle
    {
        [JsonProperty] public string Name { get; set; } = "";
        [JsonProperty] public List<LabelTextComponent> Text { get; set; } = new List<LabelTextComponent>();
        [JsonProperty] public double TickSize { get; set; } = 0.001;
        public IAeccLabelStyleTextComponents TextComponents => new TextComponents(Text);
        public IAeccBandTickStyle TickStyle => this;
        double IAeccBandTickStyle.SmallTicksAtTopSize => TickSize;
    }

    /// <summary>The band title: text, offset of the title box from the band, its width, text height.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class BandTitleStyle : IAeccBandTitleStyle
    {
        [JsonProperty] public string Text { get; set; } = "";
        [JsonProperty] public double OffsetFromBand { get; set; }
        [JsonProperty] public double TextBoxWidth { get; set; } = 0.03;
        [JsonProperty] public double TextHeight { get; set; } = 0.0025;
    }

    /// <summary>A profile-view band style. Height, offsets and text heights are in drawing units at 1:1
    /// (metres of paper), as the band drawers scale them.</summary>
    public abstract class BandStyle : StyleBase, IAeccBandProfileDataStyle, IAeccBandVerticalGeometryStyle, IAeccBandHorizontalGeometryStyle, IAeccBandSuperElevationStyle
    {
        [JsonProperty] public double Height { get; set; } = 0.015;
        [JsonProperty] public DisplayStyle Border { get; set; } = new DisplayStyle();
        [JsonProperty] public DisplayStyle TitleBox { get; set; } = new DisplayStyle();
        [JsonProperty] public DisplayStyle TitleText { get; set; } = new DisplayStyle();
        [JsonProperty] public BandTitleStyle Title { get; set; } = new BandTitleStyle();
        [JsonProperty] public BandLabelStyle Label { get; set; } = new BandLabelStyle();
        public abstract AeccBandStyleType Type { get; }
        public IAeccDisplayStyle BorderDisplayStyle2d => Border;
        public IAeccDisplayStyle TitleBoxDisplayStyle2d => TitleBox;
        public IAeccDisplayStyle TitleBoxTextDisplayStyle2d => TitleText;
        public IAeccBandTitleStyle TitleStyle => Title;
        /// <summary>
        /// In this stub all four of these label-style properties return the same Label object, so a
        /// change made through one shows through the others; in Civil 3D a band style keeps a
        /// separate label style for each of these settings.
        /// </summary>
        public AeccBandLabelStyle MajorIncrementLabelStyle => Label;
        public AeccBandLabelStyle UphillTangentLabelStyle => Label;
        public AeccBandLabelStyle TangentLabelStyle => Label;
        public AeccBandLabelStyle NormalCrownLocationLabelStyle => Label;
        public override string Describe() => base.Describe() + " " + GetType().Name + " height " + Height;
    }
    public class ProfileDataBandStyle : BandStyle { public override AeccBandStyleType Type => AeccBandStyleType.aeccProfileDataBandStyle; }
    public class VerticalGeometryBandStyle : BandStyle { public override AeccBandStyleType Type => AeccBandStyleType.aeccVerticalGeometryBandStyle; }
    public class HorizontalGeometryBandStyle : BandStyle { public override AeccBandStyleType Type => AeccBandStyleType.aeccHorizontalGeometryBandStyle; }
    public class SuperElevationBandStyle : BandStyle { public override AeccBandStyleType Type => AeccBandStyleType.aeccSuperElevationBandStyle; }

    /// <summary>The band styles of the drawing by kind (IAeccProfileViewBandStyles).</summary>
    public class ProfileViewBandStyles : IAeccProfileViewBandStyles, IAeccBandProfileDataStyles, IAeccBandVerticalGeometryStyles, IAeccBandHorizontalGeometryStyles, IAeccBandSuperElevationStyles
    {
        readonly Database db; readonly AeccBandStyleType? kind;
        public ProfileViewBandStyles(Database db, AeccBandStyleType? kind = null) { this.db = db; this.kind = kind; }
        List<BandStyle> Items => db.AllObjects.OfType<BandStyle>().Where(s => !s.IsErased && (kind == null || s.Type == kind)).ToList();
        public int Count => Items.Count;
        BandStyle At(int i) => Items[i];
        IAeccBandProfileDataStyle IAeccBandProfileDataStyles.this[int i] => At(i);
        IAeccBandVerticalGeometryStyle IAeccBandVerticalGeometryStyles.this[int i] => At(i);
        IAeccBandHorizontalGeometryStyle IAeccBandHorizontalGeometryStyles.this[int i] => At(i);
        IAeccBandSuperElevationStyle IAeccBandSuperElevationStyles.this[int i] => At(i);
        public IAeccBandProfileDataStyles ProfileDataBandStyles => new ProfileViewBandStyles(db, AeccBandStyleType.aeccProfileDataBandStyle);
        public IAeccBandVerticalGeometryStyles VerticalGeometryBandStyles => new ProfileViewBandStyles(db, AeccBandStyleType.aeccVerticalGeometryBandStyle);
        public IAeccBandHorizontalGeometryStyles HorizontalGeometryBandStyles => new ProfileViewBandStyles(db, AeccBandStyleType.aeccHorizontalGeometryBandStyle);
        public IAeccBandSuperElevationStyles SuperElevationBandStyles => new ProfileViewBandStyles(db, AeccBandStyleType.aeccSuperElevationBandStyle);
    }

    /// <summary>Tick marks of a graph axis: interval (elevation units), size and text height (paper units), label text.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class GraphTickStyle : IAeccGraphTickStyle
    {
        [JsonProperty] public double Interval { get; set; } = 1;
        [JsonProperty] public double Size { get; set; } = 0.002;
        [JsonProperty] public double Height { get; set; } = 0.0025;
        [JsonProperty] public string Text { get; set; } = "<[Profile View Point Elevation(Um|P2)]>";
    }
    [JsonObject(MemberSerialization.OptIn)]
    public class GraphAxisStyle : IAeccGraphAxisStyle
    {
        [JsonProperty] public GraphTickStyle MajorTick { get; set; } = new GraphTickStyle { Interval = 5 };
        [JsonProperty] public GraphTickStyle MinorTick { get; set; } = new GraphTickStyle { Interval = 1, Size = 0.001 };
        [JsonProperty] public DisplayStyle Display { get; set; } = new DisplayStyle();
        public IAeccGraphTickStyle MajorTickStyle => MajorTick;
        public IAeccGraphTickStyle MinorTickStyle => MinorTick;
        public AeccDisplayStyle DisplaySyle2d => Display;
    }
    public class ProfileViewStyle : StyleBase, IAeccProfileViewStyle
    {
        [JsonProperty] public GraphAxisStyle LeftAxisStyle { get; set; } = new GraphAxisStyle();
        public IAeccGraphAxisStyle LeftAxis => LeftAxisStyle;
    }
    public class ProfileStyle : StyleBase, IAeccProfileStyle
    {
        [JsonProperty] public DisplayStyle LineExtension { get; set; } = new DisplayStyle();
        public AeccDisplayStyle LineExtensionDisplayStyle2d => LineExtension;
    }

    /// <summary>An alignment label set: the major and minor station labels with their increments
    /// (Major/MinorText empty: that label is absent from the set).</summary>
    public class AlignmentLabelSetStyle : StyleBase, AeccAlignmentLabelSet
    {
        [JsonProperty] public double MajorIncrement { get; set; } = 100;
        [JsonProperty] public double MinorIncrement { get; set; } = 20;
        [JsonProperty] public string MajorText { get; set; } = "";
        [JsonProperty] public string MinorText { get; set; } = "";
        public IAeccLabelMajorStationSet MajorStationLabelSet => new StationLabels(this, true);
        public IAeccLabelMinorStationSet MinorStationLabelSet => new StationLabels(this, false);

        class StationLabels : IAeccLabelMajorStationSet, IAeccLabelMinorStationSet, IAeccLabelMajorStationSetItem, IAeccLabelMinorStationSetItem, AeccLabelStyle
        {
            readonly AlignmentLabelSetStyle s; readonly bool major;
            public StationLabels(AlignmentLabelSetStyle s, bool major) { this.s = s; this.major = major; }
            string Text => major ? s.MajorText : s.MinorText;
            public int Count => string.IsNullOrEmpty(Text) ? 0 : 1;
            IAeccLabelMajorStationSetItem IAeccLabelMajorStationSet.Item(int index) => index < Count ? this : throw new System.ArgumentOutOfRangeException(nameof(index));
            IAeccLabelMinorStationSetItem IAeccLabelMinorStationSet.Item(int index) => index < Count ? this : throw new System.ArgumentOutOfRangeException(nameof(index));
            public AeccLabelSetType Type => major ? AeccLabelSetType.aeccAlignmentMajorStationsLabelSet : AeccLabelSetType.aeccAlignmentMinorStationsLabelSet;
            public double Increment => major ? s.MajorIncrement : s.MinorIncrement;
            public AeccLabelStyle Style => this;
            public string Name => s.Name;
            public IAeccLabelStyleTextComponents TextComponents => new TextComponents(new List<LabelTextComponent> { new LabelTextComponent { Contents = Text } });
        }
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        /// <summary>The alignment's label set (an AlignmentLabelSetStyle).</summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public ObjectId LabelSetStyleId { get; set; }
    }
}
