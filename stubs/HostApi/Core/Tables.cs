// Stand-in for the host's API: symbol tables, records, dictionaries and xrecords of the drawing database.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A symbol table: records by name (case-insensitive), enumerated as ObjectIds.</summary>
    public abstract partial class SymbolTable : DBObject, IEnumerable
    {
        internal List<ObjectId> records = new List<ObjectId>();
        IEnumerable<SymbolTableRecord> Live => records.Select(r => db.objects.TryGetValue(r.h, out var o) ? o as SymbolTableRecord : null).Where(r => r != null && !r.IsErased);
        public bool Has(string name) => Live.Any(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(ObjectId id) => records.Contains(id) && !id.IsErased;
        public ObjectId this[string name]
        {
            get
            {
                var r = Live.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (r == null) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.KeyNotFound);
                return r.ObjectId;
            }
        }
        public ObjectId Add(SymbolTableRecord record)
        {
            if (Has(record.Name)) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.DuplicateRecordName);
            var id = db.AddObject(record, ObjectId);
            records.Add(id);
            return id;
        }
        public IEnumerator GetEnumerator() => Live.Select(r => r.ObjectId).ToList().GetEnumerator();
        /// <summary>
        /// This returns the same table, and erased records stay hidden from it, unlike AutoCAD,
        /// where IncludingErased also enumerates erased records.
        /// </summary>
        public SymbolTable IncludingErased => this;
        internal override void ForgetChild(ObjectId id) => records.Remove(id);
    }

    public abstract partial class SymbolTableRecord : DBObject
    {
        public string Name { get; set; } = "";
        public bool IsDependent => Name.Contains("|");
        /// <summary>
        /// This is always true in this stub, while AutoCAD gives false for a dependent record whose
        /// external reference is not resolved.
        /// </summary>
        public bool IsResolved => true;
    }

    public partial class BlockTable : SymbolTable { }
    public partial class LayerTable : SymbolTable { }
    public partial class LinetypeTable : SymbolTable { }
    public partial class RegAppTable : SymbolTable { }
    public partial class TextStyleTable : SymbolTable { }

    public partial class RegAppTableRecord : SymbolTableRecord { }
    public partial class TextStyleTableRecord : SymbolTableRecord
    {
        public string FileName { get; set; } = "txt";
        public double TextSize { get; set; }
    }
    public partial class LinetypeTableRecord : SymbolTableRecord
    {
        public string AsciiDescription { get; set; } = "";
        public string Comments { get => AsciiDescription; set => AsciiDescription = value; }
        public int NumDashes { get; set; }
        public double PatternLength { get; set; }
    }

    public partial class LayerTableRecord : SymbolTableRecord
    {
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);
        public ObjectId LinetypeObjectId { get; set; }
        public LineWeight LineWeight { get; set; } = LineWeight.ByLineWeightDefault;
        public bool IsOff { get; set; }
        public bool IsFrozen { get; set; }
        public bool IsLocked { get; set; }
        public bool IsPlottable { get; set; } = true;
        public bool IsHidden { get; set; }
        /// <summary>
        /// This is always true in this stub, while AutoCAD reports whether the layer is in use,
        /// after usage data is generated.
        /// </summary>
        public bool IsUsed => true;
        public string Description { get; set; } = "";
        public string PlotStyleName { get; set; } = "Normal";
        public ObjectId PlotStyleNameId { get; set; }
        public void SetPlotStyleName(string name) { PlotStyleName = name; }
    }

    /// <summary>A block definition: the entities it owns, enumerated as ObjectIds.</summary>
    public partial class BlockTableRecord : SymbolTableRecord, IEnumerable
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal List<ObjectId> entities = new List<ObjectId>();
        public Point3d Origin { get; set; }
        public string Comments { get; set; } = "";
        public bool IsLayout => Name.StartsWith(ModelSpace, StringComparison.OrdinalIgnoreCase) || Name.StartsWith(PaperSpace, StringComparison.OrdinalIgnoreCase);
        public bool IsAnonymous => Name.StartsWith("*") && !IsLayout;
        /// <summary>
        /// Both of these are fixed at false in this stub, whereas AutoCAD reports the block's real
        /// source and contents.
        /// </summary>
        public bool IsFromExternalReference => false;
        public bool HasAttributeDefinitions => false;
        public bool Explodable { get; set; } = true;
        public UnitsValue Units { get; set; }
        public ObjectId AppendEntity(Entity entity)
        {
            var id = db.AddObject(entity, ObjectId);
            entities.Add(id);
            if (entity.layer == null) entity.layer = "0";
            return id;
        }
        public IEnumerator GetEnumerator() => entities.Where(e => db.objects.TryGetValue(e.h, out var o) && !o.IsErased).ToList().GetEnumerator();
        /// <summary>
        /// This returns this record, and erased entities stay hidden from it, unlike AutoCAD, where
        /// erased entities are enumerated too.
        /// </summary>
        public BlockTableRecord IncludingErased => this;
        /// <summary>
        /// Both arguments are ignored here: the stub scans every BlockReference in the database for
        /// one that points at this record.
        /// </summary>
        public ObjectIdCollection GetBlockReferenceIds(bool directOnly, bool forceValidity) =>
            new ObjectIdCollection(db.AllObjects.OfType<BlockReference>().Where(b => b.BlockTableRecord == ObjectId).Select(b => b.ObjectId).ToArray());
        internal override void ForgetChild(ObjectId id) => entities.Remove(id);
    }

    public enum UnitsValue { Undefined = 0, Inches = 1, Feet = 2, Millimeters = 4, Centimeters = 5, Meters = 6 }

    public partial struct DBDictionaryEntry
    {
        public string Key { get; }
        public ObjectId Value { get; }
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public ObjectId m_value => Value;
    }

    /// <summary>A dictionary of named objects it owns.</summary>
    public partial class DBDictionary : DBObject, IEnumerable
    {
        internal Dictionary<string, ObjectId> entries = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        IEnumerable<KeyValuePair<string, ObjectId>> Live => entries.Where(e => db.objects.TryGetValue(e.Value.h, out var o) && !o.IsErased);
        public int Count => Live.Count();
        public bool Contains(string key) => Live.Any(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
        public bool Contains(ObjectId id) => Live.Any(e => e.Value == id);
        public ObjectId GetAt(string key)
        {
            foreach (var e in Live) if (string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase)) return e.Value;
            throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.KeyNotFound);
        }
        public string NameAt(ObjectId id) => Live.FirstOrDefault(e => e.Value == id).Key;
        public ObjectId SetAt(string key, DBObject value)
        {
            var id = value.ObjectId.IsNull ? db.AddObject(value, ObjectId) : value.ObjectId;
            value.ownerId = ObjectId;
            entries[key] = id;
            return id;
        }
        public ObjectId Remove(string key)
        {
            var id = GetAt(key);
            entries.Remove(key);
            return id;
        }
        public void Remove(ObjectId id)
        {
            var k = NameAt(id); if (k != null) entries.Remove(k);
        }
        public IEnumerator GetEnumerator() => Live.Select(e => new DBDictionaryEntry(e.Key, e.Value)).ToList().GetEnumerator();
        internal override void ForgetChild(ObjectId id) { var k = entries.FirstOrDefault(e => e.Value == id).Key; if (k != null) entries.Remove(k); }
    }

    public partial class DictionaryWithDefaultDictionary : DBDictionary
    {
        public ObjectId DefaultId { get; set; }
    }

    public partial class Xrecord : DBObject
    {
        internal List<TypedValue> data = new List<TypedValue>();
        public ResultBuffer Data
        {
            get => new ResultBuffer(data.ToArray());
            set { data = value == null ? new List<TypedValue>() : value.AsArray().ToList(); }
        }
        public bool XlateReferences { get; set; } = true;
    }
}
