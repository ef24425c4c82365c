// Stand-in for WPF's MessageBox (PresentationFramework, System.Windows), which Mono does not have. There is
// no WPF UI here: the box prints its caption and text to the host's output and is closed as cancelled
// (Cancel, or No when there is no Cancel; an OK-only box closes with OK, as WPF's does).
namespace System.Windows
{
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }
    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button)
        {
            var result = button == MessageBoxButton.OK ? MessageBoxResult.OK : button == MessageBoxButton.YesNo ? MessageBoxResult.No : MessageBoxResult.Cancel;
            Window.Print("[WPF message box] " + caption + ": " + messageBoxText + " (" + button + ") -> " + result);
            return result;
        }
    }
}
