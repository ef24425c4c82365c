// Stand-in for the AutoCAD ActiveX interop (Autodesk.AutoCAD.Interop / .Common): the application and
// document objects, implemented over the managed stand-in and reached through Application.AcadApplication.
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.Interop
{
    public interface AcadApplication
    {
        AcadDocument ActiveDocument { get; set; }
        AcadDocuments Documents { get; }
        string Version { get; }
        string Name { get; }
        string FullName { get; }
        string Path { get; }
        bool Visible { get; set; }
        object GetInterfaceObject(string progId);
        void ZoomExtents();
        void ZoomAll();
        void Update();
        object ListArx();
        void LoadArx(string name);
    }

    /// <summary>The application's ActiveX interface (the type the code declares the attached object as).</summary>
    public interface IAcadApplication : AcadApplication { }

    public interface AcadDocuments : System.Collections.IEnumerable
    {
        int Count { get; }
        AcadDocument Item(object index);
    }

    public interface AcadDocument
    {
        string Name { get; }
        string FullName { get; }
        string Path { get; }
        void SendCommand(string command);
        Common.AcadDatabase Database { get; }
        AcadApplication Application { get; }
        void Regen(int which);
        AcadSummaryInfo SummaryInfo { get; }
    }

    /// <summary>The stand-in's ActiveX objects.</summary>
    public static class AcadStandIn
    {
        public static AcadApplication Application { get; } = new App();
        static readonly System.Runtime.CompilerServices.ConditionalWeakTable<Document, Doc> docs = new System.Runtime.CompilerServices.ConditionalWeakTable<Document, Doc>();
        public static AcadDocument DocumentOf(Document d) => d == null ? null : docs.GetValue(d, x => new Doc(x));
        /// <summary>Makes the class of a loaded assembly whose ProgId attribute fits (the version suffix may differ).</summary>
        public static object CreateObject(string progId)
        {
            string Base(string p) { var parts = p.Split('.'); return parts.Length > 2 && parts.Skip(2).All(x => x.All(char.IsDigit)) ? parts[0] + "." + parts[1] : p; }
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type[] types;
                try { types = a.GetTypes(); } catch (System.Reflection.ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
                foreach (var t in types)
                {
                    var attr = (ProgIdAttribute)Attribute.GetCustomAttribute(t, typeof(ProgIdAttribute), false);
                    // Unlike AutoCAD, which creates the COM object registered for the ProgId, this
                    // stub instantiates a type from a loaded assembly whose ProgId attribute
                    // matches, also when numeric suffixes differ (Foo.Bar.24 finds Foo.Bar.25).
                    if (attr != null && (string.Equals(attr.Value, progId, StringComparison.OrdinalIgnoreCase) || string.Equals(Base(attr.Value), Base(progId), StringComparison.OrdinalIgnoreCase)))
                        return Activator.CreateInstance(t);
                }
            }
            throw new COMException("Problem in loading application: " + progId);
        }

        class App : AcadApplication, IAcadApplication
        {
            public AcadDocument ActiveDocument
            {
                get => DocumentOf(ApplicationServices.Application.DocumentManager.MdiActiveDocument);
                set => ApplicationServices.Application.DocumentManager.MdiActiveDocument = ((Doc)value).Document;
            }
            public AcadDocuments Documents => new Docs();
            public string Version => "24.2s (LMS Tech)";
            public string Name => "AutoCAD";
            public string FullName => System.Reflection.Assembly.GetEntryAssembly()?.Location ?? "acad.exe";
            public string Path => System.IO.Path.GetDirectoryName(FullName);
            public bool Visible { get; set; } = true;
            public object GetInterfaceObject(string progId) => CreateObject(progId);
            /// <summary>
            /// Does nothing in this stub, as do ZoomAll and Update below, whereas AutoCAD zooms the
            /// view or updates the application window.
            /// </summary>
            public void ZoomExtents() { }
            public void ZoomAll() { }
            public void Update() { }
            /// <summary>The ObjectARX modules loaded (by LoadArx), as an array of names.</summary>
            readonly System.Collections.Generic.List<string> arx = new System.Collections.Generic.List<string>();
            public object ListArx() => arx.ToArray();
            /// <summary>
            /// Only records the name in this stub, loading no module, whereas AutoCAD loads the
            /// ObjectARX application.
            /// </summary>
            public void LoadArx(string name) { if (!arx.Contains(name, StringComparer.OrdinalIgnoreCase)) arx.Add(name); }
        }
        class Docs : AcadDocuments
        {
            public int Count => ApplicationServices.Application.DocumentManager.Count;
            public AcadDocument Item(object index) => index is int i ? DocumentOf(ApplicationServices.Application.DocumentManager.Cast<Document>().ElementAt(i))
                : DocumentOf(ApplicationServices.Application.DocumentManager.Cast<Document>().First(d => string.Equals(System.IO.Path.GetFileName(d.Name), (string)index, StringComparison.OrdinalIgnoreCase)));
            public System.Collections.IEnumerator GetEnumerator() => ApplicationServices.Application.DocumentManager.Cast<Document>().Select(DocumentOf).GetEnumerator();
        }
        internal class Doc : AcadDocument
        {
            public Doc(Document d) { Document = d; }
            public Document Document { get; }
            public string Name => System.IO.Path.GetFileName(Document.Name);
            public string FullName => Document.Name;
            public string Path => System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Document.Name));
            /// <summary>Runs at once (as ActiveX SendCommand does from outside a command), the words answering its prompts.</summary>
            public void SendCommand(string command) => HostHooks.RunNow(Document, command.Split(' ', '\r', '\n'));
            public Common.AcadDatabase Database => Document.Database;
            public AcadApplication Application => AcadStandIn.Application;
            /// <summary>
            /// The which argument is ignored here, whereas AutoCAD regenerates the active viewport
            /// or all viewports according to it.
            /// </summary>
            public void Regen(int which) => Document.Editor.Regen();
            public AcadSummaryInfo SummaryInfo => new SummaryInfoStandIn(Document.Database);
        }
    }
}
