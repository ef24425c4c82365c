// Stand-in for AutoCAD's right-click menu extensions (AcMgd Autodesk.AutoCAD.Windows.ContextMenuExtension,
// MenuItem) and the object context menus the application keeps (Application.AddObjectContextMenuExtension).
// The host's CONTEXTMENU command raises Popup for a picked object and clicks an item.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Windows
{
    public class MenuItem
    {
        public MenuItem(string text) { Text = text; }
        public string Text { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public MenuItemCollection MenuItems { get; } = new MenuItemCollection();
        public event EventHandler Click;
        /// <summary>The host clicks the item.</summary>
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }

    public class MenuItemCollection : List<MenuItem>
    {
        public new int Add(MenuItem item) { base.Add(item); return Count - 1; }
    }

    public class ContextMenuExtension
    {
        public MenuItemCollection MenuItems { get; } = new MenuItemCollection();
        public event EventHandler Popup;
        /// <summary>The host raises Popup before showing the menu.</summary>
        public void RaisePopup() => Popup?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>The object context menus added by plug-ins, with the runtime class each applies to.</summary>
    public static class ObjectContextMenus
    {
        static readonly List<Tuple<RXClass, ContextMenuExtension>> menus = new List<Tuple<RXClass, ContextMenuExtension>>();
        public static void Add(RXClass cls, ContextMenuExtension menu) => menus.Add(Tuple.Create(cls, menu));
        public static void Remove(RXClass cls, ContextMenuExtension menu) => menus.RemoveAll(m => m.Item1 == cls && m.Item2 == menu);
        /// <summary>The menus for an object of the runtime class.</summary>
        public static IEnumerable<ContextMenuExtension> For(RXClass cls) => menus.Where(m => cls.IsDerivedFrom(m.Item1)).Select(m => m.Item2).ToList();
    }
}
