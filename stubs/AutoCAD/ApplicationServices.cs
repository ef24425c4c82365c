// Stand-in for Autodesk.AutoCAD.ApplicationServices (AcMgd/AcCoreMgd): the application, its documents and
// their command events. The host program (stubs/AcadHost) sets the hooks that run commands and dialogs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    /// <summary>What the host program lends the stand-in: command execution and dialog display.</summary>
    public static class HostHooks
    {
        /// <summary>Runs a command string as typed on the command line (SendStringToExecute).</summary>
        public static Action<Document, string> Execute = (d, s) => Console.WriteLine("Command: " + s);
        /// <summary>Runs one command with its answers at once (Editor.Command).</summary>
        public static Action<Document, string[]> RunNow = (d, a) => Console.WriteLine("Command: " + string.Join(" ", a));
        /// <summary>Reads the next line of input; null when input has ended.</summary>
        public static Func<string> ReadLine = Console.ReadLine;
        public static Func<Form, IWin32Window, DialogResult> ShowModal = (f, o) => f.ShowDialog(o);
        public static Action<Form, IWin32Window> ShowModeless = (f, o) => f.Show(o);
        public static Action<string> Write = Console.Write;
    }

    public static class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;
        public static object AcadApplication => Core.Application.AcadApplication;
        public static Version Version => Core.Application.Version;
        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Core.Application.SetSystemVariable(name, value);
        public static void ShowAlertDialog(string message) => Core.Application.ShowAlertDialog(message);
        public static DialogResult ShowModalDialog(Form form) => HostHooks.ShowModal(form, null);
        public static DialogResult ShowModalDialog(IWin32Window owner, Form form) => HostHooks.ShowModal(form, owner);
        /// <summary>
        /// persistSizeAndPosition is ignored in this stub, while AutoCAD saves and restores the
        /// dialog's size and position when it is true.
        /// </summary>
        public static DialogResult ShowModalDialog(IWin32Window owner, Form form, bool persistSizeAndPosition) => HostHooks.ShowModal(form, owner);
        public static void ShowModelessDialog(Form form) => HostHooks.ShowModeless(form, null);
        public static void ShowModelessDialog(IWin32Window owner, Form form) => HostHooks.ShowModeless(form, owner);
        public static void ShowModelessDialog(IWin32Window owner, Form form, bool persistSizeAndPosition) => HostHooks.ShowModeless(form, owner);
        public static Window MainWindow { get; } = new Window();
        public static void AddObjectContextMenuExtension(Runtime.RXClass rxClass, Windows.ContextMenuExtension menu) => Windows.ObjectContextMenus.Add(rxClass, menu);
        public static void RemoveObjectContextMenuExtension(Runtime.RXClass rxClass, Windows.ContextMenuExtension menu) => Windows.ObjectContextMenus.Remove(rxClass, menu);
        /// <summary>
        /// Does nothing in this stub; AutoCAD's UpdateScreen redraws the display.
        /// </summary>
        public static void UpdateScreen() { }
        public static event EventHandler Idle { add => Core.Application.Idle += value; remove => Core.Application.Idle -= value; }
        public static event SystemVariableChangedEventHandler SystemVariableChanged { add => Core.Application.SystemVariableChanged += value; remove => Core.Application.SystemVariableChanged -= value; }
    }

    public class Window : IWin32Window
    {
        /// <summary>
        /// Always zero here, unlike AutoCAD, where it is the handle of the main window.
        /// </summary>
        public IntPtr Handle => IntPtr.Zero;
        public string Text { get; set; } = "AutoCAD";
    }

    public class SystemVariableChangedEventArgs : EventArgs
    {
        public SystemVariableChangedEventArgs(string name) { Name = name; }
        public string Name { get; }
    }
    public delegate void SystemVariableChangedEventHandler(object sender, SystemVariableChangedEventArgs e);

    public class DocumentCollection : IEnumerable
    {
        readonly List<Document> docs = new List<Document>();
        public Document MdiActiveDocument { get; set; }
        public int Count => docs.Count;
        public IEnumerator GetEnumerator() => docs.ToList().GetEnumerator();
        /// <summary>Adds a document for the database and makes it current (the host's open and new).</summary>
        public Document Add(Database db, string name)
        {
            var d = new Document(db, name);
            DocumentToBeActivated?.Invoke(this, new DocumentCollectionEventArgs(d));
            docs.Add(d);
            MdiActiveDocument = d;
            HostApplicationServices.WorkingDatabase = db;
            DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(d));
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(d));
            return d;
        }
        /// <summary>
        /// The template file name is ignored: a new empty database is made and named from the
        /// document count, while AutoCAD starts the new drawing from the template.
        /// </summary>
        public Document Add(string templateFileName) => Add(new Database(true, false), "Drawing" + (docs.Count + 1) + ".dwg");
        public Document Open(string fileName) => Open(fileName, false);
        /// <summary>
        /// forReadOnly is ignored and the document's IsReadOnly stays false, unlike AutoCAD, which
        /// opens the drawing read-only when asked.
        /// </summary>
        public Document Open(string fileName, bool forReadOnly)
        {
            var db = new Database(false, false);
            db.ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, false, null);
            return Add(db, fileName);
        }
        public void Remove(Document d)
        {
            DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(d));
            docs.Remove(d);
            MdiActiveDocument = docs.LastOrDefault();
            DocumentDestroyed?.Invoke(this, new DocumentDestroyedEventArgs(d.Name));
        }
        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentActivated;
        public event DocumentCollectionEventHandler DocumentToBeActivated;
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;
        public event DocumentDestroyedEventHandler DocumentDestroyed;
    }

    public class DocumentCollectionEventArgs : EventArgs
    {
        public DocumentCollectionEventArgs(Document d) { Document = d; }
        public Document Document { get; }
    }
    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
    public class DocumentDestroyedEventArgs : EventArgs
    {
        public DocumentDestroyedEventArgs(string name) { FileName = name; }
        public string FileName { get; }
    }
    public delegate void DocumentDestroyedEventHandler(object sender, DocumentDestroyedEventArgs e);
    public class DocumentLockModeChangedEventArgs : EventArgs
    {
        public Document Document { get; set; }
        public string GlobalCommandName { get; set; }
    }
    public delegate void DocumentLockModeChangedEventHandler(object sender, DocumentLockModeChangedEventArgs e);

    public enum DocumentLockMode { NotLocked = 0, AutoWrite = 1, NotLockedProtected = 2, Write = 4, ProtectedAutoWrite = 8, Read = 16, ExclusiveWrite = 32 }

    public class DocumentLock : IDisposable
    {
        readonly Document doc;
        internal DocumentLock(Document d) { doc = d; d.LockCount++; }
        public void Dispose() { if (doc.LockCount > 0) doc.LockCount--; }
    }

    public class CommandEventArgs : EventArgs
    {
        public CommandEventArgs(string globalCommandName) { GlobalCommandName = globalCommandName; }
        public string GlobalCommandName { get; }
    }
    public delegate void CommandEventHandler(object sender, CommandEventArgs e);

    public class Document : Runtime.DisposableWrapper
    {
        public Document(Database db, string name)
        {
            Database = db; Name = name;
            Editor = new Editor(this);
            UserData = new Hashtable();
        }
        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; set; }
        public string CommandInProgress { get; internal set; } = "";
        public bool IsReadOnly => false;
        public Hashtable UserData { get; }
        public Autodesk.AutoCAD.Windows.Window Window { get; } = new Autodesk.AutoCAD.Windows.Window();
        public object AcadDocument => Interop.AcadStandIn.DocumentOf(this);
        public int LockCount { get; internal set; }
        public DocumentLock LockDocument() => new DocumentLock(this);
        /// <summary>
        /// The mode, command names and promptIfFails are ignored and the lock never fails, as it
        /// only raises LockCount, while AutoCAD's lock can throw on a lock violation.
        /// </summary>
        public DocumentLock LockDocument(DocumentLockMode mode, string globalCommandName, string localCommandName, bool promptIfFails) => new DocumentLock(this);
        public TransactionManager TransactionManager => Database.TransactionManager;
        /// <summary>
        /// activate, wrapUpInactiveDoc and echoCommand are ignored and the string goes straight to
        /// the host hook, while AutoCAD queues it to run once the document is idle.
        /// </summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) => HostHooks.Execute(this, command);

        public event CommandEventHandler CommandWillStart;
        public event CommandEventHandler CommandEnded;
        public event CommandEventHandler CommandCancelled;
        public event CommandEventHandler CommandFailed;
        public event CommandEventHandler UnknownCommand;

        /// <summary>The host raises the command events through these.</summary>
        public void RaiseCommandWillStart(string name) { CommandInProgress = name; CommandWillStart?.Invoke(this, new CommandEventArgs(name)); }
        public void RaiseCommandEnded(string name) { CommandEnded?.Invoke(this, new CommandEventArgs(name)); CommandInProgress = ""; }
        public void RaiseCommandCancelled(string name) { CommandCancelled?.Invoke(this, new CommandEventArgs(name)); CommandInProgress = ""; }
        public void RaiseCommandFailed(string name) { CommandFailed?.Invoke(this, new CommandEventArgs(name)); CommandInProgress = ""; }
        public void RaiseUnknownCommand(string name) => UnknownCommand?.Invoke(this, new CommandEventArgs(name));
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();
        /// <summary>The ActiveX application object (AcadApplication).</summary>
        public static object AcadApplication => Interop.AcadStandIn.Application;
        /// <summary>
        /// A fixed value in this stub, not the version of a running AutoCAD.
        /// </summary>
        public static Version Version { get; } = new Version(24, 2);
        public static Window MainWindow => ApplicationServices.Application.MainWindow;
        static readonly Dictionary<string, object> sysvars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["ACADVER"] = "24.2s (LMS Tech)", ["PRODUCT"] = "AutoCAD", ["LOCALE"] = "JPN", ["DIMSCALE"] = 1.0, ["LUNITS"] = 2, ["LUPREC"] = 4,
            ["FILEDIA"] = 1, ["CMDECHO"] = 1, ["OSMODE"] = 0, ["PICKFIRST"] = 1, ["TILEMODE"] = 1, ["CTAB"] = "Model", ["DWGPREFIX"] = "", ["DWGNAME"] = "Drawing1.dwg",
            ["TEXTSIZE"] = 2.5, ["INSUNITS"] = 6, ["VIEWDIR"] = new Geometry.Point3d(0, 0, 1), ["TEMPPREFIX"] = System.IO.Path.GetTempPath(), ["MYDOCUMENTSPREFIX"] = System.IO.Path.GetTempPath(),
            ["ROAMABLEROOTPREFIX"] = System.IO.Path.GetTempPath(), ["LOCALROOTPREFIX"] = System.IO.Path.GetTempPath(), ["SDI"] = 0, ["NOMUTT"] = 0, ["EXPERT"] = 0, ["PDMODE"] = 0, ["PDSIZE"] = 0.0, ["CVPORT"] = 2,
        };
        public static object GetSystemVariable(string name)
        {
            var doc = DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "CLAYER": return doc == null ? "0" : ((DatabaseServices.LayerTableRecord)doc.Database.Clayer.GetObject(DatabaseServices.OpenMode.ForRead)).Name;
                case "DWGNAME": return doc == null ? "Drawing1.dwg" : System.IO.Path.GetFileName(doc.Name);
                case "DWGPREFIX": return doc == null ? "" : (System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(doc.Name)) + System.IO.Path.DirectorySeparatorChar);
                case "CMDNAMES": return doc?.CommandInProgress ?? "";
                case "DIMSCALE": return doc?.Database.Dimscale ?? 1.0;
            }
            if (sysvars.TryGetValue(name, out var v)) return v;
            throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "unknown system variable " + name);
        }
        /// <summary>
        /// Any name is stored here, read-only ones included, while AutoCAD throws when a variable
        /// is unknown or read-only.
        /// </summary>
        public static void SetSystemVariable(string name, object value)
        {
            var doc = DocumentManager.MdiActiveDocument;
            if (string.Equals(name, "CLAYER", StringComparison.OrdinalIgnoreCase) && doc != null)
            {
                var lt = (DatabaseServices.LayerTable)doc.Database.LayerTableId.GetObject(DatabaseServices.OpenMode.ForRead);
                doc.Database.Clayer = lt[(string)value];
            }
            else if (string.Equals(name, "DIMSCALE", StringComparison.OrdinalIgnoreCase) && doc != null) doc.Database.Dimscale = Convert.ToDouble(value);
            sysvars[name] = value;
            SystemVariableChanged?.Invoke(null, new SystemVariableChangedEventArgs(name));
        }
        public static void ShowAlertDialog(string message) => HostHooks.Write("[Alert] " + message + Environment.NewLine);
        /// <summary>
        /// Does nothing in this stub; AutoCAD's UpdateScreen redraws the display.
        /// </summary>
        public static void UpdateScreen() { }
        public static event EventHandler Idle;
        public static event SystemVariableChangedEventHandler SystemVariableChanged;
        /// <summary>The host raises Idle between commands.</summary>
        public static void RaiseIdle() => Idle?.Invoke(null, EventArgs.Empty);
    }
}
