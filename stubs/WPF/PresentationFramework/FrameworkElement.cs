// Stand-in for WPF's FrameworkElement (PresentationFramework, System.Windows), which Mono does not have: an
// element of a window's tree (name, children, DataContext inherited from the parent, Loaded) whose properties
// may be bound (Binding) to the DataContext or to a static property, as the window's XAML sets them.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Data;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    public class FrameworkElement
    {
        object dataContext;
        internal readonly Dictionary<string, Binding> Bindings = new Dictionary<string, Binding>();
        internal readonly List<FrameworkElement> Children = new List<FrameworkElement>();

        public string Name { get; set; }
        public FrameworkElement Parent { get; internal set; }
        public object DataContext { get => dataContext ?? Parent?.DataContext; set => dataContext = value; }
        public event RoutedEventHandler Loaded;

        internal void RaiseLoaded()
        {
            Loaded?.Invoke(this, new RoutedEventArgs());
            foreach (var child in Children) child.RaiseLoaded();
        }

        /// <summary>The value of a property: its binding's source when it is bound, else the local value.</summary>
        internal object Value(string property, object local) => Bindings.TryGetValue(property, out var b) ? Resolve(b.Path) : local;

        object Resolve(string path)
        {
            if (string.IsNullOrEmpty(path)) return DataContext;
            if (path.StartsWith("("))
            {
                // "(prefix:Type.Property)": a static property of a type of the window's own assembly.
                var name = path.Trim('(', ')');
                name = name.Substring(name.IndexOf(':') + 1);
                int dot = name.LastIndexOf('.');
                var root = this;
                while (root.Parent != null) root = root.Parent;
                var type = root.GetType().Assembly.GetTypes().FirstOrDefault(t => t.Name == name.Substring(0, dot));
                return type?.GetProperty(name.Substring(dot + 1), BindingFlags.Public | BindingFlags.Static | BindingFlags.FlattenHierarchy)?.GetValue(null);
            }
            object v = DataContext;
            foreach (var part in path.Split('.'))
                v = v?.GetType().GetProperty(part)?.GetValue(v);
            return v;
        }

        /// <summary>Lines of what the element shows, for the printed window.</summary>
        internal virtual IEnumerable<string> Show(string indent) => Children.SelectMany(c => c.Show(indent));
    }
}
