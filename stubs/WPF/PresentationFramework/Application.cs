// Stand-in for WPF's Application.LoadComponent (PresentationFramework, System.Windows), which Mono does not
// have. It reads the compiled XAML (BAML) the component's assembly holds in "<Assembly>.g.resources", builds
// its element tree (the stand-in controls, other elements as plain FrameworkElements), sets the properties
// the controls hold (names, text, bindings) and hands each connected element to the component's
// IComponentConnector.Connect, as WPF does. Only the BAML records such windows hold are read.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Text;
using System.Windows.Data;
using System.Windows.Markup;

namespace System.Windows
{
    public class Application
    {
        public static void LoadComponent(object component, Uri resourceLocator)
        {
            // "/Assembly;component/path.xaml" → resource "path.baml" of "Assembly.g.resources".
            var parts = resourceLocator.OriginalString.TrimStart('/').Split(new[] { ";component/" }, StringSplitOptions.None);
            var asm = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == parts[0]) ?? component.GetType().Assembly;
            var key = Path.ChangeExtension(parts[1], ".baml").ToLowerInvariant();
            using (var resources = asm.GetManifestResourceStream(asm.GetName().Name + ".g.resources"))
            using (var reader = new ResourceReader(resources))
            {
                var entry = reader.Cast<DictionaryEntry>().FirstOrDefault(e => (string)e.Key == key);
                if (entry.Value == null) throw new IOException("Cannot locate resource '" + key + "'.");
                new BamlReader((Stream)entry.Value, component).Read();
            }
        }
    }

    /// <summary>Walks BAML records: element starts/ends, properties, bindings, connection ids.</summary>
    class BamlReader : BinaryReader
    {
        // WPF's known element and property ids (negative in BAML) of the elements and properties the stand-in holds.
        static readonly Dictionary<int, Type> KnownTypes = new Dictionary<int, Type>
        {
            [20] = typeof(Binding), [55] = typeof(Controls.Button), [92] = typeof(Controls.ComboBox),
        };
        static readonly Dictionary<int, string> KnownProperties = new Dictionary<int, string> { [14] = "Content", [82] = "ItemsSource" };

        readonly object component;
        readonly Dictionary<int, string> assemblies = new Dictionary<int, string>();
        readonly Dictionary<int, string> types = new Dictionary<int, string>();
        readonly Dictionary<int, string> properties = new Dictionary<int, string>();
        readonly Stack<object> elements = new Stack<object>();
        readonly Stack<string> complexProperties = new Stack<string>();
        readonly List<object> constructorArguments = new List<object>();
        bool inConstructorParameters;

        public BamlReader(Stream s, object component) : base(s, Encoding.UTF8) { this.component = component; }

        public void Read()
        {
            BaseStream.Position = ReadInt32() + 4 + 12;  // "MSBAML" feature id, then reader/updater/writer versions
            while (BaseStream.Position < BaseStream.Length)
            {
                long start = BaseStream.Position;
                int type = ReadByte();
                if (Variable.Contains(type)) ReadVariable(type, start + 1 + Size());
                else if (!ReadFixed(type)) return;
            }
        }

        static readonly HashSet<int> Variable = new HashSet<int> { 5, 6, 15, 16, 17, 20, 24, 25, 27, 28, 29, 30, 31, 32, 36, 38 };

        int Size() => Read7BitEncodedInt();  // counts from the size field itself

        void ReadVariable(int type, long end)
        {
            switch (type)
            {
                case 28: assemblies[ReadUInt16()] = ReadString(); break;                                   // AssemblyInfo
                case 29: { int id = ReadUInt16(); int asm = ReadUInt16() & 0xfff; types[id] = ReadString() + ", " + assemblies[asm]; break; } // TypeInfo
                case 31: { int id = ReadUInt16(); ReadInt16(); ReadByte(); properties[id] = ReadString(); break; }  // AttributeInfo
                case 5:                                                                                     // Property
                case 36: { string name = Property(ReadInt16()); Set(elements.Peek(), name, ReadString()); break; } // PropertyWithConverter
                case 16: { var text = ReadString(); if (inConstructorParameters) constructorArguments.Add(text); break; } // Text
            }
            BaseStream.Position = end;
        }

        bool ReadFixed(int type)
        {
            switch (type)
            {
                case 1: ReadBytes(6); break;                          // DocumentStart
                case 2: return false;                                 // DocumentEnd
                case 3: ElementStart(ReadInt16()); ReadByte(); break; // ElementStart
                case 4: ElementEnd(); break;                          // ElementEnd
                case 7: complexProperties.Push(Property(ReadInt16())); break; // PropertyComplexStart
                case 8: complexProperties.Pop(); break;               // PropertyComplexEnd
                case 26: case 41: break;                              // EndAttributes, KeyElementEnd
                case 42: inConstructorParameters = true; constructorArguments.Clear(); break;
                case 43: inConstructorParameters = false; break;
                case 45: ((IComponentConnector)component).Connect(ReadInt32(), elements.Peek()); break; // ConnectionId
                case 46: ReadInt16(); break;                          // ContentProperty
                case 53: ReadBytes(8); break;                         // LineNumberAndPosition
                case 54: ReadBytes(4); break;                         // LinePosition
                default: throw new NotSupportedException("BAML record type " + type + " is not read by the WPF stand-in.");
            }
            return true;
        }

        string Property(short id) => id < 0 ? (KnownProperties.TryGetValue(-id, out var n) ? n : null) : properties[id];

        void ElementStart(short id)
        {
            object element;
            if (elements.Count == 0) element = component;
            else
            {
                var type = id < 0 ? (KnownTypes.TryGetValue(-id, out var t) ? t : typeof(FrameworkElement)) : Type.GetType(types[id], true);
                element = Activator.CreateInstance(type);
            }
            elements.Push(element);
        }

        void ElementEnd()
        {
            var element = elements.Pop();
            if (element is Binding b && constructorArguments.Count > 0 && b.Path == null) b.Path = (string)constructorArguments[0];
            if (elements.Count == 0) return;
            var parent = elements.Peek();
            if (complexProperties.Count > 0 && complexProperties.Peek() != null && !(parent is Binding))
            {
                // A property element: a binding is kept on the element, another value set.
                if (element is Binding binding && parent is FrameworkElement fe) fe.Bindings[complexProperties.Peek()] = binding;
                else Set(parent, complexProperties.Peek(), element);
            }
            else if (parent is FrameworkElement p && element is FrameworkElement child)
            {
                child.Parent = p;
                p.Children.Add(child);
            }
        }

        /// <summary>Sets a property the stand-in element holds (text and object values); layout properties it does not hold are passed over.</summary>
        static void Set(object target, string name, object value)
        {
            var p = name == null ? null : target.GetType().GetProperty(name);
            if (p != null && p.CanWrite && p.PropertyType.IsAssignableFrom(value.GetType())) p.SetValue(target, value);
        }
    }
}
