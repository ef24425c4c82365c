// Stand-in for WPF's file dialogs (PresentationFramework, Microsoft.Win32), which Mono does not have. There is
// no WPF UI here: ShowDialog prints the dialog's title, filter and folder to the host's output and returns
// false, as cancelling the dialog does.
namespace Microsoft.Win32
{
    public abstract class CommonDialog
    {
        public abstract bool? ShowDialog();
    }

    public abstract class FileDialog : CommonDialog
    {
        public string Filter { get; set; }
        public string Title { get; set; }
        public string InitialDirectory { get; set; }
        public string FileName { get; set; } = "";

        public override bool? ShowDialog()
        {
            System.Windows.Window.Print("[WPF " + GetType().Name + "] " + Title + " (" + Filter + ", in " + InitialDirectory + ") closed: cancelled (no WPF UI here)");
            return false;
        }
    }

    public class SaveFileDialog : FileDialog { }
}
