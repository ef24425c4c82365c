// Stand-in for the WPF controls a window's XAML names (PresentationFramework, System.Windows.Controls):
// ComboBox with its items (ItemsSource, DisplayMemberPath, SelectedIndex/SelectedItem, SelectionChanged)
// and Button with its content and Click. They print what they show as part of their window.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace System.Windows.Controls.Primitives
{
    public class Selector : FrameworkElement
    {
        int selectedIndex = -1;
        object itemsSource;

        public object ItemsSource { get => Value("ItemsSource", itemsSource); set => itemsSource = value; }
        public string DisplayMemberPath { get; set; }
        public object SelectedItem { get; private set; }
        public event SelectionChangedEventHandler SelectionChanged;

        List<object> Items => (ItemsSource as IEnumerable)?.Cast<object>().ToList() ?? new List<object>();

        /// <summary>Selects the item at the index (-1 when there is none) and raises SelectionChanged when the selection changes.</summary>
        public int SelectedIndex
        {
            get => selectedIndex;
            set
            {
                var items = Items;
                var old = SelectedItem;
                selectedIndex = value >= 0 && value < items.Count ? value : -1;
                SelectedItem = selectedIndex < 0 ? null : items[selectedIndex];
                if (!Equals(old, SelectedItem))
                    SelectionChanged?.Invoke(this, new SelectionChangedEventArgs());
            }
        }

        string Text(object item) => string.IsNullOrEmpty(DisplayMemberPath) ? item?.ToString() : item?.GetType().GetProperty(DisplayMemberPath)?.GetValue(item)?.ToString();

        internal override IEnumerable<string> Show(string indent) =>
            new[] { indent + GetType().Name + " " + Name + ":" }.Concat(Items.Select(i => indent + (Equals(i, SelectedItem) ? "  > " : "    ") + Text(i)));
    }

    public class ButtonBase : FrameworkElement
    {
        public object Content { get; set; }
        public event RoutedEventHandler Click;
        internal override IEnumerable<string> Show(string indent) => new[] { indent + "[" + Content + "] " + Name };
    }
}

namespace System.Windows.Controls
{
    public class ComboBox : Primitives.Selector { }
    public class Button : Primitives.ButtonBase { }

    public class SelectionChangedEventArgs : RoutedEventArgs { }

    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);
}
