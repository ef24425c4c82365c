// Stand-in for Autodesk.AutoCAD.Runtime.ProgressMeter (AcMgd): the status-bar progress meter. It counts the
// steps against the limit; the host has no status bar, so it shows nothing.
namespace Autodesk.AutoCAD.Runtime
{
    public class ProgressMeter : DisposableWrapper
    {
        public string Message { get; private set; } = "";
        public int Limit { get; private set; }
        public int Position { get; private set; }
        public bool Running { get; private set; }
        public void Start(string message) { Message = message ?? ""; Position = 0; Running = true; }
        public void SetLimit(int max) => Limit = max;
        public void MeterProgress() { if (Position < Limit) Position++; }
        public void Stop() => Running = false;
    }
}
