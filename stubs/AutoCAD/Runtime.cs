// Stand-in for Autodesk.AutoCAD.Runtime (AcMgd/AcDbMgd): command registration attributes, the extension
// application interface, RX classes and the API exception.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Runtime
{
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    [Flags]
    public enum CommandFlags { Modal = 0, Transparent = 1, UsePickSet = 2, Redraw = 4, NoPerspective = 8, NoMultiple = 16, NoTileMode = 32, NoPaperSpace = 64, NoOem = 256, Undefined = 512, InProgress = 1024, Defun = 2048, NoNewStack = 65536, NoInternalLock = 131072, DocReadLock = 524288, DocExclusiveLock = 1048576, Session = 2097152, Interruptible = 4194304, NoHistory = 8388608, NoUndoMarker = 16777216, NoBlockEditor = 33554432, NoActionRecording = 67108864, ActionMacro = 134217728, NoInferConstraint = 1073741824 }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public CommandMethodAttribute(string globalName, CommandFlags flags) : this(globalName) { Flags = flags; }
        public CommandMethodAttribute(string groupName, string globalName, CommandFlags flags) : this(globalName) { GroupName = groupName; Flags = flags; }
        public CommandMethodAttribute(string groupName, string globalName, string localizedNameId, CommandFlags flags) : this(groupName, globalName, flags) { LocalizedNameId = localizedNameId; }
        public string GlobalName { get; }
        public string GroupName { get; }
        public string LocalizedNameId { get; }
        public CommandFlags Flags { get; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class LispFunctionAttribute : Attribute
    {
        public LispFunctionAttribute(string globalName) { GlobalName = globalName; }
        public string GlobalName { get; }
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class CommandClassAttribute : Attribute
    {
        public CommandClassAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }

    [AttributeUsage(AttributeTargets.Assembly)]
    public sealed class ExtensionApplicationAttribute : Attribute
    {
        public ExtensionApplicationAttribute(Type type) { Type = type; }
        public Type Type { get; }
    }

    public enum ErrorStatus { OK = 0, NotImplementedYet = 4, InvalidInput = 5, NullObjectId = 25, WrongObjectType = 30, KeyNotFound = 53, DuplicateKey = 54, WasErased = 86, InvalidIndex = 62, NotApplicable = 3, InvalidKey = 52, NullHandle = 24, DuplicateRecordName = 314, OutOfRange = 111, InvalidLayer = 230, NotInDatabase = 211, GeneralModelingFailure = 416, UserBreak = 2 }

    public class Exception : System.Exception
    {
        public Exception() { }
        public Exception(ErrorStatus status) : base("e" + status) { ErrorStatus = status; }
        public Exception(ErrorStatus status, string message) : base(message) { ErrorStatus = status; }
        public ErrorStatus ErrorStatus { get; }
    }

    /// <summary>Runtime class of an API type: one per .NET type.</summary>
    public class RXClass : RXObject
    {
        static readonly Dictionary<Type, RXClass> classes = new Dictionary<Type, RXClass>();
        RXClass(Type t) { Type = t; }
        public Type Type { get; }
        /// <summary>
        /// Prefixes the .NET type name in this stub, so DBText gives AcDbDBText where AutoCAD
        /// reports AcDbText.
        /// </summary>
        public string Name => "AcDb" + Type.Name;
        public string DxfName => DxfNames.TryGetValue(Type.Name, out var n) ? n : Type.Name.ToUpperInvariant();
        public static RXClass GetClass(Type t)
        {
            lock (classes)
            {
                if (!classes.TryGetValue(t, out var c)) classes[t] = c = new RXClass(t);
                return c;
            }
        }
        public bool IsDerivedFrom(RXClass other) => other != null && other.Type.IsAssignableFrom(Type);
        public static readonly Dictionary<string, string> DxfNames = new Dictionary<string, string>
        {
            ["Polyline"] = "LWPOLYLINE", ["Polyline3d"] = "POLYLINE", ["Polyline2d"] = "POLYLINE", ["DBText"] = "TEXT", ["MText"] = "MTEXT",
            ["BlockReference"] = "INSERT", ["DBPoint"] = "POINT", ["Line"] = "LINE", ["Circle"] = "CIRCLE", ["Arc"] = "ARC", ["Hatch"] = "HATCH",
        };
    }

    public class RXObject : DisposableWrapper
    {
        public RXClass GetRXClass() => RXClass.GetClass(GetType());
        public static RXClass GetClass(Type t) => RXClass.GetClass(t);
    }

    public class DisposableWrapper : MarshalByRefObject, IDisposable
    {
        public bool IsDisposed { get; private set; }
        /// <summary>
        /// Only sets IsDisposed here, since DeleteUnmanagedObject is empty, whereas AutoCAD's
        /// wrapper also releases the native object it wraps.
        /// </summary>
        public void Dispose() { IsDisposed = true; DeleteUnmanagedObject(); }
        protected virtual void DeleteUnmanagedObject() { }
        /// <summary>
        /// Compares references in this stub, whereas AutoCAD compares the wrapped native objects,
        /// so two wrappers of one object are equal there but not here.
        /// </summary>
        public static bool operator ==(DisposableWrapper a, DisposableWrapper b) => ReferenceEquals(a, b);
        public static bool operator !=(DisposableWrapper a, DisposableWrapper b) => !ReferenceEquals(a, b);
    }
}
