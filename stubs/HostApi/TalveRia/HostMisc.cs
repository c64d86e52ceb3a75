// Stand-in for the host's API: the smaller members the section surface editor calls (COM utility picks and zooms,
// draw order, progress meter, surface build options and references, section sources, sample line vertices, Civil
// settings for surfaces and sections, polyline events, explode and intersection).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace Autodesk.AutoCAD.Interop
{
    public partial interface IAcadDocument { void SendCommand(string command); }
    public partial interface IAcadUtility
    {
        void GetEntity(out object pickedObject, out object pickedPoint, object prompt);
        string GetString(int hasSpaces, object prompt);
    }

    /// <summary>The document's picks and text input on the command line (a cancelled or empty pick throws, as COM does).</summary>
    public partial class AcadUtility : IAcadUtility
    {
        readonly Autodesk.AutoCAD.ApplicationServices.Document d;
        internal AcadUtility(Autodesk.AutoCAD.ApplicationServices.Document d) { this.d = d; }
        public void GetEntity(out object pickedObject, out object pickedPoint, object prompt)
        {
            var r = d.Editor.GetEntity(new PromptEntityOptions(prompt?.ToString() ?? ""));
            if (r.Status != PromptStatus.OK) throw new System.Runtime.InteropServices.COMException("Method GetEntity of object IAcadUtility failed");
            pickedObject = AcadEntity.For(d.Database.objects[r.ObjectId.h]);
            pickedPoint = new[] { r.PickedPoint.X, r.PickedPoint.Y, r.PickedPoint.Z };
        }
        public string GetString(int hasSpaces, object prompt)
        {
            var r = d.Editor.GetString(new PromptStringOptions(prompt?.ToString() ?? "") { AllowSpaces = hasSpaces != 0 });
            if (r.Status != PromptStatus.OK) throw new System.Runtime.InteropServices.COMException("Method GetString of object IAcadUtility failed");
            return r.StringResult;
        }
    }

    public partial class AcadDocument : IAcadDocument
    {
        public AcadUtility Utility => new AcadUtility(Document);
    }

    public partial class AcadApplication
    {
        /// <summary>The last zoom asked for (the stand-in has no view to show it in).</summary>
        public static double[] LastZoomWindow { get; private set; }
        public static double LastZoomScale { get; private set; }
        public void ZoomWindow(object lowerLeft, object upperRight)
        {
            var a = ((IEnumerable)lowerLeft).Cast<object>().Select(Convert.ToDouble).ToArray();
            var b = ((IEnumerable)upperRight).Cast<object>().Select(Convert.ToDouble).ToArray();
            LastZoomWindow = new[] { a[0], a[1], b[0], b[1] };
            Console.WriteLine(string.Format(System.Globalization.CultureInfo.InvariantCulture, "Zoom window: {0:0.##},{1:0.##} - {2:0.##},{3:0.##}", a[0], a[1], b[0], b[1]));
        }
        /// <summary>
        /// The scale type is ignored and the view does not change: only the scale is recorded and
        /// printed.
        /// </summary>
        public void ZoomScaled(double scale, AcZoomScaleType scaleType) { LastZoomScale = scale; Console.WriteLine("Zoom scale: " + scale.ToString(System.Globalization.CultureInfo.InvariantCulture) + "x"); }
    }
}

namespace Autodesk.AutoCAD.Interop.Common
{
    public enum AcZoomScaleType { acZoomScaledAbsolute = 0, acZoomScaledRelative = 1, acZoomScaledRelativePSpace = 2 }
    public partial interface IAcad3DPolyline { object Coordinates { get; set; } }
    public partial class Acad3DPolyline : IAcad3DPolyline { }
}

namespace Autodesk.AECC.Interop.Land
{
    public partial interface IAeccTinSurface { string Name { get; set; } double FindElevationAtXY(double x, double y); }
    public partial interface IAeccAlignment { string Name { get; set; } void StationOffset(double easting, double northing, out double station, out double offset); }
    public partial class AeccTinSurface : IAeccTinSurface { }
    public partial class AeccAlignment : IAeccAlignment { }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static Autodesk.AutoCAD.Windows.Window MainWindow => Autodesk.AutoCAD.ApplicationServices.Application.MainWindow;
        /// <summary>
        /// An empty body: nothing is redrawn, while AutoCAD refreshes the screen here.
        /// </summary>
        public static void UpdateScreen() { }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class Document
    {
        public Autodesk.AutoCAD.Windows.Window Window => Application.MainWindow;
        public Autodesk.AutoCAD.DatabaseServices.TransactionManager TransactionManager => Database.TransactionManager;
    }
}

namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>The status bar progress meter: prints its start and end on the command line.</summary>
    public partial class ProgressMeter : DisposableWrapper
    {
        int limit, pos;
        /// <summary>
        /// Only the message is printed; no meter is shown, and the limit and position set below are
        /// stored but never displayed.
        /// </summary>
        public void Start(string displayString) { pos = 0; Console.WriteLine(displayString); }
        public void SetLimit(int max) { limit = max; }
        public void MeterProgress() { pos++; }
        public void Stop() { }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial struct ObjectId
    {
        /// <summary>The id of an object of the working drawing from its old id (its COM ObjectID).</summary>
        public ObjectId(IntPtr oldId) { db = HostApplicationServices.WorkingDatabase; h = oldId.ToInt64(); }
    }

    public abstract partial class DBObject
    {
        /// <summary>The id of the object a COM face stands for.</summary>
        public static ObjectId FromAcadObject(object acadObject) => ((AcadEntity)acadObject).id;
        [field: NonSerialized] public event EventHandler ModifyUndone;
        /// <summary>
        /// Always false in this stub, while AutoCAD gives true while the object is being changed by
        /// an undo.
        /// </summary>
        public bool IsUndoing => false;
    }

    public partial class AnnotationScale { public double Scale { get; set; } = 1; public string Name { get; set; } = "1:1"; }
    public partial class Database
    {
        public AnnotationScale Cannoscale { get; set; } = new AnnotationScale();
    }

    /// <summary>The draw order of a block's entities (bottom first).</summary>
    public partial class DrawOrderTable : DBObject
    {
        internal ObjectId block;
        public void MoveToBottom(ObjectIdCollection ids)
        {
            var b = (BlockTableRecord)db.objects[block.h];
            foreach (ObjectId id in ids.Cast<ObjectId>().Reverse()) if (b.entities.Remove(id)) b.entities.Insert(0, id);
        }
        public void MoveToTop(ObjectIdCollection ids)
        {
            var b = (BlockTableRecord)db.objects[block.h];
            foreach (ObjectId id in ids) if (b.entities.Remove(id)) b.entities.Add(id);
        }
        /// <summary>
        /// The mask is ignored: the block's entity order is returned as it stands, while AutoCAD
        /// applies the SORTENTS setting it names.
        /// </summary>
        public ObjectIdCollection GetFullDrawOrder(byte honorSortentsMask) => new ObjectIdCollection(((BlockTableRecord)db.objects[block.h]).entities.ToArray());
    }
    public partial class BlockTableRecord
    {
        internal ObjectId drawOrderTableId;
        public ObjectId DrawOrderTableId
        {
            get
            {
                if (!drawOrderTableId.IsValid) drawOrderTableId = db.AddObject(new DrawOrderTable { block = ObjectId }, ObjectId);
                return drawOrderTableId;
            }
        }
    }

    public abstract partial class Curve
    {
        /// <summary>The segments of the curve as lines.</summary>
        public virtual void Explode(DBObjectCollection entitySet)
        {
            // Only straight lines between the curve's points are produced, each keeping only the
            // layer, while AutoCAD gives arcs for arc segments.
            var p = Pts; if (Closed && p.Count > 1) p.Add(p[0]);
            for (int i = 0; i + 1 < p.Count; i++) entitySet.Add(new Line(p[i], p[i + 1]) { Layer = Layer });
        }
        /// <summary>The crossing points with another curve, in the XY plane (extending neither).</summary>
        public void IntersectWith(Entity entity, Intersect intersectType, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker)
        {
            // The intersect type and both markers are ignored, so nothing is ever extended; it
            // always acts as OnBothOperands.
            if (!(entity is Curve other)) return;
            var a = Pts; var b = other.Pts;
            if (Closed && a.Count > 1) a.Add(a[0]);
            if (other.Closed && b.Count > 1) b.Add(b[0]);
            for (int i = 0; i + 1 < a.Count; i++)
                for (int j = 0; j + 1 < b.Count; j++)
                {
                    var s1 = new LineSegment2d(new Point2d(a[i].X, a[i].Y), new Point2d(a[i + 1].X, a[i + 1].Y));
                    var s2 = new LineSegment2d(new Point2d(b[j].X, b[j].Y), new Point2d(b[j + 1].X, b[j + 1].Y));
                    var x = s1.IntersectWith(s2);
                    if (x == null) continue;
                    var t = s1.Length == 0 ? 0 : s1.StartPoint.GetDistanceTo(x[0]) / s1.Length;
                    var q = new Point3d(x[0].X, x[0].Y, a[i].Z + (a[i + 1].Z - a[i].Z) * t);
                    if (!points.Any(p => p.DistanceTo(q) < 1e-9)) points.Add(q);
                }
        }
    }

    public abstract partial class Entity
    {
        /// <summary>Joins a line touching this polyline's start or end to it.</summary>
        public virtual void JoinEntity(Entity secondaryEntity)
        {
            // The added vertex is the far end point of the other curve, so any curve is joined as
            // one straight segment, while AutoCAD keeps arcs and the vertices of joined polylines.
            if (!(this is Polyline pl) || !(secondaryEntity is Curve c)) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
            var s = c.StartPoint; var e = c.EndPoint;
            var first = pl.GetPoint2dAt(0); var last = pl.GetPoint2dAt(pl.NumberOfVertices - 1);
            if (last.GetDistanceTo(new Point2d(s.X, s.Y)) < 1e-6) pl.AddVertexAt(pl.NumberOfVertices, new Point2d(e.X, e.Y), 0, 0, 0);
            else if (last.GetDistanceTo(new Point2d(e.X, e.Y)) < 1e-6) pl.AddVertexAt(pl.NumberOfVertices, new Point2d(s.X, s.Y), 0, 0, 0);
            else if (first.GetDistanceTo(new Point2d(e.X, e.Y)) < 1e-6) pl.AddVertexAt(0, new Point2d(s.X, s.Y), 0, 0, 0);
            else if (first.GetDistanceTo(new Point2d(s.X, s.Y)) < 1e-6) pl.AddVertexAt(0, new Point2d(e.X, e.Y), 0, 0, 0);
            else throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
        }
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    public partial struct Matrix3d
    {
        /// <summary>Equal elements; a default (never set) matrix has all elements 0, as the host's.</summary>
        public static bool operator ==(Matrix3d a, Matrix3d b) => Enumerable.Range(0, 16).All(i => (a.m == null ? 0 : a.m[i]) == (b.m == null ? 0 : b.m[i]));
        public static bool operator !=(Matrix3d a, Matrix3d b) => !(a == b);
        public override bool Equals(object o) => o is Matrix3d m && m == this;
        public override int GetHashCode() => M[3].GetHashCode() ^ M[7].GetHashCode();
        public double[] ToArray() => (double[])M.Clone();
    }
}

namespace Autodesk.Civil
{
    public enum CrossingBreaklinesElevationType { UseNone = 0, UseFirst = 1, UseLast = 2, UseAverage = 3 }
}

namespace Autodesk.Civil.DatabaseServices
{
    public enum SectionSourceType { TinSurface = 0, GridSurface = 1, Corridor = 2, CorridorSurface = 3, Material = 4, PipeNetwork = 5 }

    public partial class SectionSource
    {
        readonly SectionSourceData d;
        internal SectionSource(SectionSourceData d) { this.d = d; }
        public ObjectId SourceId => d.SourceId;
        /// <summary>
        /// Any source that is not a TIN surface reports GridSurface here, while Civil 3D reports
        /// corridors, materials and pipe networks by their own types.
        /// </summary>
        public SectionSourceType SourceType => SourceId.IsValid && SourceId.Database.objects[SourceId.h] is TinSurface ? SectionSourceType.TinSurface : SectionSourceType.GridSurface;
        public bool IsSampled { get => d.IsSampled; set => d.IsSampled = value; }
        public ObjectId StyleId { get => d.StyleId; set => d.StyleId = value; }
    }

    public partial class SectionSourceCollection : IEnumerable
    {
        readonly SampleLineGroup g;
        internal SectionSourceCollection(SampleLineGroup g) { this.g = g; }
        public int Count => g.sources.Count;
        public SectionSource this[int i] => new SectionSource(g.sources[i]);
        public IEnumerator GetEnumerator() => g.sources.Select(s => new SectionSource(s)).ToList().GetEnumerator();
        public void Add(ObjectId sourceId) => g.AddSource(sourceId, ObjectId.Null);
    }

    public partial class SampleLineGroup
    {
        public SectionSourceCollection GetSectionSources() => new SectionSourceCollection(this);
    }

    public partial class SampleLineVertex
    {
        public Point3d Location { get; internal set; }
    }
    public partial class SampleLineVertexCollection : IEnumerable
    {
        readonly SampleLine l;
        internal SampleLineVertexCollection(SampleLine l) { this.l = l; }
        public int Count => l.vertices.Count;
        public SampleLineVertex this[int i] => new SampleLineVertex { Location = l.vertices[i] };
        public IEnumerator GetEnumerator() => l.vertices.Select(p => new SampleLineVertex { Location = p }).ToList().GetEnumerator();
    }
    public partial class SampleLine
    {
        public SampleLineVertexCollection Vertices => new SampleLineVertexCollection(this);
    }

    public partial class Alignment
    {
        public string GetStationStringWithEquations(double station) => ((Autodesk.AECC.Interop.Land.AeccAlignment)AcadEntity.For(this)).GetStationStringWithEquations(station);
    }

    [Serializable]
    public partial class SurfaceBuildOptions
    {
        public bool CopyDeletedDependentObjects { get; set; }
        public Autodesk.Civil.CrossingBreaklinesElevationType CrossingBreaklinesElevationOption { get; set; }
        public bool ExecludeMaximumElevation { get; set; }
        public bool ExecludeMinimumElevation { get; set; }
        public double MaximumAngleBetweenAdjacentTinLines { get; set; }
        public double MaximumElevation { get; set; }
        public double MaximumTriangleLength { get; set; }
        public double MinimumElevation { get; set; }
        public bool NeedConvertBreaklines { get; set; }
        public bool UseMaximumAngle { get; set; }
        public bool UseMaximumTriangleLength { get; set; }
    }

    public partial class SurfaceOperationAddBreakline { public string Description { get; set; } }

    public partial class SurfaceDefinitionBoundaries
    {
        readonly TinSurface owner;
        internal SurfaceDefinitionBoundaries(TinSurface s) { owner = s; }
        public int Count => owner.boundaries.Count;
        public void RemoveAt(int index) { owner.boundaries.RemoveAt(index); owner.Invalidate(); }
    }

    public abstract partial class Surface
    {
        internal SurfaceBuildOptions buildOptions = new SurfaceBuildOptions();
        public SurfaceBuildOptions BuildOptions => buildOptions;
        /// <summary>
        /// Fixed values: this stub never treats a surface as a data reference, while Civil 3D
        /// reports a reference's actual state.
        /// </summary>
        public bool IsReferenceObject => false;
        public bool IsReferenceStale => false;
        public bool IsReferenceValid => true;
        public void SetPropertiesFrom(Autodesk.AutoCAD.DatabaseServices.Entity entity) { Layer = entity.Layer; Color = entity.Color; Linetype = entity.Linetype; }
        /// <summary>The surface along a line entity's ends.</summary>
        public Point3dCollection SampleElevations(ObjectId curveId) { var c = (Curve)curveId.GetObject(OpenMode.ForRead); return SampleElevations(c.StartPoint, c.EndPoint); }
    }

    public partial class TinSurface
    {
        public SurfaceDefinitionBoundaries BoundariesDefinition => new SurfaceDefinitionBoundaries(this);
    }

    public partial class SurveyFigure
    {
        /// <summary>The figure's line: a polyline at its first point's elevation when its points lie in one plane, else a 3D polyline through its points.</summary>
        public Autodesk.AutoCAD.DatabaseServices.Entity BaseCurve
        {
            get
            {
                var p3 = new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(points.ToArray()), false);
                if (points.Count == 0 || !p3.IsPlanar) return p3;
                var pl = new Polyline { Elevation = points[0].Z };
                foreach (var p in points) pl.AddVertexAt(pl.NumberOfVertices, new Point2d(p.X, p.Y), 0, 0, 0);
                return pl;
            }
        }
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public partial class SurfaceStyleCollection : IEnumerable
    {
        static Database Db => HostApplicationServices.WorkingDatabase;
        /// <summary>The drawing's surface styles.</summary>
        public IEnumerator GetEnumerator() => _ids.Concat(Db == null ? new ObjectId[0] : Db.AllObjects.OfType<SurfaceStyle>().Select(s => s.ObjectId)).Distinct().ToList().GetEnumerator();
    }
    public partial class SectionStyleCollection : NamedObjectCollection<SectionStyle>
    {
        internal SectionStyleCollection(Database db) : base(db) { }
        protected override string NameOf(SectionStyle o) => o.Name;
        public ObjectId Add(string name) => AddNew(name, new SectionStyle { Name = name });
    }
    public partial class StylesRoot
    {
        public SectionStyleCollection SectionStyles => new SectionStyleCollection(HostApplicationServices.WorkingDatabase);
    }
}

namespace Autodesk.Civil.Settings
{
    public enum SettingsObjectLayerType { TinSurface = 49, Alignment = 1, SampleLine = 60, Section = 62, SectionView = 63 }
    public partial class SettingsObjectLayer { public string LayerName { get; set; } = "C-TOPO"; }
    public partial class SettingsObjectLayers
    {
        /// <summary>
        /// Fixed layer names: C-TOPO for TIN surfaces and 0 for every other type, while Civil 3D
        /// returns the drawing's layer settings.
        /// </summary>
        public SettingsObjectLayer GetObjectLayerSetting(SettingsObjectLayerType settingsType) => new SettingsObjectLayer { LayerName = settingsType == SettingsObjectLayerType.TinSurface ? "C-TOPO" : "0" };
    }
    public partial class SettingsDrawing { public SettingsObjectLayers ObjectLayerSettings { get; } = new SettingsObjectLayers(); }

    public partial class SettingsStyleName { public Property<string> Surface { get; } = new Property<string>("Standard"); public Property<string> Section { get; } = new Property<string>("Standard"); }
    public abstract partial class SettingsForFeature { public SettingsStyleName Styles { get; } = new SettingsStyleName(); }
    public partial class SettingsSurface : SettingsForFeature { }
    public partial class SettingsSection : SettingsForFeature { }
    public partial class SettingsRoot
    {
        /// <summary>
        /// A new settings object on every call, so values set on it are not kept, while Civil 3D
        /// returns the drawing's settings.
        /// </summary>
        public T GetSettings<T>() where T : new() => new T();
    }
}

namespace Autodesk.AutoCAD.Windows
{
    public partial class Window
    {
        /// <summary>The host's main window's place and size in device-independent units (the runner's screen).</summary>
        public System.Windows.Point DeviceIndependentLocation => new System.Windows.Point(0, 0);
        public System.Windows.Size DeviceIndependentSize
        {
            // The size of the primary screen in pixels, or 1024 by 768 when there is none, and
            // never the main window's own size.
            get { var s = System.Windows.Forms.Screen.PrimaryScreen?.Bounds ?? new System.Drawing.Rectangle(0, 0, 1024, 768); return new System.Windows.Size(s.Width, s.Height); }
        }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Polyline
    {
        public static bool operator ==(Polyline a, Polyline b) => ReferenceEquals(a, b);
        public static bool operator !=(Polyline a, Polyline b) => !ReferenceEquals(a, b);
        public override bool Equals(object o) => ReferenceEquals(this, o);
        public override int GetHashCode() => System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(this);
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class SectionSource
    {
        /// <summary>The sections made from this source, at every sample line of the group.</summary>
        public ObjectIdCollection GetSectionIds() => new ObjectIdCollection(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.AllObjects
            .OfType<Section>().Where(s => s.surfaceId == SourceId).Select(s => s.ObjectId).ToArray());
    }
}
