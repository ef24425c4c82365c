// Stand-in for the Civil 3D ActiveX drawing settings' unit part (Autodesk.AECC.Interop.Land
// AeccSettingsDrawing, AeccSettingsUnitZone.DrawingUnits, AeccDrawingUnitType). The drawing units are the
// drawing's own insertion units (Database.Insunits).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AECC.Interop.Land
{
    public enum AeccDrawingUnitType { aeccDrawingUnitFeet = 1, aeccDrawingUnitMeters = 2 }

    public interface AeccSettingsUnitZone : IAeccSettingsUnitZone
    {
        AeccDrawingUnitType DrawingUnits { get; set; }
    }

    public interface AeccSettingsDrawing : IAeccSettingsDrawing
    {
        new AeccSettingsUnitZone UnitZoneSettings { get; }
    }

    partial class DrawingSettingsView : AeccSettingsDrawing, AeccSettingsUnitZone
    {
        AeccSettingsUnitZone AeccSettingsDrawing.UnitZoneSettings => this;
        public AeccDrawingUnitType DrawingUnits
        {
            get => db.Insunits == UnitsValue.Feet ? AeccDrawingUnitType.aeccDrawingUnitFeet : AeccDrawingUnitType.aeccDrawingUnitMeters;
            set => db.Insunits = value == AeccDrawingUnitType.aeccDrawingUnitFeet ? UnitsValue.Feet : UnitsValue.Meters;
        }
    }
}
