// Stand-in for the Civil 3D ActiveX interop Autodesk.AECC.Interop.Land (AeccXLandLib) and
// Autodesk.AECC.Interop.Base: the interfaces and enums of alignments, profiles, profile views, bands and
// their styles. They are implemented by the stand-in objects themselves (Profile, ProfileView, the band
// styles) and by the small views of InteropDocument.cs, so every answer is computed from the drawing.
using System.Collections;

namespace Autodesk.AECC.Interop.Base
{
    /// <summary>Base of the Civil ActiveX objects (the interop's IAeccBaseObject).</summary>
    public interface IAeccBaseObject
    {
        string Handle { get; }
    }
}

namespace Autodesk.AECC.Interop.Land
{
    public enum AeccDisplayOrientation { aeccDisplayOrientationPlan = 0, aeccDisplayOrientationModel = 1, aeccDisplayOrientationProfile = 2, aeccDisplayOrientationSection = 3 }
    public enum AeccProfileType { aeccExistingGround = 0, aeccFinishedGround = 1 }
    public enum AeccProfilePVICurveType { aeccNoCurve = 0, aeccParabola = 1, aeccProfileArc = 2, aeccAsymmetric = 3 }
    public enum AeccBandStyleType { aeccProfileDataBandStyle = 0, aeccVerticalGeometryBandStyle = 1, aeccHorizontalGeometryBandStyle = 2, aeccSuperElevationBandStyle = 3 }
    public enum AeccLabelSetType { aeccAlignmentMajorStationsLabelSet = 0, aeccAlignmentMinorStationsLabelSet = 1 }
    public enum AeccStationEquationType { aeccIncreasing = 0, aeccDecreasing = 1 }
    public enum AeccStationType { aeccAll = 0, aeccMajor = 1, aeccMinor = 2, aeccEquation = 3, aeccGeometryPoint = 4 }
    public enum AeccAlignmentEntityType { aeccTangent = 1, aeccArc = 2, aeccSpiral = 3, aeccSpiralCurveSpiralGroup = 4 }
    public enum AeccAlignmentSpiralDirectionType { aeccAlignmentSpiralDirectionLeft = 0, aeccAlignmentSpiralDirectionRight = 1 }

    // ---- settings -------------------------------------------------------------------------------
    public interface IAeccSettingsUnitZone { double DrawingScale { get; } }
    public interface IAeccSettingsDrawing { IAeccSettingsUnitZone UnitZoneSettings { get; } }
    public interface IAeccSettingsRoot { IAeccSettingsDrawing DrawingSettings { get; } }

    // ---- database, sites, alignments ---------------------------------------------------------
    public interface AeccSites : IEnumerable { int Count { get; } AeccSite Item(object index); }
    public interface IAeccSite : Base.IAeccBaseObject
    {
        string Name { get; }
        AeccAlignments Alignments { get; }
    }
    public interface AeccAlignments : IEnumerable { int Count { get; } AeccAlignment Item(object index); }
    public interface AeccAlignmentsSiteless : AeccAlignments { }

    public interface IAeccStationEquation
    {
        AeccStationEquationType Type { get; }
        double StationBack { get; }
        double StationAhead { get; }
        double RawStationBack { get; }
    }
    public interface AeccStationEquation : IAeccStationEquation { }
    public interface IAeccStationEquations : IEnumerable { int Count { get; } AeccStationEquation Item(int index); }

    public interface AeccAlignmentStation
    {
        double Station { get; }
        AeccStationType Type { get; }
    }
    public interface IAeccAlignmentStations : IEnumerable { int Count { get; } AeccAlignmentStation Item(int index); }

    public interface IAeccAlignmentEntity
    {
        AeccAlignmentEntityType Type { get; }
        int Id { get; }
        double StartingStation { get; }
        double EndingStation { get; }
        double Length { get; }
        /// <summary>Id of the entity before / after (0 when none).</summary>
        int EntityBefore { get; }
        int EntityAfter { get; }
    }
    public interface IAeccAlignmentTangent : IAeccAlignmentEntity { }
    public interface IAeccAlignmentArc : IAeccAlignmentEntity
    {
        double Radius { get; }
        bool Clockwise { get; }
        double DeflectedAngle { get; }
        double ExternalTangent { get; }
        double ExternalSecant { get; }
    }
    public interface IAeccAlignmentSpiral : IAeccAlignmentEntity
    {
        double A { get; }
        double RadiusIn { get; }
        double RadiusOut { get; }
        AeccAlignmentSpiralDirectionType Direction { get; }
    }
    public interface IAeccAlignmentSCSGroup : IAeccAlignmentEntity
    {
        IAeccAlignmentSpiral SpiralIn { get; }
        IAeccAlignmentArc Arc { get; }
        IAeccAlignmentSpiral SpiralOut { get; }
    }
    public interface IAeccAlignmentEntities : IEnumerable
    {
        int Count { get; }
        IAeccAlignmentEntity Item(int index);
        IAeccAlignmentEntity EntityAtId(int id);
    }

    /// <summary>
    /// Carries only these members here, while the Civil 3D interop alignment also offers station
    /// and offset queries such as PointLocation and StationOffset.
    /// </summary>
    public interface IAeccAlignment : Base.IAeccBaseObject
    {
        string Name { get; }
        double StartingStation { get; }
        double EndingStation { get; }
        IAeccStationEquations StationEquations { get; }
        IAeccAlignmentEntities Entities { get; }
        AeccProfiles Profiles { get; }
        AeccProfileViews ProfileViews { get; }
        AeccAlignmentLabelSet LabelSet { get; }
        IAeccAlignmentStations GetStations(AeccStationType type, double majorInterval, double minorInterval);
    }

    // ---- labels ----------------------------------------------------------------------------------
    public interface AeccPropertyString { string Value { get; } }
    public interface IAeccPropertyDouble { double Value { get; } }
    public interface IAeccPropertyColor { int Value { get; } }
    public interface IAeccLabelStyleTextComponent
    {
        AeccPropertyString Contents { get; }
        IAeccPropertyDouble Height { get; }
        IAeccPropertyColor Color { get; }
    }
    public interface IAeccLabelStyleTextComponents : IEnumerable
    {
        int Count { get; }
        IAeccLabelStyleTextComponent this[int index] { get; }
    }
    public interface AeccLabelStyle
    {
        string Name { get; }
        IAeccLabelStyleTextComponents TextComponents { get; }
    }
    public interface IAeccLabelMajorStationSetItem { AeccLabelSetType Type { get; } double Increment { get; } AeccLabelStyle Style { get; } }
    public interface IAeccLabelMinorStationSetItem { AeccLabelSetType Type { get; } double Increment { get; } AeccLabelStyle Style { get; } }
    public interface IAeccLabelMajorStationSet { int Count { get; } IAeccLabelMajorStationSetItem Item(int index); }
    public interface IAeccLabelMinorStationSet { int Count { get; } IAeccLabelMinorStationSetItem Item(int index); }
    public interface AeccAlignmentLabelSet
    {
        IAeccLabelMajorStationSet MajorStationLabelSet { get; }
        IAeccLabelMinorStationSet MinorStationLabelSet { get; }
    }
    public interface IAeccLabelSetItem { AeccLabelStyle Style { get; } }
    public interface IAeccLabelSet { int Count { get; } IAeccLabelSetItem Item(int index); }
    public interface AeccProfileLabelSet
    {
        IAeccLabelSet CrestCurvesLabelSet { get; }
        IAeccLabelSet SagCurvesLabelSet { get; }
    }

    // ---- display styles and band styles ------------------------------------------------------------
    public interface IAeccDisplayStyle
    {
        string Layer { get; }
        int Color { get; }
        bool Visible { get; }
    }
    public interface AeccDisplayStyle : IAeccDisplayStyle { }
    public interface IAeccBandTitleStyle
    {
        string Text { get; }
        double OffsetFromBand { get; }
        double TextBoxWidth { get; }
        double TextHeight { get; }
    }
    public interface IAeccBandTickStyle { double SmallTicksAtTopSize { get; } }
    public interface AeccBandLabelStyle : AeccLabelStyle { IAeccBandTickStyle TickStyle { get; } }
    public interface IAeccBandStyle
    {
        string Name { get; }
        AeccBandStyleType Type { get; }
        double Height { get; }
        IAeccDisplayStyle BorderDisplayStyle2d { get; }
        IAeccDisplayStyle TitleBoxDisplayStyle2d { get; }
        IAeccDisplayStyle TitleBoxTextDisplayStyle2d { get; }
        IAeccBandTitleStyle TitleStyle { get; }
    }
    public interface IAeccBandProfileDataStyle : IAeccBandStyle { AeccBandLabelStyle MajorIncrementLabelStyle { get; } }
    public interface IAeccBandVerticalGeometryStyle : IAeccBandStyle { AeccBandLabelStyle UphillTangentLabelStyle { get; } }
    public interface IAeccBandHorizontalGeometryStyle : IAeccBandStyle { AeccBandLabelStyle TangentLabelStyle { get; } }
    public interface IAeccBandSuperElevationStyle : IAeccBandStyle { AeccBandLabelStyle NormalCrownLocationLabelStyle { get; } }
    public interface IAeccBandProfileDataStyles { int Count { get; } IAeccBandProfileDataStyle this[int index] { get; } }
    public interface IAeccBandVerticalGeometryStyles { int Count { get; } IAeccBandVerticalGeometryStyle this[int index] { get; } }
    public interface IAeccBandHorizontalGeometryStyles { int Count { get; } IAeccBandHorizontalGeometryStyle this[int index] { get; } }
    public interface IAeccBandSuperElevationStyles { int Count { get; } IAeccBandSuperElevationStyle this[int index] { get; } }
    public interface IAeccProfileViewBandStyles
    {
        IAeccBandProfileDataStyles ProfileDataBandStyles { get; }
        IAeccBandVerticalGeometryStyles VerticalGeometryBandStyles { get; }
        IAeccBandHorizontalGeometryStyles HorizontalGeometryBandStyles { get; }
        IAeccBandSuperElevationStyles SuperElevationBandStyles { get; }
    }

    // ---- profiles ----------------------------------------------------------------------------------
    public interface IAeccProfilePVI
    {
        double Station { get; }
        double Elevation { get; }
        double GradeIn { get; }
        double GradeOut { get; }
    }
    public interface IAeccProfilePVICurve : IAeccProfilePVI
    {
        AeccProfilePVICurveType EntityType { get; }
        double BeginStation { get; }
        double EndStation { get; }
        double BeginElevation { get; }
        double EndElevation { get; }
    }
    public interface IAeccProfilePVICurveParabolic : IAeccProfilePVICurve { double Radius { get; } }
    public interface IAeccProfilePVICurveCircular : IAeccProfilePVICurve { double Radius { get; } }
    public interface IAeccProfilePVICurveAsymmetric : IAeccProfilePVICurve { double VerticalLength1 { get; } }
    public interface IAeccProfilePVIs : IEnumerable { int Count { get; } IAeccProfilePVI Item(int index); }
    public interface IAeccProfileStyle
    {
        string Name { get; }
        AeccDisplayStyle LineExtensionDisplayStyle2d { get; }
    }
    public interface IAeccProfile : Base.IAeccBaseObject
    {
        string Name { get; }
        AeccProfileType Type { get; }
        bool Visible { get; }
        double StartingStation { get; }
        double EndingStation { get; }
        IAeccProfilePVIs PVIs { get; }
        IAeccProfileStyle Style { get; }
        double ElevationAt(double station);
    }
    public interface AeccProfile : IAeccProfile { }
    public interface IAeccProfiles : IEnumerable { int Count { get; } AeccProfile Item(object index); }
    public interface AeccProfiles : IAeccProfiles { }

    // ---- profile views -------------------------------------------------------------------------------
    public interface IAeccProfileViewBandSetItem
    {
        IAeccBandStyle BandStyle { get; }
        IAeccProfile Profile1 { get; }
        IAeccProfile Profile2 { get; }
    }
    public interface AeccProfileViewBandSetItem : IAeccProfileViewBandSetItem { }
    public interface IAeccProfileViewBandSet : IEnumerable { int Count { get; } AeccProfileViewBandSetItem Item(int index); }
    public interface IAeccProfileOverride
    {
        IAeccProfile Profile { get; }
        bool Draw { get; }
        AeccProfileLabelSet LabelSet { get; }
    }
    public interface IAeccProfileOverrides : IEnumerable { int Count { get; } IAeccProfileOverride Item(int index); }
    public interface IAeccGraphTickStyle
    {
        double Interval { get; }
        double Size { get; }
        double Height { get; }
        string Text { get; }
    }
    public interface IAeccGraphAxisStyle
    {
        IAeccGraphTickStyle MajorTickStyle { get; }
        IAeccGraphTickStyle MinorTickStyle { get; }
        AeccDisplayStyle DisplaySyle2d { get; }
    }
    public interface IAeccProfileViewStyle
    {
        string Name { get; }
        IAeccGraphAxisStyle LeftAxis { get; }
    }
    public interface IAeccProfileView : Base.IAeccBaseObject
    {
        string Name { get; }
        AeccAlignment Parent { get; }
        double StationStart { get; }
        double StationEnd { get; }
        double ElevationMin { get; }
        double ElevationMax { get; }
        double VerticalScale { get; }
        IAeccProfileViewBandSet BandSet { get; }
        IAeccProfileOverrides Overrides { get; }
        IAeccProfileViewStyle Style { get; }
        void FindXYAtStationAndElevation(double station, double elevation, out double x, out double y, out object reserved);
        void Update();
    }
    public interface AeccProfileViews : IEnumerable { int Count { get; } IAeccProfileView Item(object index); }

    /// <summary>The interop's get_Style() accessors, which C# reaches through the Style property.</summary>
    public static class AeccStyleAccessors
    {
        public static IAeccProfileStyle get_Style(this IAeccProfile p) => p.Style;
        public static IAeccProfileViewStyle get_Style(this IAeccProfileView v) => v.Style;
    }
}
