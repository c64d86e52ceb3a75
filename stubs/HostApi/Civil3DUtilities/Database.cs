// Stand-in for the host's API: annotative block definitions, copying a block definition's properties, deep cloning
// entities into another block, the named-drawing state of a document and the LISP argument enumerator.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum AnnotativeStates { False = 0, True = 1, NotApplicable = 2 }
    public enum PaperOrientationStates { False = 0, True = 1, NotApplicable = 2 }

    public partial class BlockTableRecord
    {
        internal AnnotativeStates annotative;
        internal bool paperOrientation;
        public AnnotativeStates Annotative { get => annotative; set { db?.TransactionManager.TopTransaction?.Touch(this); annotative = value; } }
        public PaperOrientationStates PaperOrientation => paperOrientation ? PaperOrientationStates.True : PaperOrientationStates.False;
        public void SetPaperOrientation(bool value) { db?.TransactionManager.TopTransaction?.Touch(this); paperOrientation = value; }
        /// <summary>Takes the other block definition's properties (not its entities).</summary>
        public void CopyFrom(BlockTableRecord other)
        {
            Name = other.Name; Origin = other.Origin; Comments = other.Comments; Explodable = other.Explodable; Units = other.Units;
            annotative = other.annotative; paperOrientation = other.paperOrientation;
        }
    }

    /// <summary>Source id to clone id, filled by DeepCloneObjects.</summary>
    public partial class IdMapping : IEnumerable
    {
        internal readonly Dictionary<ObjectId, ObjectId> map = new Dictionary<ObjectId, ObjectId>();
        public IEnumerator GetEnumerator() => map.Select(kv => new IdPair(kv.Key, kv.Value, true)).ToList().GetEnumerator();
        public IdPair this[ObjectId key] => new IdPair(key, map[key], true);
    }
    public partial struct IdPair
    {
        public ObjectId Key { get; }
        public ObjectId Value { get; }
        public bool IsCloned { get; }
        public IdPair(ObjectId key, ObjectId value, bool isCloned) { Key = key; Value = value; IsCloned = isCloned; }
    }

    public partial class Database
    {
        /// <summary>Copies the entities into the owner block (a block table record).</summary>
        public void DeepCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, bool deferTranslation)
        {
            var owner = (BlockTableRecord)objects[id.h];
            foreach (ObjectId src in identifiers)
            {
                var copy = (Entity)objects[src.h].Clone();
                mapping.map[src] = owner.AppendEntity(copy);
                TransactionManager.TopTransaction?.Added(copy);
            }
        }
    }

    public partial class ResultBuffer
    {
        /// <summary>The enumerator of the buffer's values.</summary>
        public partial class Enumerator : IEnumerator
        {
            readonly ResultBufferEnumerator e;
            Enumerator(ResultBufferEnumerator e) { this.e = e; }
            public static implicit operator Enumerator(ResultBufferEnumerator e) => new Enumerator(e);
            public TypedValue Current => e.Current;
            object IEnumerator.Current => e.Current;
            public bool MoveNext() => e.MoveNext();
            public void Reset() => e.Reset();
        }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class Document
    {
        /// <summary>Whether the drawing has been saved under a name (it has a file).</summary>
        public bool IsNamedDrawing => System.IO.File.Exists(Database.Filename ?? "");
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class CogoPoint
    {
        public bool IsSurveyPoint { get; set; }
    }
}
