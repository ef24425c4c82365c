// Stand-in for WPF's routed event arguments and handler (PresentationCore, System.Windows), which Mono does
// not have: plain arguments passed to the handlers the stand-in's elements raise.
using System.Reflection;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    public class RoutedEventArgs : EventArgs { }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);
}
