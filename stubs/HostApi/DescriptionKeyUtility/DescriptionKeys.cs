// Stand-in for the host's API: Civil 3D point description key sets and keys, point groups and their queries, kept as
// objects of the drawing database (a collection is the drawing's objects of that kind, in creation order).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil
{
    public enum RotationDirectionType { Clockwise = 0, CounterClockwise = 1 }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>Objects of one kind in a drawing, found by name (case-insensitive).</summary>
    public abstract partial class NamedObjectCollection<T> : IEnumerable where T : DBObject
    {
        protected readonly Database db;
        protected NamedObjectCollection(Database db) { this.db = db; }
        protected abstract string NameOf(T o);
        protected virtual bool Includes(T o) => true;
        protected List<T> Items => db.AllObjects.OfType<T>().Where(Includes).OrderBy(o => o.handle).ToList();
        protected T Find(string name) => Items.FirstOrDefault(o => string.Equals(NameOf(o), name, StringComparison.OrdinalIgnoreCase));
        public int Count => Items.Count;
        public bool Contains(string name) => Find(name) != null;
        public ObjectId this[int index] => Items[index].ObjectId;
        public ObjectId this[string name] => (Find(name) ?? throw new ArgumentException("Name not found: " + name)).ObjectId;
        public IEnumerator GetEnumerator() => Items.Select(o => o.ObjectId).ToList().GetEnumerator();
        protected ObjectId AddNew(string name, T o)
        {
            if (string.IsNullOrEmpty(name) || Contains(name)) throw new ArgumentException("Invalid or duplicate name: " + name);
            return db.AddObject(o, db.NamedObjectsDictionaryId);
        }
    }

    public partial class PointDescriptionKeySetCollection : NamedObjectCollection<PointDescriptionKeySet>
    {
        PointDescriptionKeySetCollection(Database db) : base(db) { }
        public static PointDescriptionKeySetCollection GetPointDescriptionKeySets(Database database) => new PointDescriptionKeySetCollection(database);
        protected override string NameOf(PointDescriptionKeySet o) => o.Name;
        public ObjectId Add(string name) => AddNew(name, new PointDescriptionKeySet { Name = name });
        /// <summary>Erases the set and its keys.</summary>
        public void Remove(ObjectId id) => ((PointDescriptionKeySet)id.GetObject(OpenMode.ForWrite)).Erase(true);
    }

    /// <summary>A description key set: its keys in order.</summary>
    public partial class PointDescriptionKeySet : DBObject
    {
        internal List<ObjectId> keys = new List<ObjectId>();
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        IEnumerable<PointDescriptionKey> Keys => keys.Where(k => k.IsValid && !k.IsErased).Select(k => (PointDescriptionKey)db.objects[k.h]);
        public ObjectIdCollection GetPointDescriptionKeyIds() => new ObjectIdCollection(Keys.Select(k => k.ObjectId).ToArray());
        /// <summary>The key of this code (exact match).</summary>
        public ObjectId this[string code] => (Keys.FirstOrDefault(k => k.Code == code) ?? throw new ArgumentException("Code not found: " + code)).ObjectId;
        public ObjectId Add(string code)
        {
            if (string.IsNullOrEmpty(code) || Keys.Any(k => k.Code == code)) throw new ArgumentException("Invalid or duplicate code: " + code);
            db.TransactionManager.TopTransaction?.Touch(this);
            var id = db.AddObject(new PointDescriptionKey { Code = code }, ObjectId);
            keys.Add(id);
            return id;
        }
        public override void Erase(bool erasing)
        {
            foreach (var k in Keys.ToList()) k.Erase(erasing);
            base.Erase(erasing);
        }
        internal override void ForgetChild(ObjectId id) => keys.Remove(id);
    }

    /// <summary>A description key: what a point whose raw description matches Code gets.</summary>
    public partial class PointDescriptionKey : DBObject
    {
        public string Code { get; set; } = "";
        public string Format { get; set; } = "$*";
        public ObjectId StyleId { get; set; }
        public bool ApplyStyleId { get; set; }
        public ObjectId LabelStyleId { get; set; }
        public bool ApplyLabelStyleId { get; set; }
        public ObjectId LayerId { get; set; }
        public bool ApplyLayerId { get; set; }
        public int ScaleParameter { get; set; } = 1;
        public bool ApplyScaleParameter { get; set; }
        public double FixedScaleFactor { get; set; } = 1.0;
        public bool ApplyFixedScaleFactor { get; set; }
        public bool ApplyDrawingScale { get; set; } = true;
        public bool ApplyScaleXY { get; set; }
        public bool ApplyScaleZ { get; set; }
        public int MarkerRotationParameter { get; set; } = 2;
        public bool ApplyMarkerRotationParameter { get; set; }
        public double FixedMarkerRotation { get; set; }
        public bool ApplyFixedMarkerRotation { get; set; }
        public int LabelRotationParameter { get; set; } = 2;
        public bool ApplyLabelRotationParameter { get; set; }
        public double FixedLabelRotation { get; set; }
        public bool ApplyFixedLabelRotation { get; set; }
        public Autodesk.Civil.RotationDirectionType RotationDirection { get; set; }
    }

    public partial class PointGroupCollection : NamedObjectCollection<PointGroup>
    {
        PointGroupCollection(Database db) : base(db) { }
        public static PointGroupCollection GetPointGroups(Database database) => new PointGroupCollection(database);
        protected override string NameOf(PointGroup o) => o.Name;
        public ObjectId Add(string name) => AddNew(name, new PointGroup { Name = name });
    }

    /// <summary>A point group: its query decides which points it holds.</summary>
    public partial class PointGroup : DBObject
    {
        internal PointGroupQuery query = new StandardPointGroupQuery();
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public void SetQuery(PointGroupQuery query) { this.query = query; }
        public PointGroupQuery GetQuery() => query;
    }

    [Serializable]
    public abstract partial class PointGroupQuery { }

    /// <summary>A point group's standard query: comma-separated include and exclude lists.</summary>
    [Serializable]
    public partial class StandardPointGroupQuery : PointGroupQuery
    {
        public string IncludeRawDescriptions { get; set; } = "";
        public string ExcludeRawDescriptions { get; set; } = "";
        public string IncludeFullDescriptions { get; set; } = "";
        public string IncludePointNames { get; set; } = "";
        public string IncludeNumbers { get; set; } = "";
    }
}
