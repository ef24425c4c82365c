// Stand-in for WPF's Binding (PresentationFramework, System.Windows.Data), which Mono does not have: the path
// a window's XAML binds a property to; FrameworkElement resolves it when the value is read.
namespace System.Windows.Data
{
    public class Binding
    {
        public string Path { get; set; }
    }
}
