// Stand-in for WPF's Window (PresentationFramework, System.Windows), which Mono does not have. There is no WPF
// UI here: ShowDialog raises Loaded as WPF does before the window appears, prints the window (title, lists,
// buttons) to the host's output and closes it as cancelled (false), as closing it with its close box would.
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;

namespace System.Windows
{
    public class Window : FrameworkElement
    {
        string title;
        bool closed;

        public Window() { }
        public string Title { get => (string)Value("Title", title); set => title = value; }

        public bool? ShowDialog()
        {
            closed = false;
            RaiseLoaded();
            if (closed) return false;
            Print("[WPF window] " + Title + " (" + GetType().Name + ")" + string.Concat(Show("  ").Select(l => "\n" + l)));
            Print("[WPF window] " + Title + " closed: cancelled (no WPF UI here)");
            closed = true;
            return false;
        }

        public void Close() => closed = true;

        internal static void Print(string text) => HostHooks.Write(text + Environment.NewLine);
    }
}
