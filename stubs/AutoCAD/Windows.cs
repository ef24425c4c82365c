// Stand-in for Autodesk.AutoCAD.Windows.Window (AcMgd), the window of a document: its state, place and
// size in device-independent units. The host has no real document window; the values are kept as set.
namespace Autodesk.AutoCAD.Windows
{
    public class Window
    {
        public enum State { Normal = 1, Minimized = 2, Maximized = 3 }
        public State WindowState { get; set; } = State.Maximized;
        public System.Windows.Point DeviceIndependentLocation { get; set; } = new System.Windows.Point(0, 0);
        public System.Windows.Size DeviceIndependentSize { get; set; } = new System.Windows.Size(1280, 800);
    }
}
