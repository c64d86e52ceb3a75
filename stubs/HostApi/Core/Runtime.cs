// Stand-in for the host's API: Autodesk.AutoCAD.Runtime (plug-in entry points, command attributes, errors, RX classes).
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Runtime
{
    public partial interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    [Flags]
    public enum CommandFlags
    {
        Modal = 0, Transparent = 1, UsePickSet = 2, Redraw = 4, NoPerspective = 8, NoMultiple = 16, NoTileMode = 32,
        NoPaperSpace = 64, NoOem = 256, Undefined = 512, InProgress = 1024, Defun = 2048, NoNewStack = 65536,
        NoInternalLock = 131072, DocReadLock = 524288, DocExclusiveLock = 1048576, Session = 2097152,
        Interruptible = 4194304, NoHistory = 8388608, NoUndoMarker = 16777216, NoBlockEditor = 33554432,
        NoActionRecording = 67108864, ActionMacro = 134217728, NoInferConstraint = 1073741824
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public partial class CommandMethodAttribute : Attribute
    {
        public string GroupName { get; }
        public string GlobalName { get; }
        public string LocalizedNameId { get; }
        public CommandFlags Flags { get; }
        public CommandMethodAttribute(string globalName) : this(null, globalName, null, CommandFlags.Modal) { }
        public CommandMethodAttribute(string globalName, CommandFlags flags) : this(null, globalName, null, flags) { }
        public CommandMethodAttribute(string groupName, string globalName, CommandFlags flags) : this(groupName, globalName, null, flags) { }
        public CommandMethodAttribute(string groupName, string globalName, string localizedNameId, CommandFlags flags)
        { GroupName = groupName; GlobalName = globalName; LocalizedNameId = localizedNameId; Flags = flags; }
    }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public partial class LispFunctionAttribute : Attribute
    {
        public string GlobalName { get; }
        public string LocalizedNameId { get; }
        public LispFunctionAttribute(string globalName) { GlobalName = globalName; }
        public LispFunctionAttribute(string globalName, string localizedNameId) { GlobalName = globalName; LocalizedNameId = localizedNameId; }
    }

    [AttributeUsage(AttributeTargets.Assembly)]
    public partial class ExtensionApplicationAttribute : Attribute
    {
        public Type Type { get; }
        public ExtensionApplicationAttribute(Type type) { Type = type; }
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public partial class CommandClassAttribute : Attribute
    {
        public Type Type { get; }
        public CommandClassAttribute(Type type) { Type = type; }
    }

    public enum ErrorStatus
    {
        OK = 0, NotImplementedYet = 3, InvalidInput = 5, KeyNotFound = 19, DuplicateKey = 20, InvalidIndex = 27,
        NullObjectId = 33, WrongObjectType = 47, NotOpenForWrite = 82, WasErased = 86, DuplicateRecordName = 104,
        InvalidKey = 105, NotApplicable = 3, FileNotFound = 175, BadDxfSequence = 155, FileAccessErr = 171,
        NotInDatabase = 64, UserBreak = 401
    }

    public partial class Exception : System.Exception
    {
        public ErrorStatus ErrorStatus { get; }
        public Exception() : this(ErrorStatus.NotImplementedYet) { }
        public Exception(ErrorStatus status) : base("e" + status) { ErrorStatus = status; }
        public Exception(ErrorStatus status, string message) : base(message) { ErrorStatus = status; }
    }

    public enum LispDataType
    {
        None = 5000, Double = 5001, Point2d = 5002, Int16 = 5003, Angle = 5004, Text = 5005, ObjectId = 5006,
        SelectionSet = 5007, Orientation = 5008, Point3d = 5009, Int32 = 5010, Void = 5014, ListBegin = 5016,
        ListEnd = 5017, DottedPair = 5018, Nil = 5019, T_atom = 5021
    }

    public abstract partial class DisposableWrapper : IDisposable
    {
        public bool IsDisposed { get; protected set; }
        /// <summary>
        /// This is always IntPtr.Zero in this stub, unlike AutoCAD, where it is the native object
        /// the wrapper holds.
        /// </summary>
        public IntPtr UnmanagedObject => IntPtr.Zero;
        /// <summary>
        /// This only sets IsDisposed, while AutoCAD's wrapper also releases its native object.
        /// </summary>
        public virtual void Dispose() { IsDisposed = true; }
    }

    /// <summary>Runtime class of an object: its DXF-like name, e.g. "AcDbPolyline" or "AeccDbSvFigure".</summary>
    public partial class RXClass
    {
        public string Name { get; }
        public string DxfName { get; }
        public Type ManagedType { get; }
        public RXClass(string name, string dxfName, Type managedType) { Name = name; DxfName = dxfName; ManagedType = managedType; }
        static readonly Dictionary<Type, RXClass> byType = new Dictionary<Type, RXClass>();
        public static RXClass GetClass(Type t)
        {
            lock (byType)
            {
                if (!byType.TryGetValue(t, out var c))
                {
                    var a = (RxNameAttribute)Attribute.GetCustomAttribute(t, typeof(RxNameAttribute), false);
                    // AutoCAD takes runtime classes from its native class registry. This stub
                    // builds them from the type instead: without RxNameAttribute, a type named
                    // Line gets Name "AcDbLine" and DxfName "LINE".
                    c = new RXClass(a?.Name ?? "AcDb" + t.Name, a?.DxfName ?? t.Name.ToUpperInvariant(), t);
                    byType[t] = c;
                }
                return c;
            }
        }
        /// <summary>
        /// This tests managed type assignability rather than the host's runtime class tree.
        /// </summary>
        public bool IsDerivedFrom(RXClass other) => other.ManagedType.IsAssignableFrom(ManagedType);
        public override string ToString() => Name;
    }

    /// <summary>Gives a stand-in class its host runtime class name and DXF name.</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public class RxNameAttribute : Attribute
    {
        public string Name { get; }
        public string DxfName { get; }
        public RxNameAttribute(string name, string dxfName) { Name = name; DxfName = dxfName; }
    }

    public partial class RXObject : DisposableWrapper
    {
        public static RXClass GetClass(Type t) => RXClass.GetClass(t);
        public virtual RXClass GetRXClass() => RXClass.GetClass(GetType());
    }
}
