// The host's COMPARE / COMPAREWORKER (DWG Compare): while the comparison runs, the host regenerates the
// drawing on screen; the stand-in prints that regeneration as REGEN does (overrules see the command name).
using Autodesk.AutoCAD.Runtime;

namespace AcadHost
{
    public static class CompareCommands
    {
        [CommandMethod("COMPARE")]
        public static void Compare() => BuiltInCommands.Regen();

        [CommandMethod("COMPAREWORKER")]
        public static void CompareWorker() => BuiltInCommands.Regen();
    }
}
