// Stand-in for the host's API: the COM faces Autodesk.AECC.Interop.Land / UiLand and the AutoCAD COM entities
// (Autodesk.AutoCAD.Interop.Common), views over the same managed objects of the drawing, not copies.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Autodesk.AECC.Interop.Land;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using CivilEntity = Autodesk.Civil.DatabaseServices.Entity;
using DbEntity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace Autodesk.AutoCAD.Interop.Common
{
    public enum AcColorMethod { acColorMethodByLayer = 192, acColorMethodByBlock = 193, acColorMethodByRGB = 194, acColorMethodByACI = 195, acColorMethodForeground = 197 }
    public enum AcColor { acByBlock = 0, acRed = 1, acYellow = 2, acGreen = 3, acCyan = 4, acBlue = 5, acMagenta = 6, acWhite = 7, acByLayer = 256 }

    /// <summary>The COM face of a drawing entity; one face per entity, so faces compare by reference.</summary>
    public partial class AcadEntity
    {
        static readonly ConditionalWeakTable<DBObject, AcadEntity> map = new ConditionalWeakTable<DBObject, AcadEntity>();
        internal ObjectId id;
        internal DBObject Obj => id.Database.objects[id.h];
        internal DbEntity Ent => (DbEntity)Obj;
        /// <summary>The face of an object: the Civil and AutoCAD COM class that fits its managed class.</summary>
        public static AcadEntity For(DBObject o)
        {
            if (o == null) return null;
            return map.GetValue(o, x =>
            {
                AcadEntity e;
                switch (x)
                {
                    case TinSurface _: e = new AeccTinSurface(); break;
                    case Surface _: e = new AeccSurface(); break;
                    case Alignment _: e = new AeccAlignment(); break;
                    case SampleLineGroup _: e = new AeccSampleLineGroup(); break;
                    case SampleLine _: e = new AeccSampleLine(); break;
                    case Section _: e = new AeccSection(); break;
                    case SectionView _: e = new AeccSectionView(); break;
                    case Polyline3d _: e = new Acad3DPolyline(); break;
                    case Polyline _: e = new AcadLWPolyline(); break;
                    default: e = new AcadEntity(); break;
                }
                e.id = x.ObjectId; return e;
            });
        }
        internal static T For<T>(ObjectId id) where T : AcadEntity => id.IsValid ? For(id.Database.objects[id.h]) as T : null;
        public long ObjectID => id.OldId;
        public string Handle => id.Handle.ToString();
        public string ObjectName => Obj.GetRXClass().Name;
        public string Layer { get => Ent.Layer; set => Ent.Layer = value; }
        public string Linetype { get => Ent.Linetype; set => Ent.Linetype = value; }
        public double LinetypeScale { get => Ent.LinetypeScale; set => Ent.LinetypeScale = value; }
        public bool Visible { get => Ent.Visible; set => Ent.Visible = value; }
        public AcColor color { get => (AcColor)Ent.ColorIndex; set => Ent.ColorIndex = (int)value; }
        /// <summary>
        /// Only the color index passes through here. The getter always reports it with the by-layer
        /// color method, and the setter drops any RGB value, whereas AutoCAD true colors keep both
        /// the RGB value and the method.
        /// </summary>
        public AcadAcCmColor TrueColor { get => new AcadAcCmColor { ColorIndex = (AcColor)Ent.ColorIndex }; set => Ent.ColorIndex = (int)value.ColorIndex; }
        public AcadDocument Document => AutoCAD.Interop.AcadDocument.For(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.GetDocument(id.Database));
        public void Delete() => Obj.Erase();
        public void Erase() => Obj.Erase();
        /// <summary>
        /// This does nothing here; in AutoCAD, Update redraws the entity so that earlier changes
        /// show on screen.
        /// </summary>
        public void Update() { }
        /// <summary>
        /// The flag is ignored and nothing is highlighted; in AutoCAD, Highlight(true) draws the
        /// entity highlighted until it is turned off again.
        /// </summary>
        public void Highlight(bool highlightFlag) { }
        public void GetBoundingBox(out object minPoint, out object maxPoint)
        {
            var e = Ent.GeometricExtents;
            minPoint = new[] { e.MinPoint.X, e.MinPoint.Y, e.MinPoint.Z };
            maxPoint = new[] { e.MaxPoint.X, e.MaxPoint.Y, e.MaxPoint.Z };
        }
    }

    public partial class AcadAcCmColor
    {
        public AcColor ColorIndex { get; set; } = AcColor.acByLayer;
        public AcColorMethod ColorMethod { get; set; } = AcColorMethod.acColorMethodByLayer;
        /// <summary>
        /// The red, green and blue values are ignored and only the method becomes by-RGB, whereas
        /// AutoCAD stores the three values and reports them through Red, Green and Blue.
        /// </summary>
        public void SetRGB(int r, int g, int b) { ColorMethod = AcColorMethod.acColorMethodByRGB; }
    }

    /// <summary>A 3D polyline's face: Coordinates are the flat x,y,z list of its vertices.</summary>
    public partial class Acad3DPolyline : AcadEntity
    {
        Polyline3d P => (Polyline3d)Obj;
        public object Coordinates
        {
            get => P.Pts.SelectMany(p => new[] { p.X, p.Y, p.Z }).ToArray();
            set
            {
                var v = ((IEnumerable)value).Cast<object>().Select(Convert.ToDouble).ToArray();
                var ids = P.Cast<ObjectId>().ToList();
                int n = v.Length / 3;
                for (int i = 0; i < n; i++)
                {
                    var p = new Point3d(v[3 * i], v[3 * i + 1], v[3 * i + 2]);
                    if (i < ids.Count) ((PolylineVertex3d)id.Database.objects[ids[i].h]).Position = p;
                    else P.AppendVertex(new PolylineVertex3d(p));
                }
                for (int i = n; i < ids.Count; i++) id.Database.objects[ids[i].h].Erase();
            }
        }
        public double[] get_Coordinate(int index) { var p = P.Pts[index]; return new[] { p.X, p.Y, p.Z }; }
        public bool Closed { get => P.Closed; set => P.Closed = value; }
        public double Length => P.Length;
    }

    /// <summary>A lightweight polyline's face: Coordinates are the flat x,y list of its vertices.</summary>
    public partial class AcadLWPolyline : AcadEntity
    {
        Polyline P => (Polyline)Obj;
        public object Coordinates
        {
            get => Enumerable.Range(0, P.NumberOfVertices).SelectMany(i => new[] { P.GetPoint2dAt(i).X, P.GetPoint2dAt(i).Y }).ToArray();
            set
            {
                var v = ((IEnumerable)value).Cast<object>().Select(Convert.ToDouble).ToArray();
                while (P.NumberOfVertices > 0) P.RemoveVertexAt(0);
                for (int i = 0; i + 1 < v.Length; i += 2) P.AddVertexAt(P.NumberOfVertices, new Point2d(v[i], v[i + 1]), 0, 0, 0);
            }
        }
        public int NumberOfVertices => P.NumberOfVertices;
        public void AddVertex(int index, object vertex) { var v = (double[])vertex; P.AddVertexAt(index, new Point2d(v[0], v[1]), 0, 0, 0); }
        public double Elevation { get => P.Elevation; set => P.Elevation = value; }
        public bool Closed { get => P.Closed; set => P.Closed = value; }
        public bool LinetypeGeneration { get => P.Plinegen; set => P.Plinegen = value; }
        public double Length => P.Length;
        /// <summary>A new polyline beside this one: each vertex moved by the distance along its segments' averaged normal (right of travel for a positive distance).</summary>
        public object Offset(double distance)
        {
            // Each vertex moves along the sum of its segments' right-hand normals, so at a bend
            // the new segments are not parallel to the old ones. For (0,0),(10,0),(10,10) and
            // distance 1, the vertices become (0,-1),(10.71,-0.71),(11,10), while AutoCAD's Offset
            // keeps every segment exactly the distance away and gives a corner at (11,-1). Bulges,
            // widths and Closed are not carried over either.
            var p = P.vertices; var pl = new Polyline { Layer = P.Layer, Elevation = P.Elevation };
            for (int i = 0; i < p.Count; i++)
            {
                var n = new Vector2d(0, 0);
                if (i > 0) { var d = p[i - 1].GetVectorTo(p[i]).GetNormal(); n += new Vector2d(d.Y, -d.X); }
                if (i + 1 < p.Count) { var d = p[i].GetVectorTo(p[i + 1]).GetNormal(); n += new Vector2d(d.Y, -d.X); }
                pl.AddVertexAt(i, p[i] + n.GetNormal() * distance, 0, 0, 0);
            }
            ((BlockTableRecord)P.Database.objects[P.OwnerId.h]).AppendEntity(pl);
            return new object[] { For(pl) };
        }
    }

    /// <summary>The model space's face: its entities, and new polylines added to it.</summary>
    public partial class AcadModelSpace : IEnumerable
    {
        readonly Database db;
        internal AcadModelSpace(Database db) { this.db = db; }
        /// <summary>
        /// This resolves to the current space, so it gives paper space whenever paper space is
        /// current, whereas AutoCAD's ModelSpace always gives the model space block.
        /// </summary>
        BlockTableRecord Ms => (BlockTableRecord)db.objects[db.CurrentSpaceId.h];
        public int Count => Ms.Cast<ObjectId>().Count();
        public IEnumerator GetEnumerator() => Ms.Cast<ObjectId>().Where(i => i.IsValid && !i.IsErased).Select(i => AcadEntity.For(db.objects[i.h])).ToList().GetEnumerator();
        public Acad3DPolyline Add3DPoly(object points)
        {
            var v = ((IEnumerable)points).Cast<object>().Select(Convert.ToDouble).ToArray();
            var pc = new Point3dCollection();
            for (int i = 0; i + 2 < v.Length; i += 3) pc.Add(new Point3d(v[i], v[i + 1], v[i + 2]));
            var p = new Polyline3d(Poly3dType.SimplePoly, pc, false);
            Ms.AppendEntity(p);
            return (Acad3DPolyline)AcadEntity.For(p);
        }
        public AcadLWPolyline AddLightWeightPolyline(object points)
        {
            var v = ((IEnumerable)points).Cast<object>().Select(Convert.ToDouble).ToArray();
            var p = new Polyline();
            for (int i = 0; i + 1 < v.Length; i += 2) p.AddVertexAt(p.NumberOfVertices, new Point2d(v[i], v[i + 1]), 0, 0, 0);
            Ms.AppendEntity(p);
            return (AcadLWPolyline)AcadEntity.For(p);
        }
    }

    /// <summary>A layer's face.</summary>
    public partial class AcadLayer
    {
        internal LayerTableRecord L;
        public string Name { get => L.Name; set => L.Name = value; }
        public long ObjectID => L.ObjectId.OldId;
        public string Description { get => L.Description; set => L.Description = value; }
        public string Linetype
        {
            get => L.LinetypeObjectId.IsValid ? ((SymbolTableRecord)L.LinetypeObjectId.Database.objects[L.LinetypeObjectId.h]).Name : "Continuous";
            set { var lt = (LinetypeTable)L.Database.objects[L.Database.LinetypeTableId.h]; if (lt.Has(value)) L.LinetypeObjectId = lt[value]; }
        }
        public AcadAcCmColor TrueColor { get => new AcadAcCmColor { ColorIndex = (AcColor)L.Color.ColorIndex, ColorMethod = AcColorMethod.acColorMethodByACI }; set => L.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, (short)value.ColorIndex); }
        public AcColor color { get => (AcColor)L.Color.ColorIndex; set => L.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, (short)value); }
        public bool LayerOn { get => !L.IsOff; set => L.IsOff = !value; }
        public bool Freeze { get => L.IsFrozen; set => L.IsFrozen = value; }
        public bool Lock { get => L.IsLocked; set => L.IsLocked = value; }
        public void Delete() { L.Erase(); }
        public void Erase() { L.Erase(); }
    }

    public partial class AcadLayers : IEnumerable
    {
        readonly Database db;
        internal AcadLayers(Database db) { this.db = db; }
        LayerTable T => (LayerTable)db.objects[db.LayerTableId.h];
        public int Count => T.Cast<ObjectId>().Count();
        [System.Runtime.CompilerServices.IndexerName("Default")]
        public AcadLayer this[object index] => Item(index);
        public AcadLayer Item(object index)
        {
            {
                if (index is string s) { if (!T.Has(s)) throw new ArgumentException("Key not found"); return new AcadLayer { L = (LayerTableRecord)db.objects[T[s].h] }; }
                return new AcadLayer { L = (LayerTableRecord)db.objects[T.Cast<ObjectId>().ElementAt(Convert.ToInt32(index)).h] };
            }
        }
        public AcadLayer Add(string name)
        {
            if (!T.Has(name)) T.Add(new LayerTableRecord { Name = name });
            return this[name];
        }
        public IEnumerator GetEnumerator() => T.Cast<ObjectId>().Select(i => new AcadLayer { L = (LayerTableRecord)db.objects[i.h] }).ToList().GetEnumerator();
    }

    /// <summary>The drawing database's COM face is also the Civil database (AeccDatabase).</summary>
    public partial class AcadDatabase : AeccDatabase
    {
        public AcadModelSpace ModelSpace => new AcadModelSpace(Database);
        public AcadLayers Layers => new AcadLayers(Database);
        public AeccSurfaces Surfaces => new AeccSurfaces(Database);
        public AcadEntity ObjectIdToObject(long objectId) => AcadEntity.For(Database.objects[objectId]);
        /// <summary>Writes an event to the drawing's event log (the host's event viewer).</summary>
        public void AddEvent(AeccEventMessageType type, string source, string description) => AeccEventLog.Add(Database, type, source, description);
    }
}

namespace Autodesk.AutoCAD.Interop
{
    /// <summary>The COM document is also the Civil document (AeccDocument).</summary>
    public partial class AcadDocument : Autodesk.AECC.Interop.UiLand.AeccDocument
    {
        Database Db => Document.Database;
        public AcadModelSpace ModelSpace => new AcadModelSpace(Db);
        public AcadLayers Layers => new AcadLayers(Db);
        public AcadEntity ObjectIdToObject(long objectId) => AcadEntity.For(Db.objects[objectId]);
        public AcadEntity HandleToObject(string handle) => AcadEntity.For(Db.objects[Convert.ToInt64(handle, 16)]);
        public AeccAlignmentsSiteless AlignmentsSiteless => new AeccAlignmentsSiteless(Db);
        public AeccSurfaces Surfaces => new AeccSurfaces(Db);
        public AeccSectionStyles SectionStyles => new AeccSectionStyles(Db);
        public AeccSurfaceStyles SurfaceStyles => new AeccSurfaceStyles(Db);
        public AeccSettingsRoot Settings => AeccSettingsRoot.For(Db);
    }
}

namespace Autodesk.AECC.Interop.Land
{
    /// <summary>The event message levels; the several spellings the callers write name the same three levels.</summary>
    public enum AeccEventMessageType
    {
        aeccEventMessageTypeInformation = 0, aeccEventMessageTypeWarning = 1, aeccEventMessageTypeError = 2,
        aeccEventInformation = 0, aeccInfo = 0, aeccInfoMessage = 0, aeccEventMessageInfo = 0, aeccEventMessageAlert = 1,
        aeccEventWarning = 1, aeccWarning = 1, aecMessageWarning = 1,
        aeccEventError = 2, aeccError = 2, aeccErrorMessage = 2, aeccEventMessageError = 2, aeccMessageError = 2, aecMessageError = 2, eMessageTypeError = 2
    }
    public enum AeccDrawingUnitType { aeccDrawingUnitFoot = 30, aeccDrawingUnitMeter = 2, aeccDrawingUnitInch = 31, aeccDrawingUnitMillimeter = 25, aeccDrawingUnitCentimeter = 24, aeccDrawingUnitDecimeter = 23 }
    public enum AeccSectionStateType { aeccSectionStateDynamic = 0, aeccSectionStateStatic = 1 }
    public enum AeccBoundaryType { aeccBoundaryOuter = 1, aeccBoundaryHide = 2, aeccBoundaryShow = 3, aeccBoundaryDataClip = 4 }
    public enum AeccDeleteDefinitionFromType { aeccDeleteDefinitionFromDrawing = 1, aeccDeleteDefinitionFromDefinition = 2, aeccDeleteDefinitionFromBoth = 3 }
    public enum AeccSurfaceType { aeccTinSurface = 1, aeccGridSurface = 2 }

    /// <summary>The drawing's event log: what the host's event viewer shows.</summary>
    public static partial class AeccEventLog
    {
        public static readonly List<string> Lines = new List<string>();
        internal static void Add(Database db, AeccEventMessageType type, string source, string description)
        {
            var l = (int)type == 2 ? "Error" : (int)type == 1 ? "Warning" : "Information";
            Lines.Add(l + "\t" + source + "\t" + description);
        }
    }

    public partial interface AeccDatabase
    {
        AeccSurfaces Surfaces { get; }
        void AddEvent(AeccEventMessageType type, string source, string description);
    }

    /// <summary>The Land document: a drawing's Civil collections.</summary>
    public partial interface AeccDocument
    {
        AeccAlignmentsSiteless AlignmentsSiteless { get; }
        AeccSurfaces Surfaces { get; }
        AeccSectionStyles SectionStyles { get; }
        AeccSurfaceStyles SurfaceStyles { get; }
        AeccSettingsRoot Settings { get; }
    }

    public partial class AeccApplication
    {
        public Autodesk.AutoCAD.Interop.AcadDocument ActiveDocument => Autodesk.AutoCAD.Interop.AcadApplication.Instance.ActiveDocument;
        public Autodesk.AutoCAD.Interop.AcadApplication Application => Autodesk.AutoCAD.Interop.AcadApplication.Instance;
    }

    /// <summary>A list of faces built from the drawing's objects each time it is read.</summary>
    public abstract partial class AeccList<T> : IEnumerable where T : class
    {
        protected abstract List<T> Items { get; }
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        protected T ByName(object index, Func<T, string> name)
        {
            if (index is string s) return Items.FirstOrDefault(x => string.Equals(name(x), s, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("The parameter is incorrect: " + s);
            return Items[Convert.ToInt32(index)];
        }
    }

    public partial class AeccSurfaces : AeccList<AeccSurface>
    {
        readonly Database db;
        internal AeccSurfaces(Database db) { this.db = db; }
        protected override List<AeccSurface> Items => db.AllObjects.OfType<Surface>().Select(s => (AeccSurface)AcadEntity.For(s)).ToList();
        public AeccSurface this[object index] => ByName(index, s => s.Name);
        /// <summary>A new empty TIN surface named and styled by the creation data.</summary>
        public AeccTinSurface AddTinSurface(AeccTinCreationData data)
        {
            if (string.IsNullOrEmpty(data.Name) || Items.Any(s => s.Name == data.Name)) throw new ArgumentException("The surface name is empty or in use: " + data.Name);
            var s = new TinSurface { Name = data.Name, Description = data.Description ?? "" };
            var ms = (BlockTableRecord)db.objects[db.CurrentSpaceId.h];
            ms.AppendEntity(s);
            if (!string.IsNullOrEmpty(data.Layer)) { var lt = (LayerTable)db.objects[db.LayerTableId.h]; if (!lt.Has(data.Layer)) lt.Add(new LayerTableRecord { Name = data.Layer }); s.Layer = data.Layer; }
            var face = (AeccTinSurface)AcadEntity.For(s);
            if (!string.IsNullOrEmpty(data.Style)) face.Style = data.Style;
            return face;
        }
    }

    public partial class AeccTinCreationData
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public string Style { get; set; } = "";
        public string Layer { get; set; } = "";
        public string BaseLayer { get; set; } = "";
    }
    public partial class AeccTinCreationDataClass : AeccTinCreationData { }

    public partial class AeccSurface : AcadEntity
    {
        internal Surface S => (Surface)Obj;
        public string Name { get => S.Name; set => S.Name = value; }
        public string Description { get => S.Description; set => S.Description = value; }
        public string StyleName { get => S.StyleName; set { S.StyleId = ObjectId.Null; S.styleName = value; } }
        /// <summary>The style (set by name).</summary>
        public object Style
        {
            get => S.StyleId.IsValid ? (object)new AeccSurfaceStyle(S.StyleId) : S.StyleName;
            set
            {
                var st = new AeccSurfaceStyles(id.Database).Find(value is AeccSurfaceStyle a ? a.Name : value?.ToString());
                if (st != null) S.StyleId = st.Id; else S.styleName = value is AeccSurfaceStyle b ? b.Name : value?.ToString();
            }
        }
        public AeccSurfaceType Type => S is TinSurface ? AeccSurfaceType.aeccTinSurface : AeccSurfaceType.aeccGridSurface;
        /// <summary>
        /// This is always false here; in Civil 3D it is true for a surface that is a data reference
        /// to a surface in another drawing.
        /// </summary>
        public bool IsReferenceObject() => false;
        public bool OutOfDate => S.IsOutOfDate;
        public virtual void Rebuild() => S.Rebuild();
        public double FindElevationAtXY(double x, double y) => S.FindElevationAtXY(x, y);
        /// <summary>Points along the line from x1,y1 to x2,y2, as a flat x,y,z list.</summary>
        public object SampleElevations(double x1, double y1, double x2, double y2)
            => S.SampleElevations(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0)).SelectMany(p => new[] { p.X, p.Y, p.Z }).ToArray();
        public AeccSurfaceStatistics Statistics => new AeccSurfaceStatistics(S);
    }

    public partial class AeccSurfaceStatistics
    {
        readonly Surface s;
        internal AeccSurfaceStatistics(Surface s) { this.s = s; }
        /// <summary>
        /// Only TIN surfaces have points here, so any other surface reports zero points and 0 for
        /// both elevations (as an empty TIN does, through DefaultIfEmpty), whereas Civil 3D
        /// computes statistics for grid surfaces too.
        /// </summary>
        IEnumerable<Point3d> P => s is TinSurface t ? t.AllPoints() : Enumerable.Empty<Point3d>();
        public double MinElevation => P.Select(p => p.Z).DefaultIfEmpty().Min();
        public double MaxElevation => P.Select(p => p.Z).DefaultIfEmpty().Max();
        public int NumberOfPoints => P.Count();
    }

    public partial class AeccGridSurface : AeccSurface { }

    public partial class AeccTinSurface : AeccSurface
    {
        internal TinSurface T => (TinSurface)Obj;
        public AeccSurfaceBreaklines Breaklines => new AeccSurfaceBreaklines(this);
        public AeccSurfaceBoundaries Boundaries => new AeccSurfaceBoundaries(this);
        public AeccTinDefinitionProperties DefinitionProperties => T.definition ?? (T.definition = new AeccTinDefinitionProperties());
        /// <summary>Rebuild: the breaklines take their entities' vertices again, the triangulation is made anew.</summary>
        public override void Rebuild() { T.RefreshBreaklines(); T.Rebuild(); }
    }

    [Serializable]
    public partial class AeccTinDefinitionProperties
    {
        public bool CopyDeletedDependentObjects { get; set; }
        public bool ExcludeElevationsLessThan { get; set; }
        public double LowerElevation { get; set; }
        public bool ExcludeElevationsGreaterThan { get; set; }
        public double UpperElevation { get; set; }
        public bool UseMaximumTriangleLength { get; set; }
        public double MaximumTriangleLength { get; set; }
        public bool ConvertToStandardBreaklines { get; set; }
        public bool AllowCrossingBreaklines { get; set; } = true;
        public int ElevationToUse { get; set; }
    }

    public partial class AeccSurfaceBreaklines : IEnumerable
    {
        readonly AeccTinSurface s;
        internal AeccSurfaceBreaklines(AeccTinSurface s) { this.s = s; }
        List<AeccSurfaceBreakline> Items => s.T.breaklines.Select(b => new AeccSurfaceBreakline(s, b)).ToList();
        public int Count => s.T.breaklines.Count;
        public AeccSurfaceBreakline this[object index] => index is string n ? Items.FirstOrDefault(b => b.Name == n) ?? throw new ArgumentException("The parameter is incorrect: " + n) : Items[Convert.ToInt32(index)];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        /// <summary>A standard breakline made from the entities (3D polylines), named by the description.</summary>
        public AeccSurfaceBreakline AddStandardBreakline(object entities, string description, double midOrdinateDistance)
        {
            // midOrdinateDistance is ignored and each entity adds only its Pts list, whereas Civil
            // 3D uses that distance to add points along arcs and curved segments.
            var ents = ((IEnumerable)entities).Cast<AcadEntity>().Where(e => e != null).ToList();
            var b = new SurfaceBreakline { Description = description ?? "", EntityIds = ents.Select(e => e.id).ToArray() };
            b.Vertices = ents.SelectMany(e => ((Curve)e.Obj).Pts).ToArray();
            s.T.breaklines.Add(b);
            s.T.Invalidate();
            return new AeccSurfaceBreakline(s, b);
        }
        public void Remove(object index)
        {
            var b = index is AeccSurfaceBreakline x ? x.B : this[index].B;
            s.T.breaklines.Remove(b); s.T.Invalidate();
        }
    }

    public partial class AeccSurfaceBreakline
    {
        readonly AeccTinSurface s; internal readonly SurfaceBreakline B;
        internal AeccSurfaceBreakline(AeccTinSurface s, SurfaceBreakline b) { this.s = s; B = b; }
        public string Name { get => B.Description; set => B.Description = value; }
        public string Description { get => B.Description; set => B.Description = value; }
        /// <summary>The entities the breakline was made from (their faces).</summary>
        public object[] BreaklineEntities => (B.EntityIds ?? new ObjectId[0]).Where(i => i.IsValid && !i.IsErased).Select(i => (object)AcadEntity.For(i.Database.objects[i.h])).ToArray();
        public double[] BreaklineVertices => B.Vertices.SelectMany(p => new[] { p.X, p.Y, p.Z }).ToArray();
        public override bool Equals(object o) => o is AeccSurfaceBreakline x && x.B == B;
        public override int GetHashCode() => B.GetHashCode();
    }

    public partial class AeccSurfaceBoundaries : IEnumerable
    {
        readonly AeccTinSurface s;
        internal AeccSurfaceBoundaries(AeccTinSurface s) { this.s = s; }
        public int Count => s.T.boundaries.Count;
        public AeccSurfaceBoundary this[object index] => new AeccSurfaceBoundary(s.T.boundaries[Convert.ToInt32(index)]);
        public IEnumerator GetEnumerator() => s.T.boundaries.Select(b => new AeccSurfaceBoundary(b)).ToList().GetEnumerator();
        public AeccSurfaceBoundary Add(object entity, string name, AeccBoundaryType type, bool nonDestructive, double midOrdinate)
        {
            // nonDestructive and midOrdinate are ignored here; in Civil 3D, a non-destructive
            // boundary clips triangle edges where they cross the boundary, and the mid-ordinate
            // distance sets how closely arcs are followed.
            var e = (AcadEntity)entity;
            var b = new SurfaceBoundaryData { Name = name, Type = (int)type, EntityId = e.id, Vertices = ((Curve)e.Obj).Pts.ToArray() };
            s.T.boundaries.Add(b); s.T.Invalidate();
            return new AeccSurfaceBoundary(b);
        }
        /// <summary>Removes the boundary from the surface; with the drawing in <paramref name="from"/> (1 or 3), its entity is erased too.</summary>
        public void Remove(object index, AeccDeleteDefinitionFromType from)
        {
            var b = s.T.boundaries[Convert.ToInt32(index)];
            s.T.boundaries.Remove(b); s.T.Invalidate();
            if (((int)from & 1) != 0 && b.EntityId.IsValid && !b.EntityId.IsErased) b.EntityId.Database.objects[b.EntityId.h].Erase();
        }
    }

    public partial class AeccSurfaceBoundary
    {
        internal readonly SurfaceBoundaryData B;
        internal AeccSurfaceBoundary(SurfaceBoundaryData b) { B = b; }
        public string Name => B.Name;
        public AeccBoundaryType Type => (AeccBoundaryType)B.Type;
    }

    public partial class AeccAlignmentsSiteless : AeccList<AeccAlignment>
    {
        readonly Database db;
        internal AeccAlignmentsSiteless(Database db) { this.db = db; }
        protected override List<AeccAlignment> Items => db.AllObjects.OfType<Alignment>().Select(a => (AeccAlignment)AcadEntity.For(a)).ToList();
        public AeccAlignment this[object index] => ByName(index, a => a.Name);
    }
    public partial class AeccAlignments : AeccAlignmentsSiteless { internal AeccAlignments(Database db) : base(db) { } }

    public partial class AeccAlignment : AcadEntity
    {
        internal Alignment A => (Alignment)Obj;
        public string Name { get => A.Name; set => A.Name = value; }
        public double StartingStation => A.StartingStation;
        public double EndingStation => A.EndingStation;
        public double Length => A.Length;
        public AeccSampleLineGroups SampleLineGroups => new AeccSampleLineGroups(A);
        public void StationOffset(double easting, double northing, out double station, out double offset)
        { station = 0; offset = 0; A.StationOffset(easting, northing, ref station, ref offset); }
        public void PointLocation(double station, double offset, out double easting, out double northing)
        { easting = 0; northing = 0; A.PointLocation(station, offset, ref easting, ref northing); }
        /// <summary>The station as text, e.g. 0+120.00 (no station equations in the stand-in).</summary>
        public string GetStationStringWithEquations(double station)
        {
            var neg = station < 0; station = Math.Abs(Math.Round(station, 2));
            int thousands = (int)Math.Floor(station / 1000); double rest = station - thousands * 1000;
            return (neg ? "-" : "") + thousands + "+" + rest.ToString("000.00", System.Globalization.CultureInfo.InvariantCulture);
        }
        /// <summary>A new lightweight polyline along the alignment.</summary>
        public AcadLWPolyline GetLWPolyline()
        {
            var pl = new Polyline();
            foreach (var p in A.Outline()) pl.AddVertexAt(pl.NumberOfVertices, new Point2d(p.X, p.Y), 0, 0, 0);
            ((BlockTableRecord)id.Database.objects[id.Database.CurrentSpaceId.h]).AppendEntity(pl);
            return (AcadLWPolyline)For(pl);
        }
    }

    public partial class AeccSampleLineGroups : AeccList<AeccSampleLineGroup>
    {
        readonly Alignment a;
        internal AeccSampleLineGroups(Alignment a) { this.a = a; }
        protected override List<AeccSampleLineGroup> Items => a.GetSampleLineGroupIds().Select(i => AcadEntity.For<AeccSampleLineGroup>(i)).ToList();
        public AeccSampleLineGroup this[object index] => ByName(index, g => g.Name);
    }

    public partial class AeccSampleLineGroup : AcadEntity
    {
        internal SampleLineGroup G => (SampleLineGroup)Obj;
        public string Name { get => G.Name; set => G.Name = value; }
        public AeccAlignment Parent => For<AeccAlignment>(G.alignmentId);
        public AeccSampleLines SampleLines => new AeccSampleLines(G);
        public AeccSampledSurfaces SampledSurfaces => new AeccSampledSurfaces(G);
        public void CreateSectionsAtSampleLines() => G.CreateSectionsAtSampleLines();
        public void Update() { }
    }

    public partial class AeccSampleLines : AeccList<AeccSampleLine>
    {
        readonly SampleLineGroup g;
        internal AeccSampleLines(SampleLineGroup g) { this.g = g; }
        protected override List<AeccSampleLine> Items => g.SampleLines.Select(s => (AeccSampleLine)AcadEntity.For(s)).ToList();
        public AeccSampleLine this[object index] => ByName(index, s => s.Name);
    }

    public partial class AeccSampleLine : AcadEntity
    {
        internal SampleLine L => (SampleLine)Obj;
        public string Name { get => L.Name; set => L.Name = value; }
        public double Station => L.Station;
        public int Number => L.Number;
        public AeccSampleLineVertices Vertices => new AeccSampleLineVertices(L);
        public AeccSections Sections => new AeccSections(L);
        public AeccSectionViews SectionViews => new AeccSectionViews(L);
        public AeccSampleLineGroup Parent => For<AeccSampleLineGroup>(L.groupId);
    }

    public partial class AeccSampleLineVertices : IEnumerable
    {
        readonly SampleLine l;
        internal AeccSampleLineVertices(SampleLine l) { this.l = l; }
        public int Count => l.Points.Count;
        public AeccSampleLineVertex this[int index] => new AeccSampleLineVertex(l, index);
        public IEnumerator GetEnumerator() => Enumerable.Range(0, Count).Select(i => this[i]).ToList().GetEnumerator();
    }

    public partial class AeccSampleLineVertex
    {
        readonly SampleLine l; readonly int i;
        internal AeccSampleLineVertex(SampleLine l, int i) { this.l = l; this.i = i; }
        /// <summary>The vertex as x,y,z.</summary>
        public double[] Location
        {
            get { var p = l.Points[i]; return new[] { p.X, p.Y, p.Z }; }
            set { l.SetVertex(i, new Point3d(value[0], value[1], value.Length > 2 ? value[2] : 0)); }
        }
    }

    public partial class AeccSampledSurfaces : IEnumerable
    {
        readonly SampleLineGroup g;
        internal AeccSampledSurfaces(SampleLineGroup g) { this.g = g; }
        public int Count => g.sources.Count;
        public AeccSampledSurface this[object index] => new AeccSampledSurface(g, g.sources[Convert.ToInt32(index)]);
        public IEnumerator GetEnumerator() => g.sources.Select(s => new AeccSampledSurface(g, s)).ToList().GetEnumerator();
        /// <summary>Samples a surface with a section style (sections are made when Sample is set or the group makes them).</summary>
        public AeccSampledSurface Add(AeccSurface surface, AeccSectionStyle style)
            => new AeccSampledSurface(g, g.AddSource(surface.id, style?.Id ?? ObjectId.Null));
        /// <summary>Stops sampling a surface: its sections go with it.</summary>
        public void Remove(object index)
        {
            var s = g.sources[Convert.ToInt32(index)];
            g.Touch(); g.sources.Remove(s); g.RemoveSectionsOf(s.SourceId);
        }
    }

    public partial class AeccSampledSurface
    {
        readonly SampleLineGroup g; readonly SectionSourceData d;
        internal AeccSampledSurface(SampleLineGroup g, SectionSourceData d) { this.g = g; this.d = d; }
        public AeccSurface Surface => AcadEntity.For<AeccSurface>(d.SourceId) ?? throw new InvalidOperationException("The sampled surface is missing.");
        public AeccSectionStyle SectionStyle { get => d.StyleId.IsValid ? new AeccSectionStyle(d.StyleId) : null; set => d.StyleId = value?.Id ?? ObjectId.Null; }
        public bool Sample
        {
            get => d.IsSampled;
            set { d.IsSampled = value; if (value) g.CreateSectionsAtSampleLines(); else g.RemoveSectionsOf(d.SourceId); }
        }
    }

    public partial class AeccSections : AeccList<AeccSection>
    {
        readonly SampleLine l;
        internal AeccSections(SampleLine l) { this.l = l; }
        protected override List<AeccSection> Items => l.Sections.Select(s => (AeccSection)AcadEntity.For(s)).ToList();
        public AeccSection this[object index] => ByName(index, s => s.Name);
    }

    public partial class AeccSection : AcadEntity
    {
        internal Section Sec => (Section)Obj;
        public string Name { get => Sec.Name; set => Sec.Name = value; }
        public AeccSurface Surface => For<AeccSurface>(Sec.surfaceId);
        public AeccSectionStyle Style { get => Sec.StyleId.IsValid ? new AeccSectionStyle(Sec.StyleId) : null; set => Sec.StyleId = value?.Id ?? ObjectId.Null; }
        public AeccSectionStateType StaticDynamic
        {
            get => Sec.isStatic ? AeccSectionStateType.aeccSectionStateStatic : AeccSectionStateType.aeccSectionStateDynamic;
            set { if (value == AeccSectionStateType.aeccSectionStateStatic && !Sec.isStatic) Sec.staticPoints = Sec.OffsetElevations(); Sec.isStatic = value == AeccSectionStateType.aeccSectionStateStatic; }
        }
        public double LeftOffset => Sec.MinmumOffset;
        public double RightOffset => Sec.MaximumOffset;
        public double ElevationMin => Sec.MinmumElevation;
        public double ElevationMax => Sec.MaximumElevation;
        /// <summary>The elevation of the section at an offset, between its points.</summary>
        public double FindElevationAtOffset(double offset)
        {
            var p = Sec.OffsetElevations();
            for (int i = 0; i + 1 < p.Count; i++)
                if (offset >= p[i].X - 1e-9 && offset <= p[i + 1].X + 1e-9)
                    return p[i + 1].X == p[i].X ? p[i].Y : p[i].Y + (p[i + 1].Y - p[i].Y) * (offset - p[i].X) / (p[i + 1].X - p[i].X);
            throw new ArgumentException("The offset is outside the section.");
        }
    }

    public partial class AeccSectionViews : AeccList<AeccSectionView>
    {
        readonly SampleLine l;
        internal AeccSectionViews(SampleLine l) { this.l = l; }
        protected override List<AeccSectionView> Items => l.SectionViews.Select(s => (AeccSectionView)AcadEntity.For(s)).ToList();
        public AeccSectionView this[object index] => ByName(index, s => s.Name);
    }

    public partial class AeccSectionView : AcadEntity
    {
        internal SectionView V => (SectionView)Obj;
        public string Name { get => V.Name; set => V.Name = value; }
        public double ElevationMin { get => V.ElevationMin; set => V.ElevationMin = value; }
        public double ElevationMax { get => V.ElevationMax; set => V.ElevationMax = value; }
        public double OffsetLeft => -V.OffsetMin;
        public double OffsetRight => V.OffsetMax;
        public object Location => new[] { V.Location.X, V.Location.Y, 0.0 };
        public AeccSampleLine ParentSampleLine => For<AeccSampleLine>(V.sampleLineId);
        public void FindXYAtStationOffsetAndElevation(double station, double offset, double elevation, out double x, out double y)
        { x = 0; y = 0; V.FindXYAtOffsetAndElevation(offset, elevation, ref x, ref y); }
        public void FindStationOffsetAndElevationAtXY(double x, double y, out double station, out double offset, out double elevation)
        { offset = 0; elevation = 0; station = ((SampleLine)id.Database.objects[V.sampleLineId.h]).Station; V.FindOffsetAndElevationAtXY(x, y, ref offset, ref elevation); }
        public void FindStationOffsetAndElevationAtXY(double x, double y, out double station, out double offset, out double elevation, out object sampleLine)
        { FindStationOffsetAndElevationAtXY(x, y, out station, out offset, out elevation); sampleLine = ParentSampleLine; }
    }

    public partial class AeccDisplayStyle
    {
        readonly SectionStyle s;
        internal AeccDisplayStyle(SectionStyle s) { this.s = s; }
        public string Layer { get => s.SegmentLayer; set => s.SegmentLayer = value; }
        public string Linetype { get => s.SegmentLinetype; set => s.SegmentLinetype = value; }
        public AcadAcCmColor TrueColor { get => new AcadAcCmColor { ColorIndex = (AcColor)s.SegmentColorIndex, ColorMethod = AcColorMethod.acColorMethodByACI }; set => s.SegmentColorIndex = (short)value.ColorIndex; }
        public AcColor Color { get => (AcColor)s.SegmentColorIndex; set => s.SegmentColorIndex = (short)value; }
        /// <summary>
        /// The value is kept only on this face, and a new face is made each time
        /// SegmentDisplayStyleSection is read, so a value set here is lost; in Civil 3D it switches
        /// that component's display in the style.
        /// </summary>
        public bool Visible { get; set; } = true;
    }

    public partial class AeccSectionStyle
    {
        internal readonly ObjectId Id;
        internal AeccSectionStyle(ObjectId id) { Id = id; }
        SectionStyle S => (SectionStyle)Id.Database.objects[Id.h];
        public string Name { get => S.Name; set => S.Name = value; }
        public AeccDisplayStyle SegmentDisplayStyleSection => new AeccDisplayStyle(S);
        public override bool Equals(object o) => o is AeccSectionStyle x && x.Id == Id;
        public override int GetHashCode() => Id.GetHashCode();
    }

    public partial class AeccSectionStyles : AeccList<AeccSectionStyle>
    {
        readonly Database db;
        internal AeccSectionStyles(Database db) { this.db = db; }
        protected override List<AeccSectionStyle> Items => db.AllObjects.OfType<SectionStyle>().OrderBy(s => s.handle).Select(s => new AeccSectionStyle(s.ObjectId)).ToList();
        public AeccSectionStyle this[object index] => ByName(index, s => s.Name);
        public AeccSectionStyle Add(string name) => new AeccSectionStyle(db.AddObject(new SectionStyle { Name = name }, db.NamedObjectsDictionaryId));
    }

    public partial class AeccSurfaceStyle
    {
        internal readonly ObjectId Id;
        internal AeccSurfaceStyle(ObjectId id) { Id = id; }
        public string Name { get => ((StyleBase)Id.Database.objects[Id.h]).Name; set => ((StyleBase)Id.Database.objects[Id.h]).Name = value; }
    }

    public partial class AeccSurfaceStyles : AeccList<AeccSurfaceStyle>
    {
        readonly Database db;
        internal AeccSurfaceStyles(Database db) { this.db = db; }
        protected override List<AeccSurfaceStyle> Items => db.AllObjects.OfType<SurfaceStyle>().OrderBy(s => s.handle).Select(s => new AeccSurfaceStyle(s.ObjectId)).ToList();
        public AeccSurfaceStyle this[object index] => ByName(index, s => s.Name);
        internal AeccSurfaceStyle Find(string name) => Items.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        public AeccSurfaceStyle Add(string name) => new AeccSurfaceStyle(db.AddObject(new SurfaceStyle { Name = name }, db.NamedObjectsDictionaryId));
    }

    /// <summary>The Civil drawing settings reached through COM (plain data, metric).</summary>
    public partial class AeccSettingsRoot
    {
        /// <summary>
        /// Each drawing gets its own fixed metric values here, kept apart from
        /// CivilDocument.Settings, whereas in Civil 3D the COM and managed settings both read and
        /// write the same settings stored in the drawing.
        /// </summary>
        static readonly ConditionalWeakTable<Database, AeccSettingsRoot> map = new ConditionalWeakTable<Database, AeccSettingsRoot>();
        internal static AeccSettingsRoot For(Database db) => map.GetValue(db, d => new AeccSettingsRoot());
        public AeccSettingsDrawing DrawingSettings { get; } = new AeccSettingsDrawing();
        public AeccSettingsFeature SectionViewSettings { get; } = new AeccSettingsFeature();
    }
    public partial class AeccSettingsFeature { public AeccSettingsAmbient AmbientSettings { get; } = new AeccSettingsAmbient(); }
    public partial class AeccSettingsDrawing
    {
        public AeccSettingsUnitZone UnitZoneSettings { get; } = new AeccSettingsUnitZone();
        public AeccSettingsObjectLayers ObjectLayerSettings { get; } = new AeccSettingsObjectLayers();
        public AeccSettingsAmbient AmbientSettings { get; } = new AeccSettingsAmbient();
    }
    public partial class AeccSettingsUnitZone { public AeccDrawingUnitType DrawingUnits { get; set; } = AeccDrawingUnitType.aeccDrawingUnitMeter; }
    public partial class AeccSettingsObjectLayers { public AeccSettingsObjectLayer TinSurfaceLayer { get; } = new AeccSettingsObjectLayer { Layer = "C-TOPO" }; }
    public partial class AeccSettingsObjectLayer { public string Layer { get; set; } }
    public partial class AeccSettingsAmbient { public AeccSettingsDistance DistanceSettings { get; } = new AeccSettingsDistance(); public AeccSettingsDistance ElevationSettings { get; } = new AeccSettingsDistance(); }
    public partial class AeccSettingsDistance { public AeccSettingsProperty<int> Precision { get; } = new AeccSettingsProperty<int> { Value = 3 }; }
    public partial class AeccSettingsProperty<T> { public T Value { get; set; } }
}

namespace Autodesk.AECC.Interop.UiLand
{
    using AeccDocument_ = Autodesk.AECC.Interop.Land.AeccDocument;

    /// <summary>The Civil application handed out by GetInterfaceObject("AeccXUiLand.AeccApplication[.version]").</summary>
    public partial class AeccApplication : Autodesk.AECC.Interop.Land.AeccApplication
    {
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register() => Autodesk.AutoCAD.Interop.AcadApplication.InterfaceObjects["AeccXUiLand.AeccApplication"] = app => new AeccApplication();
        public new AeccDocument ActiveDocument => (AeccDocument)base.ActiveDocument;
    }

    public partial interface AeccDocument : AeccDocument_ { }
}
