// Stand-in for the ActiveX enum AeccSuperElevCrossSegType of Civil 3D's land interop (Autodesk.AECC.Interop.Land):
// the cross segment a superelevation slope is asked for, in the order of the managed SuperelevationCrossSegmentType.
namespace Autodesk.AECC.Interop.Land
{
    public enum AeccSuperElevCrossSegType
    {
        aeccSuperElevLeftOutShoulderCrossSlope = 0, aeccSuperElevLeftOutLaneCrossSlope = 1, aeccSuperElevLeftInLaneCrossSlope = 2, aeccSuperElevLeftInShoulderCrossSlope = 3,
        aeccSuperElevRightInShoulderCrossSlope = 4, aeccSuperElevRightInLaneCrossSlope = 5, aeccSuperElevRightOutLaneCrossSlope = 6, aeccSuperElevRightOutShoulderCrossSlope = 7,
    }
}
