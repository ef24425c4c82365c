// The host's right-click on an object: CONTEXTMENU takes the object (its handle) as the pickfirst selection,
// raises Popup of the object context menus added for its runtime class, prints the menu (hidden and
// disabled items marked), then clicks the item named by the next line ("Parent/Child"; an empty line
// clicks nothing).
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;

namespace AcadHost
{
    public static class ContextMenuCommand
    {
        static void Say(string s) => Host.Current.Output.WriteLine(s);

        [CommandMethod("CONTEXTMENU")]
        public static void ContextMenu()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            Host.Current.Output.Write("Select object: ");
            var answer = (Host.Current.NextLine() ?? "").Trim();
            Say(answer);
            if (!long.TryParse(answer, System.Globalization.NumberStyles.HexNumber, null, out var h)) { Say("*Invalid selection*"); return; }
            var id = doc.Database.GetObjectId(false, new Handle(h), 0);
            if (id.IsNull) { Say("*Invalid selection*"); return; }
            doc.Editor.SetImpliedSelection(new[] { id });
            try
            {
                var menus = ObjectContextMenus.For(id.GetObject(OpenMode.ForRead).GetRXClass()).ToList();
                foreach (var m in menus) m.RaisePopup();
                foreach (var m in menus) foreach (MenuItem item in m.MenuItems) Print(item, "");
                Host.Current.Output.Write("Menu item: ");
                var path = (Host.Current.NextLine() ?? "").Trim();
                Say(path);
                if (path.Length == 0) return;
                var names = path.Split('/');
                var list = menus.SelectMany(m => m.MenuItems.Cast<MenuItem>()).ToList();
                MenuItem hit = null;
                foreach (var n in names)
                {
                    hit = list.FirstOrDefault(i => i.Text == n && i.Visible);
                    if (hit == null) { Say("No menu item " + path); return; }
                    list = hit.MenuItems.Cast<MenuItem>().ToList();
                }
                if (!hit.Enabled) { Say("Menu item " + path + " is disabled"); return; }
                hit.PerformClick();
            }
            finally { doc.Editor.SetImpliedSelection(new ObjectId[0]); }
        }

        static void Print(MenuItem item, string indent)
        {
            Say(indent + (item.Text.Length == 0 ? "----" : item.Text) + (item.Visible ? "" : " (hidden)") + (item.Enabled ? "" : " (disabled)"));
            if (item.Visible) foreach (MenuItem c in item.MenuItems) Print(c, indent + "  ");
        }
    }
}
