// Stand-in for the host's API: Autodesk.AutoCAD.DatabaseServices core - an in-memory drawing database of objects
// with handles, ObjectIds, transactions, symbol tables, dictionaries, xrecords and xdata.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Keeps every object in memory in a dictionary keyed by handle. Transactions snapshot each
    /// object they open for write, so that Abort can restore it and drop the objects it added. The
    /// default drawing built here has only the block, layer, linetype, registered-application and
    /// text style tables and one named objects dictionary.
    /// </summary>
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }
    public enum DwgVersion { Current = 0, Newest = 1, AC1015 = 23, AC1021 = 27, AC1024 = 29, AC1027 = 31, AC1032 = 33, MC0To0 = 0 }
    public enum FindFileHint { Default = 0, FontFile = 1, CompiledShapeFile = 2, TrueTypeFontFile = 3, EmbeddedImageFile = 4, XRefDrawing = 5, PatternFile = 6, ArxApplication = 7, FontMapFile = 8, UnderlayFile = 9 }

    [Serializable]
    public partial struct Handle : IComparable<Handle>
    {
        public long Value;
        public Handle(long value) { Value = value; }
        public int CompareTo(Handle other) => Value.CompareTo(other.Value);
        public override string ToString() => Value.ToString("X");
        public static bool operator ==(Handle a, Handle b) => a.Value == b.Value;
        public static bool operator !=(Handle a, Handle b) => a.Value != b.Value;
        public override bool Equals(object o) => o is Handle h && h.Value == Value;
        public override int GetHashCode() => Value.GetHashCode();
    }

    public partial struct ObjectId : IComparable<ObjectId>
    {
        [NonSerialized] internal Database db;
        internal long h;
        internal ObjectId(Database db, long h) { this.db = db; this.h = h; }
        public static ObjectId Null => new ObjectId();
        public bool IsNull => h == 0;
        public bool IsValid => !IsNull && db != null && db.objects.ContainsKey(h);
        public bool IsErased => IsValid && db.objects[h].IsErased;
        public bool IsEffectivelyErased => IsErased;
        public bool IsResident => IsValid;
        public bool IsWellBehaved => IsValid;
        public Database Database => db;
        public Database OriginalDatabase => db;
        public Handle Handle => new Handle(h);
        public long OldId => h;
        public IntPtr OldIdPtr => new IntPtr(h);
        public RXClass ObjectClass => IsValid ? db.objects[h].GetRXClass() : null;
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false, false);
        public DBObject GetObject(OpenMode mode, bool openErased) => GetObject(mode, openErased, false);
        public DBObject GetObject(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            // With no transaction running this opens the object directly, unlike AutoCAD, which
            // throws when ObjectId.GetObject is called outside a transaction.
            var tr = db?.TransactionManager.TopTransaction;
            if (tr != null) return tr.GetObject(this, mode, openErased, forceOpenOnLockedLayer);
            return db?.Open(this, mode, openErased);
        }
        /// <summary>
        /// forceOpenOnLockedLayer is ignored here and throughout this stub, so an entity on a
        /// locked layer opens for write where AutoCAD throws.
        /// </summary>
        public DBObject Open(OpenMode mode, bool openErased = false, bool forceOpenOnLockedLayer = false) => db?.Open(this, mode, openErased);
        public int CompareTo(ObjectId other) => h.CompareTo(other.h);
        public static bool operator ==(ObjectId a, ObjectId b) => a.h == b.h && (a.h == 0 || a.db == b.db);
        public static bool operator !=(ObjectId a, ObjectId b) => !(a == b);
        public static bool operator <(ObjectId a, ObjectId b) => a.h < b.h;
        public static bool operator >(ObjectId a, ObjectId b) => a.h > b.h;
        public override bool Equals(object o) => o is ObjectId i && i == this;
        public override int GetHashCode() => h.GetHashCode();
        public override string ToString() => "(" + h + ")";
    }

    public partial class ObjectIdCollection : List<ObjectId>
    {
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) : base(ids) { }
        public new int Add(ObjectId id) { base.Add(id); return Count - 1; }
    }

    public partial class DBObjectCollection : List<DBObject>
    {
        public new int Add(DBObject o) { base.Add(o); return Count - 1; }
    }

    /// <summary>The drawing database: every object by handle, the symbol tables and the named objects dictionary.</summary>
    public partial class Database : DisposableWrapper
    {
        internal readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        internal long nextHandle = 1;
        public string Filename { get; internal set; } = "";
        public string OriginalFileName => Filename;
        public ObjectId BlockTableId { get; internal set; }
        public ObjectId LayerTableId { get; internal set; }
        public ObjectId LinetypeTableId { get; internal set; }
        public ObjectId RegAppTableId { get; internal set; }
        public ObjectId TextStyleTableId { get; internal set; }
        public ObjectId NamedObjectsDictionaryId { get; internal set; }
        public TransactionManager TransactionManager { get; }
        public Database() : this(true, true) { }
        /// <summary>
        /// noDocument is ignored in this stub.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            if (buildDefaultDrawing) BuildDefault();
        }

        /// <summary>
        /// Celtype and Textstyle stay null in this stub, unlike AutoCAD, whose default drawing sets
        /// them to ByLayer and Standard.
        /// </summary>
        internal void BuildDefault()
        {
            BlockTableId = AddObject(new BlockTable(), ObjectId.Null);
            LayerTableId = AddObject(new LayerTable(), ObjectId.Null);
            LinetypeTableId = AddObject(new LinetypeTable(), ObjectId.Null);
            RegAppTableId = AddObject(new RegAppTable(), ObjectId.Null);
            TextStyleTableId = AddObject(new TextStyleTable(), ObjectId.Null);
            NamedObjectsDictionaryId = AddObject(new DBDictionary(), ObjectId.Null);
            Table<BlockTable>().Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            Table<BlockTable>().Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            Table<LinetypeTable>().Add(new LinetypeTableRecord { Name = "ByBlock" });
            Table<LinetypeTable>().Add(new LinetypeTableRecord { Name = "ByLayer" });
            var cont = Table<LinetypeTable>().Add(new LinetypeTableRecord { Name = "Continuous", AsciiDescription = "Solid line" });
            Table<LayerTable>().Add(new LayerTableRecord { Name = "0", LinetypeObjectId = cont });
            Table<RegAppTable>().Add(new RegAppTableRecord { Name = "ACAD" });
            Table<TextStyleTable>().Add(new TextStyleTableRecord { Name = "Standard" });
            Clayer = Table<LayerTable>()["0"];
        }

        internal T Table<T>() where T : DBObject => (T)objects[(typeof(T) == typeof(BlockTable) ? BlockTableId : typeof(T) == typeof(LayerTable) ? LayerTableId
            : typeof(T) == typeof(LinetypeTable) ? LinetypeTableId : typeof(T) == typeof(RegAppTable) ? RegAppTableId : TextStyleTableId).h];

        /// <summary>Puts a new object into the database, owned by <paramref name="owner"/>; returns its id.</summary>
        public ObjectId AddObject(DBObject o, ObjectId owner)
        {
            if (o.db == this && !o.ObjectId.IsNull) return o.ObjectId;
            long h = nextHandle++;
            o.db = this; o.handle = h; o.ownerId = owner; o.isNew = true;
            objects[h] = o;
            TransactionManager.TopTransaction?.Added(o);
            o.Joined();
            return o.ObjectId;
        }

        internal DBObject Open(ObjectId id, OpenMode mode, bool openErased)
        {
            if (id.IsNull) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.NullObjectId);
            if (!objects.TryGetValue(id.h, out var o)) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput);
            if (o.IsErased && !openErased) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.WasErased);
            o.writeEnabled = mode == OpenMode.ForWrite;
            return o;
        }

        /// <summary>Every live object of the database (stand-in helper for selection and saving).</summary>
        public IEnumerable<DBObject> AllObjects => objects.Values.Where(o => !o.IsErased).ToList();

        /// <summary>
        /// createIfNotFound is ignored: an unknown handle always throws here, while AutoCAD creates
        /// an id for it when the flag is true.
        /// </summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            if (objects.ContainsKey(objHandle.Value)) return new ObjectId(this, objHandle.Value);
            throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput);
        }
        public bool TryGetObjectId(Handle objHandle, out ObjectId id)
        {
            id = objects.ContainsKey(objHandle.Value) ? new ObjectId(this, objHandle.Value) : ObjectId.Null;
            return !id.IsNull;
        }

        /// <summary>
        /// Always model space in this stub, unlike AutoCAD, which gives paper space while a layout
        /// is current.
        /// </summary>
        public ObjectId CurrentSpaceId => Table<BlockTable>()[BlockTableRecord.ModelSpace];
        public ObjectId Clayer { get; set; }
        public ObjectId Celtype { get; set; }
        public ObjectId Textstyle { get; set; }
        public int Insunits { get; set; } = 6;
        public int Lunits { get; set; } = 2;
        public int Luprec { get; set; } = 4;
        public double Ltscale { get; set; } = 1;
        public double Cannoscale_Scale { get; set; } = 1;

        /// <summary>Removes from the collection the ids that something still refers to, leaving the purgeable ones.</summary>
        public void Purge(ObjectIdCollection ids)
        {
            var used = new HashSet<long>();
            foreach (var o in AllObjects)
                foreach (var r in o.ReferencedIds()) used.Add(r.h);
            for (int i = ids.Count - 1; i >= 0; i--)
            {
                var o = objects.TryGetValue(ids[i].h, out var x) ? x : null;
                bool inUse = used.Contains(ids[i].h) || (o is SymbolTableRecord s && (s.Name == "0" || s.Name == "Continuous" || s.Name.StartsWith("*")));
                if (inUse) ids.RemoveAt(i);
            }
        }

        /// <summary>
        /// The share mode, code page flag and password are ignored.
        /// </summary>
        public void ReadDwgFile(string fileName, System.IO.FileShare mode, bool allowCPConversion, string password) => DrawingFile.Read(this, fileName);
        public void ReadDwgFile(string fileName, FileOpenMode mode, bool allowCPConversion, string password) => DrawingFile.Read(this, fileName);
        /// <summary>
        /// The version is ignored: the file is written by DrawingFile in whatever form it uses, not
        /// as the requested DWG version.
        /// </summary>
        public void SaveAs(string fileName, DwgVersion version) { DrawingFile.Write(this, fileName); Filename = fileName; }
        public void SaveAs(string fileName, bool bBakAndRename, DwgVersion version, object security) => SaveAs(fileName, version);
        /// <summary>
        /// Does nothing here, while AutoCAD loads the rest of the drawing and releases the file.
        /// </summary>
        public void CloseInput(bool closeFile) { }
        public override void Dispose() { base.Dispose(); }
    }

    public enum FileOpenMode { OpenForReadAndAllShare = 3, OpenForReadAndReadShare = 1, OpenForReadAndWriteNoShare = 2, OpenTryForReadShare = 4 }

    public partial class TransactionManager
    {
        readonly Database db;
        internal readonly List<Transaction> stack = new List<Transaction>();
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction StartTransaction() { var t = new Transaction(db, this); stack.Add(t); return t; }
        public OpenCloseTransaction StartOpenCloseTransaction() { var t = new OpenCloseTransaction(db, this); stack.Add(t); return t; }
        public Transaction TopTransaction => stack.Count == 0 ? null : stack[stack.Count - 1];
        public int NumberOfActiveTransactions => stack.Count;
        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
            => TopTransaction != null ? TopTransaction.GetObject(id, mode, openErased, forceOpenOnLockedLayer) : id.Database.Open(id, mode, openErased);
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) => TopTransaction?.AddNewlyCreatedDBObject(obj, add);
        /// <summary>
        /// The three graphics calls do nothing in this stub.
        /// </summary>
        public void QueueForGraphicsFlush() { }
        public void FlushGraphics() { }
        public void EnableGraphicsFlush(bool doIt) { }
    }

    /// <summary>A transaction: Commit keeps the changes; Abort (or Dispose without Commit) restores the objects it opened for write and drops the ones it added.</summary>
    public partial class Transaction : DisposableWrapper
    {
        readonly Database db;
        readonly TransactionManager tm;
        readonly Dictionary<long, System.Xml.Linq.XElement> before = new Dictionary<long, System.Xml.Linq.XElement>();
        readonly List<DBObject> added = new List<DBObject>();
        bool done;
        [ThreadStatic] static bool notifying;
        internal Transaction(Database db, TransactionManager tm) { this.db = db; this.tm = tm; }
        public TransactionManager TransactionManager => tm;
        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            var d = id.Database ?? db;
            var o = d.Open(id, mode, openErased);
            if (mode == OpenMode.ForWrite) Touch(o);
            return o;
        }
        internal void Touch(DBObject o)
        {
            if (o.db == db && !before.ContainsKey(o.handle) && !added.Contains(o)) before[o.handle] = DrawingFile.Snapshot(o);
        }
        internal void Added(DBObject o) { if (!added.Contains(o)) added.Add(o); }
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (add) { if (obj.db == null) db.AddObject(obj, ObjectId.Null); Added(obj); }
        }
        public virtual void Commit()
        {
            done = true;
            // the changes are kept: an outer transaction takes over what this one recorded
            var outer = tm.stack.Count > 1 ? tm.stack[tm.stack.Count - 2] : null;
            if (outer != null)
            {
                foreach (var kv in before) if (!outer.before.ContainsKey(kv.Key)) outer.before[kv.Key] = kv.Value;
                foreach (var a in added) outer.Added(a);
            }
            foreach (var a in added) a.isNew = false;
            End();
            // the objects it changed tell their listeners; a change made while they are being told raises nothing more
            if (outer == null && !notifying)
            {
                notifying = true;
                try { foreach (var h in before.Keys.ToList()) if (db.objects.TryGetValue(h, out var o) && !o.IsErased) o.RaiseModified(); }
                finally { notifying = false; }
            }
        }
        public virtual void Abort()
        {
            if (done) return;
            done = true;
            foreach (var kv in before) if (db.objects.TryGetValue(kv.Key, out var o)) DrawingFile.Restore(o, kv.Value);
            foreach (var a in added) { db.objects.Remove(a.handle); foreach (var owner in db.objects.Values) owner.ForgetChild(a.ObjectId); }
            End();
        }
        void End() { tm.stack.Remove(this); }
        public override void Dispose() { if (!done) Abort(); base.Dispose(); }
    }

    public partial class OpenCloseTransaction : Transaction
    {
        internal OpenCloseTransaction(Database db, TransactionManager tm) : base(db, tm) { }
    }

    /// <summary>Base of every database object: handle, owner, erase state, xdata and extension dictionary.</summary>
    public abstract partial class DBObject : Autodesk.AutoCAD.Runtime.RXObject
    {
        [NonSerialized] internal Database db;
        [NonSerialized] internal bool writeEnabled = true;
        [NonSerialized] internal bool isNew;
        internal long handle;
        internal ObjectId ownerId;
        internal bool erased;
        internal List<TypedValue> xdata = new List<TypedValue>();
        internal ObjectId extensionDictionary;

        public ObjectId ObjectId => db == null ? ObjectId.Null : new ObjectId(db, handle);
        public ObjectId Id => ObjectId;
        public Handle Handle => new Handle(handle);
        public ObjectId OwnerId { get => ownerId; set => ownerId = value; }
        public Database Database => db;
        public bool IsErased => erased;
        public bool IsWriteEnabled => writeEnabled;
        /// <summary>
        /// IsReadEnabled, IsNotifyEnabled and IsModified return fixed values here, whereas AutoCAD
        /// reports the object's actual open and modified state.
        /// </summary>
        public bool IsReadEnabled => true;
        public bool IsNotifyEnabled => false;
        public bool IsNewObject => isNew;
        public bool IsModified => true;
        public ObjectId ExtensionDictionary => extensionDictionary;
        public virtual bool IsAProxy => false;

        [field: NonSerialized] public event EventHandler Modified;
        /// <summary>Tells the listeners that the object was changed (raised when a transaction that changed it ends with Commit).</summary>
        public void RaiseModified() => Modified?.Invoke(this, EventArgs.Empty);

        public void UpgradeOpen() { writeEnabled = true; db?.TransactionManager.TopTransaction?.Touch(this); }
        public void DowngradeOpen() { writeEnabled = false; }
        /// <summary>
        /// Close and Cancel do nothing in this stub. In AutoCAD, Close ends a direct open and
        /// Cancel discards its changes. Here changes stay, and only a transaction's Abort undoes
        /// them.
        /// </summary>
        public void Close() { }
        public void Cancel() { }
        public void Erase() => Erase(true);
        public virtual void Erase(bool erasing) { db?.TransactionManager.TopTransaction?.Touch(this); erased = erasing; }

        public void CreateExtensionDictionary()
        {
            if (!extensionDictionary.IsNull) return;
            extensionDictionary = db.AddObject(new DBDictionary(), ObjectId);
        }

        /// <summary>All the object's xdata (each application's group starts with a 1001 code).</summary>
        public ResultBuffer XData
        {
            get => xdata.Count == 0 ? null : new ResultBuffer(xdata.ToArray());
            // The application name is not checked against the registered application table, unlike
            // AutoCAD, which throws when the name is not registered.
            set
            {
                if (value == null) return;
                var items = value.AsArray();
                // each application named in the new data replaces its own group; an application with no values removes it
                int i = 0;
                while (i < items.Length)
                {
                    if (items[i].TypeCode != (short)DxfCode.ExtendedDataRegAppName) { i++; continue; }
                    string app = items[i].Value as string;
                    int j = i + 1; while (j < items.Length && items[j].TypeCode != (short)DxfCode.ExtendedDataRegAppName) j++;
                    RemoveXData(app);
                    if (j - i > 1) xdata.AddRange(items.Skip(i).Take(j - i));
                    i = j;
                }
            }
        }
        void RemoveXData(string app)
        {
            int s = xdata.FindIndex(t => t.TypeCode == (short)DxfCode.ExtendedDataRegAppName && string.Equals(t.Value as string, app, StringComparison.OrdinalIgnoreCase));
            if (s < 0) return;
            int e = s + 1; while (e < xdata.Count && xdata[e].TypeCode != (short)DxfCode.ExtendedDataRegAppName) e++;
            xdata.RemoveRange(s, e - s);
        }
        public ResultBuffer GetXDataForApplication(string app)
        {
            int s = xdata.FindIndex(t => t.TypeCode == (short)DxfCode.ExtendedDataRegAppName && string.Equals(t.Value as string, app, StringComparison.OrdinalIgnoreCase));
            if (s < 0) return null;
            int e = s + 1; while (e < xdata.Count && xdata[e].TypeCode != (short)DxfCode.ExtendedDataRegAppName) e++;
            return new ResultBuffer(xdata.Skip(s).Take(e - s).ToArray());
        }

        public virtual object Clone() => DrawingFile.Copy(this);

        /// <summary>The ids this object refers to (for Purge): every ObjectId field but its owner and the objects it owns
        /// (a table's records, a block's entities, a dictionary's entries are not kept in use by their owner).</summary>
        internal IEnumerable<ObjectId> ReferencedIds() => DrawingFile.IdsIn(this)
            .Where(i => i != ownerId && !(db.objects.TryGetValue(i.h, out var o) && o.ownerId == ObjectId));
        internal virtual void ForgetChild(ObjectId id) { }
        /// <summary>Called when the object has joined a database (it has its handle).</summary>
        internal virtual void Joined() { }

        public override void Dispose() { }
    }

    public enum DxfCode
    {
        Invalid = -9999, XDictionary = -6, PReactors = -5, Operator = -4, XDataStart = -3, FirstEntityId = -2, HeaderId = -2,
        End = -1, Start = 0, Text = 1, XRefPath = 1, ShapeName = 2, BlockName = 2, AttributeTag = 2, SymbolTableName = 2,
        MlineStyleName = 2, SymbolTableRecordName = 2, AttributePrompt = 3, DimStyleName = 3, LinetypeProse = 3,
        TextFontFile = 3, Description = 3, DimPostString = 3, TextBigFontFile = 4, DimensionAlternativePrefixSuffix = 4,
        CLShapeName = 4, SymbolTableRecordComments = 4, Handle = 5, DimensionBlock = 5, LinetypeName = 6, TextStyleName = 7,
        LayerName = 8, CLShapeText = 9, XCoordinate = 10, YCoordinate = 20, ZCoordinate = 30, Elevation = 38, Thickness = 39,
        Real = 40, TxtSize = 40, ViewportHeight = 40, TxtStyleXScale = 41, ViewWidth = 41, LinetypeScale = 48, DashLength = 49,
        Angle = 50, Bool = 290, LinetypeElement = 74, Visibility = 60, LayerLinetype = 61, Color = 62, HasSubentities = 66,
        ViewportVisibility = 67, ViewportActive = 68, ViewportNumber = 69, Int16 = 70, ViewMode = 71, Int32 = 90,
        Normal = 210, XTextString = 300, BinaryChunk = 310, ArbitraryHandle = 320, SoftPointerId = 330, HardPointerId = 340,
        SoftOwnershipId = 350, HardOwnershipId = 360, LineWeight = 370, PlotStyleNameType = 380, PlotStyleNameId = 390,
        ExtendedInt16 = 400, LayoutName = 410, ColorRgb = 420, ColorName = 430, Alpha = 440, GradientObjType = 450,
        Comment = 999, ExtendedDataAsciiString = 1000, ExtendedDataRegAppName = 1001, ExtendedDataControlString = 1002,
        ExtendedDataLayerName = 1003, ExtendedDataBinaryChunk = 1004, ExtendedDataHandle = 1005, ExtendedDataXCoordinate = 1010,
        ExtendedDataWorldXCoordinate = 1011, ExtendedDataWorldXDisp = 1012, ExtendedDataWorldXDir = 1013,
        ExtendedDataYCoordinate = 1020, ExtendedDataWorldYCoordinate = 1021, ExtendedDataZCoordinate = 1030,
        ExtendedDataReal = 1040, ExtendedDataDist = 1041, ExtendedDataScale = 1042, ExtendedDataInteger16 = 1070,
        ExtendedDataInteger32 = 1071
    }

    [Serializable]
    public partial struct TypedValue
    {
        public short TypeCode;
        public object Value;
        public TypedValue(int typeCode) { TypeCode = (short)typeCode; Value = null; }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }

    public partial class ResultBuffer : DisposableWrapper, IEnumerable
    {
        readonly List<TypedValue> items = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { items.AddRange(values); }
        public void Add(TypedValue value) => items.Add(value);
        public void Add(object value) => items.Add((TypedValue)value);
        public TypedValue[] AsArray() => items.ToArray();
        public ResultBufferEnumerator GetEnumerator() => new ResultBufferEnumerator(items);
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class ResultBufferEnumerator : IEnumerator
    {
        readonly List<TypedValue> items; int i = -1;
        internal ResultBufferEnumerator(List<TypedValue> items) { this.items = items; }
        public TypedValue Current => items[i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++i < items.Count;
        public void Reset() { i = -1; }
    }

    [Serializable]
    public partial struct Extents3d
    {
        public Point3d MinPoint, MaxPoint;
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        public void AddExtents(Extents3d e) { AddPoint(e.MinPoint); AddPoint(e.MaxPoint); }
        internal static Extents3d Of(IEnumerable<Point3d> points)
        {
            var l = points.ToList(); if (l.Count == 0) return new Extents3d();
            var e = new Extents3d(l[0], l[0]); foreach (var p in l) e.AddPoint(p); return e;
        }
    }

    /// <summary>Host services: the working database, the host's registry key and file search.</summary>
    public partial class HostApplicationServices
    {
        public static HostApplicationServices Current { get; } = new HostApplicationServices();
        static Database working;
        public static Database WorkingDatabase { get => working; set => working = value; }
        /// <summary>
        /// Fixed strings here, while AutoCAD gives the values of the running installation.
        /// </summary>
        public string UserRegistryProductRootKey => @"Software\Autodesk\AutoCAD\R24.3\ACAD-7100:409";
        public string MachineRegistryProductRootKey => UserRegistryProductRootKey;
        public string Product => "AutoCAD Civil 3D";
        public string Program => "acad";
        /// <summary>Support file search: the path as given, the drawing's folder, the current folder, the loaded plug-ins' folders.</summary>
        public string FindFile(string fileName, Database database, FindFileHint hint)
        {
            var dirs = new List<string> { "" };
            if (!string.IsNullOrEmpty(database?.Filename)) dirs.Add(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(database.Filename)));
            dirs.Add(Environment.CurrentDirectory);
            dirs.AddRange(SupportPaths);
            foreach (var d in dirs)
            {
                var p = d == "" ? fileName : System.IO.Path.Combine(d, fileName);
                if (System.IO.File.Exists(p)) return System.IO.Path.GetFullPath(p);
            }
            throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.FileNotFound);
        }
        /// <summary>Folders searched by FindFile: the host runner adds each loaded plug-in's folder.</summary>
        public static List<string> SupportPaths { get; } = new List<string>();
    }
}
