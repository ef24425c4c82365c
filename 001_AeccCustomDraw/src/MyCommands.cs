/*
 * Registers MyCommands with AutoCAD as a command class; the class defines no commands.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

[assembly: CommandClass(typeof(AeccCustomDraw.MyCommands))]

namespace AeccCustomDraw
{
    public class MyCommands
    {
    }
}
