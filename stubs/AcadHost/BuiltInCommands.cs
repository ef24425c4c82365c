// Commands of the host stand-in itself: LIST, REGEN, SAVE.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;

namespace AcadHost
{
    public static class BuiltInCommands
    {
        static Document Doc => Application.DocumentManager.MdiActiveDocument;
        static void Say(string s) => Host.Current.Output.WriteLine(s);

        /// <summary>Prints every object of the drawing but the symbol tables: handle, type, owner and contents.</summary>
        [CommandMethod("LIST")]
        public static void List()
        {
            foreach (var o in Doc.Database.AllObjects)
            {
                if (o is SymbolTable || o.IsErased || o is PolylineVertex3d) continue;
                Say(o.Handle + " " + o.GetType().Name + " " + o.Describe());
            }
        }

        /// <summary>What the last REGEN drew, by entity.</summary>
        public static List<KeyValuePair<Entity, List<Primitive>>> LastRegen { get; } = new List<KeyValuePair<Entity, List<Primitive>>>();

        /// <summary>Draws each visible model-space entity through the registered overrules and prints the primitives.</summary>
        [CommandMethod("REGEN")]
        public static void Regen()
        {
            LastRegen.Clear();
            var db = Doc.Database;
            var ms = (BlockTableRecord)db.CurrentSpaceId.GetObject(OpenMode.ForRead);
            foreach (ObjectId id in ms)
            {
                var e = (Entity)id.GetObject(OpenMode.ForRead);
                if (!e.Visible) continue;
                var lid = e.LayerId;
                if (!lid.IsNull && lid.GetObject(OpenMode.ForRead) is LayerTableRecord l && (l.IsOff || l.IsFrozen)) continue;
                var wd = new RecordingWorldDraw();
                e.WorldDraw(wd);
                LastRegen.Add(new KeyValuePair<Entity, List<Primitive>>(e, wd.Primitives));
                Say(e.GetType().Name + " " + e.Handle + ": " + wd.Primitives.Count + " primitives");
                foreach (var p in wd.Primitives) Say("  " + p);
            }
        }

        /// <summary>ZOOM and PLAN change only the view, which the stand-in does not show: each takes its option and ends.</summary>
        [CommandMethod("ZOOM")]
        public static void Zoom() => Doc.Editor.GetString("Specify corner of window, enter a scale factor (nX or nXP), or [All/Center/Dynamic/Extents/Previous/Scale/Window/Object] <real time>: ");

        [CommandMethod("PLAN")]
        public static void Plan() => Doc.Editor.GetString("Enter an option [Current ucs/Ucs/World] <Current>: ");

        [CommandMethod("SAVE")]
        public static void Save()
        {
            var r = Doc.Editor.GetString(new Autodesk.AutoCAD.EditorInput.PromptStringOptions("File name <" + Doc.Name + ">: ") { AllowSpaces = true });
            if (r.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK) return;
            var name = string.IsNullOrWhiteSpace(r.StringResult) ? Doc.Name : r.StringResult.Trim();
            Doc.Database.SaveAs(name, DwgVersion.Current);
            Say("Saved " + name);
        }
    }
}
