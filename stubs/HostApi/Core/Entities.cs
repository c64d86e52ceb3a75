// Stand-in for the host's API: colors, entities and curves (lines, polylines, 3D polylines, arcs, circles, text, points, block references).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Colors
{
    /// <summary>
    /// Imitates the host API's colors, line weights, entities and curves, plus 2D segment geometry,
    /// so that code can run without the host. Curve methods work on a chain of points and measure
    /// straight segments between them. Arcs and circles are sampled into a fixed number of points.
    /// </summary>
    public enum ColorMethod { ByBlock = 193, ByLayer = 192, ByColor = 194, ByAci = 195, ByPen = 196, Foreground = 197, None = 200 }

    [Serializable]
    public partial class Color
    {
        internal ColorMethod method = ColorMethod.ByLayer;
        internal short index = 256;
        internal int rgb;
        public ColorMethod ColorMethod => method;
        public short ColorIndex => index;
        public byte Red => (byte)(rgb >> 16);
        public byte Green => (byte)(rgb >> 8);
        public byte Blue => (byte)rgb;
        public bool IsByLayer => method == ColorMethod.ByLayer;
        public bool IsByBlock => method == ColorMethod.ByBlock;
        public bool IsByAci => method == ColorMethod.ByAci;
        public string ColorNameForDisplay => method == ColorMethod.ByLayer ? "ByLayer" : method == ColorMethod.ByBlock ? "ByBlock" : method == ColorMethod.ByColor ? Red + "," + Green + "," + Blue : index.ToString();
        /// <summary>
        /// For any method other than ByColor this stub returns white, whereas AutoCAD maps an ACI
        /// index to its palette color.
        /// </summary>
        public System.Drawing.Color ColorValue => method == ColorMethod.ByColor ? System.Drawing.Color.FromArgb(Red, Green, Blue) : System.Drawing.Color.White;
        public static Color FromColorIndex(ColorMethod method, short index) => new Color { method = method, index = method == ColorMethod.ByLayer ? (short)256 : method == ColorMethod.ByBlock ? (short)0 : index };
        public static Color FromRgb(byte r, byte g, byte b) => new Color { method = ColorMethod.ByColor, rgb = (r << 16) | (g << 8) | b, index = 7 };
        public static Color FromColor(System.Drawing.Color c) => FromRgb(c.R, c.G, c.B);
        public override string ToString() => ColorNameForDisplay;
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum LineWeight
    {
        ByLayer = -1, ByBlock = -2, ByLineWeightDefault = -3, LineWeight000 = 0, LineWeight005 = 5, LineWeight009 = 9, LineWeight013 = 13,
        LineWeight015 = 15, LineWeight018 = 18, LineWeight020 = 20, LineWeight025 = 25, LineWeight030 = 30, LineWeight035 = 35,
        LineWeight040 = 40, LineWeight050 = 50, LineWeight053 = 53, LineWeight060 = 60, LineWeight070 = 70, LineWeight080 = 80,
        LineWeight090 = 90, LineWeight100 = 100, LineWeight106 = 106, LineWeight120 = 120, LineWeight140 = 140, LineWeight158 = 158,
        LineWeight200 = 200, LineWeight211 = 211
    }

    /// <summary>An entity of a block: layer, color, linetype, visibility.</summary>
    public abstract partial class Entity : DBObject
    {
        internal string layer;
        internal Color color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        internal string linetype = "ByLayer";
        public string Layer { get => layer ?? "0"; set => layer = value; }
        public ObjectId LayerId
        {
            get { var lt = db?.Table<LayerTable>(); return lt != null && lt.Has(Layer) ? lt[Layer] : ObjectId.Null; }
            set { layer = ((SymbolTableRecord)value.Database.objects[value.h]).Name; }
        }
        public Color Color { get => color; set => color = value; }
        public int ColorIndex { get => color.ColorIndex; set => color = Color.FromColorIndex(value == 256 ? ColorMethod.ByLayer : value == 0 ? ColorMethod.ByBlock : ColorMethod.ByAci, (short)value); }
        public string Linetype { get => linetype; set => linetype = value; }
        public ObjectId LinetypeId
        {
            get { var lt = db?.Table<LinetypeTable>(); return lt != null && lt.Has(Linetype) ? lt[Linetype] : ObjectId.Null; }
            set { linetype = ((SymbolTableRecord)value.Database.objects[value.h]).Name; }
        }
        public double LinetypeScale { get; set; } = 1;
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        public bool Visible { get; set; } = true;
        public ObjectId BlockId => ownerId;
        public string BlockName => ownerId.IsValid ? ((BlockTableRecord)db.objects[ownerId.h]).Name : "";
        public virtual bool CastShadows { get; set; }
        /// <summary>
        /// Both overloads are empty in this stub; in AutoCAD they set layer, color, linetype and
        /// similar properties from the database's current settings.
        /// </summary>
        public void SetDatabaseDefaults() { }
        public void SetDatabaseDefaults(Database db) { }
        public void Highlight() { }
        public void Unhighlight() { }
        public void RecordGraphicsModified(bool setModified) { }
        public void Draw() { }
        /// <summary>
        /// Empty here, so entities that don't override it, such as arcs, single-line text, points
        /// and 3D vertices, stay where they are, unlike AutoCAD, which transforms every entity.
        /// </summary>
        public virtual void TransformBy(Matrix3d m) { }
        /// <summary>The points that outline the entity (stand-in helper for extents and picking).</summary>
        internal virtual IEnumerable<Point3d> Outline() => Enumerable.Empty<Point3d>();
        public virtual Extents3d GeometricExtents => Extents3d.Of(Outline());
    }

    /// <summary>A curve, worked as the chain of points <see cref="Pts"/>; its parameter runs 0..n-1 along the chain.</summary>
    public abstract partial class Curve : Entity
    {
        internal abstract List<Point3d> Pts { get; }
        internal override IEnumerable<Point3d> Outline() => Pts;
        public virtual bool Closed { get; set; }
        public virtual Point3d StartPoint { get => Pts[0]; set { } }
        public virtual Point3d EndPoint { get => Closed ? Pts[0] : Pts[Pts.Count - 1]; set { } }
        List<Point3d> Chain { get { var p = Pts.ToList(); if (Closed && p.Count > 1 && p[0] != p[p.Count - 1]) p.Add(p[0]); return p; } }
        public virtual double StartParam => 0;
        public virtual double EndParam => Math.Max(0, Chain.Count - 1);
        /// <summary>
        /// Fixed at false in this stub; in AutoCAD a circle reports itself as periodic.
        /// </summary>
        public bool IsPeriodic => false;
        public virtual double Length => GetDistanceAtParameter(EndParam);
        public virtual double Area
        {
            get
            {
                var p = Pts; double a = 0;
                for (int i = 0; i < p.Count; i++) { var q = p[(i + 1) % p.Count]; a += p[i].X * q.Y - q.X * p[i].Y; }
                return Math.Abs(a) / 2;
            }
        }
        public virtual Point3d GetPointAtParameter(double param)
        {
            var c = Chain; if (c.Count == 1) return c[0];
            int i = (int)Math.Floor(param); if (i >= c.Count - 1) i = c.Count - 2; if (i < 0) i = 0;
            double f = param - i;
            return c[i] + (c[i + 1] - c[i]) * f;
        }
        public virtual double GetDistanceAtParameter(double param)
        {
            var c = Chain; double d = 0;
            for (int i = 0; i < c.Count - 1 && i < param; i++) d += c[i].DistanceTo(c[i + 1]) * Math.Min(1, param - i);
            return d;
        }
        public virtual double GetParameterAtDistance(double dist)
        {
            var c = Chain; double d = 0;
            for (int i = 0; i < c.Count - 1; i++)
            {
                double s = c[i].DistanceTo(c[i + 1]);
                if (d + s >= dist) return i + (s == 0 ? 0 : (dist - d) / s);
                d += s;
            }
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
        }
        public Point3d GetPointAtDist(double dist) => GetPointAtParameter(GetParameterAtDistance(dist));
        public virtual double GetParameterAtPoint(Point3d p)
        {
            var c = Chain; double best = double.MaxValue, par = 0;
            for (int i = 0; i < c.Count - 1; i++)
            {
                var v = c[i + 1] - c[i]; double l2 = v.DotProduct(v);
                double t = l2 == 0 ? 0 : Math.Max(0, Math.Min(1, (p - c[i]).DotProduct(v) / l2));
                double d = (c[i] + v * t).DistanceTo(p);
                if (d < best - 1e-12) { best = d; par = i + t; }
            }
            return par;
        }
        public double GetDistAtPoint(Point3d p) => GetDistanceAtParameter(GetParameterAtPoint(p));
        /// <summary>
        /// The extend flag is ignored, so the result always lies on the sampled chain; AutoCAD
        /// extends the curve when extend is true.
        /// </summary>
        public Point3d GetClosestPointTo(Point3d p, bool extend) => GetPointAtParameter(GetParameterAtPoint(p));
        public Point3d GetClosestPointTo(Point3d p, Vector3d direction, bool extend) => GetClosestPointTo(p, extend);
        public Vector3d GetFirstDerivative(double param)
        {
            var c = Chain; int i = Math.Max(0, Math.Min(c.Count - 2, (int)Math.Floor(param)));
            if (param == EndParam && i > 0 && param == i) i--;
            return c[i + 1] - c[i];
        }
        public Vector3d GetFirstDerivative(Point3d p) => GetFirstDerivative(GetParameterAtPoint(p));
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbLine", "LINE")]
    public partial class Line : Curve
    {
        internal Point3d start, end;
        public Line() { }
        public Line(Point3d start, Point3d end) { this.start = start; this.end = end; }
        internal override List<Point3d> Pts => new List<Point3d> { start, end };
        public override Point3d StartPoint { get => start; set => start = value; }
        public override Point3d EndPoint { get => end; set => end = value; }
        public Vector3d Delta => end - start;
        public double Angle => new Vector2d(end.X - start.X, end.Y - start.Y).Angle;
        public override void TransformBy(Matrix3d m) { start = start.TransformBy(m); end = end.TransformBy(m); }
    }

    /// <summary>A lightweight polyline: 2D vertices at one elevation (bulges kept, drawn straight).</summary>
    [Autodesk.AutoCAD.Runtime.RxName("AcDbPolyline", "LWPOLYLINE")]
    public partial class Polyline : Curve
    {
        internal List<Point2d> vertices = new List<Point2d>();
        internal List<double> bulges = new List<double>();
        internal bool closed;
        public Polyline() { }
        public Polyline(int vertices) { }
        public double Elevation { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double ConstantWidth { get; set; }
        public bool Plinegen { get; set; }
        public int NumberOfVertices => vertices.Count;
        public override bool Closed { get => closed; set => closed = value; }
        public bool HasBulges => bulges.Any(b => b != 0);
        internal override List<Point3d> Pts => vertices.Select(v => new Point3d(v.X, v.Y, Elevation)).ToList();
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        { vertices.Insert(index, pt); bulges.Insert(index, bulge); }
        public void RemoveVertexAt(int index) { vertices.RemoveAt(index); bulges.RemoveAt(index); }
        public Point2d GetPoint2dAt(int index) => vertices[index];
        public Point3d GetPoint3dAt(int index) => new Point3d(vertices[index].X, vertices[index].Y, Elevation);
        public void SetPointAt(int index, Point2d pt) { vertices[index] = pt; }
        public double GetBulgeAt(int index) => bulges[index];
        public void SetBulgeAt(int index, double bulge) { bulges[index] = bulge; }
        public double GetStartWidthAt(int index) => ConstantWidth;
        public double GetEndWidthAt(int index) => ConstantWidth;
        public void SetStartWidthAt(int index, double w) { }
        public void SetEndWidthAt(int index, double w) { }
        public LineSegment2d GetLineSegment2dAt(int index) => new LineSegment2d(vertices[index], vertices[(index + 1) % vertices.Count]);
        public override void TransformBy(Matrix3d m)
        {
            for (int i = 0; i < vertices.Count; i++) { var p = new Point3d(vertices[i].X, vertices[i].Y, Elevation).TransformBy(m); vertices[i] = new Point2d(p.X, p.Y); }
        }
    }

    public enum Poly3dType { SimplePoly = 0, QuadSplinePoly = 1, CubicSplinePoly = 2 }
    public enum Vertex3dType { SimpleVertex = 0, ControlVertex = 1, FitVertex = 2 }

    /// <summary>A 3D polyline: owns its vertices, enumerated as ObjectIds of PolylineVertex3d.</summary>
    [Autodesk.AutoCAD.Runtime.RxName("AcDb3dPolyline", "POLYLINE")]
    public partial class Polyline3d : Curve, IEnumerable
    {
        internal List<ObjectId> vertexIds = new List<ObjectId>();
        [NonSerialized] List<PolylineVertex3d> pending = new List<PolylineVertex3d>();
        internal bool closed;
        public Polyline3d() { }
        public Polyline3d(Poly3dType type, Point3dCollection vertices, bool closed)
        {
            this.closed = closed;
            foreach (Point3d p in vertices) pending.Add(new PolylineVertex3d(p));
        }
        public override bool Closed { get => closed; set => closed = value; }
        public Poly3dType PolyType { get; set; }
        IEnumerable<PolylineVertex3d> Vertices => db == null ? (pending ?? new List<PolylineVertex3d>())
            : vertexIds.Select(i => db.objects.TryGetValue(i.h, out var o) ? o as PolylineVertex3d : null).Where(v => v != null && !v.IsErased);
        internal override List<Point3d> Pts { get { FlushPending(); return Vertices.Select(v => v.Position).ToList(); } }
        internal override void Joined() => FlushPending();
        void FlushPending()
        {
            if (db == null || pending == null || pending.Count == 0) return;
            var p = pending.ToList(); pending.Clear(); foreach (var v in p) AppendVertex(v);
        }
        public ObjectId AppendVertex(PolylineVertex3d vertex)
        {
            if (db == null) { (pending ?? (pending = new List<PolylineVertex3d>())).Add(vertex); return ObjectId.Null; }
            FlushPending();
            var id = db.AddObject(vertex, ObjectId);
            vertexIds.Add(id);
            return id;
        }
        public ObjectId InsertVertexAt(ObjectId indexVertexId, PolylineVertex3d newVertex)
        {
            FlushPending();
            var id = db.AddObject(newVertex, ObjectId);
            int i = vertexIds.IndexOf(indexVertexId);
            vertexIds.Insert(i < 0 ? 0 : i + 1, id);
            return id;
        }
        public IEnumerator GetEnumerator() { FlushPending(); return Vertices.Select(v => v.ObjectId).ToList().GetEnumerator(); }
        public override void TransformBy(Matrix3d m) { foreach (var v in Vertices) v.Position = v.Position.TransformBy(m); }
        internal override void ForgetChild(ObjectId id) => vertexIds.Remove(id);
        public override void Erase(bool erasing) { base.Erase(erasing); }
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDb3dPolylineVertex", "VERTEX")]
    public partial class PolylineVertex3d : Entity
    {
        public PolylineVertex3d() { }
        public PolylineVertex3d(Point3d position) { Position = position; }
        public Point3d Position { get; set; }
        public Vertex3dType VertexType => Vertex3dType.SimpleVertex;
        internal override IEnumerable<Point3d> Outline() => new[] { Position };
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbCircle", "CIRCLE")]
    public partial class Circle : Curve
    {
        public Circle() { }
        /// <summary>
        /// The normal argument is dropped here and in Arc's matching constructor, so both lie in
        /// the XY plane, unlike AutoCAD, which orients them by the normal.
        /// </summary>
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Radius = radius; }
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public override bool Closed { get => true; set { } }
        /// <summary>
        /// Sampled at 72 points 5 degrees apart, so a parameter of 1 here lies 5 degrees along the
        /// circle, whereas AutoCAD's circle and arc parameters are angles in radians.
        /// </summary>
        internal override List<Point3d> Pts => Enumerable.Range(0, 72).Select(i => Center + new Vector3d(Math.Cos(i * Math.PI / 36), Math.Sin(i * Math.PI / 36), 0) * Radius).ToList();
        /// <summary>
        /// Only the center moves; AutoCAD also scales the radius when the matrix scales.
        /// </summary>
        public override void TransformBy(Matrix3d m) { Center = Center.TransformBy(m); }
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbArc", "ARC")]
    public partial class Arc : Curve
    {
        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle) { Center = center; Radius = radius; StartAngle = startAngle; EndAngle = endAngle; }
        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle) : this(center, radius, startAngle, endAngle) { }
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double TotalAngle { get { var a = EndAngle - StartAngle; while (a <= 0) a += 2 * Math.PI; return a; } }
        internal override List<Point3d> Pts => Enumerable.Range(0, 65).Select(i => StartAngle + TotalAngle * i / 64)
            .Select(a => Center + new Vector3d(Math.Cos(a), Math.Sin(a), 0) * Radius).ToList();
        public override double Length => Radius * TotalAngle;
    }

    public enum AttachmentPoint { TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6, BottomLeft = 7, BottomCenter = 8, BottomRight = 9, BaseLeft = 10, BaseCenter = 11, BaseRight = 12 }
    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbText", "TEXT")]
    public partial class DBText : Entity
    {
        public string TextString { get; set; } = "";
        public Point3d Position { get; set; }
        public Point3d AlignmentPoint { get; set; }
        public double Height { get; set; } = 1;
        public double Rotation { get; set; }
        public ObjectId TextStyleId { get; set; }
        public TextHorizontalMode HorizontalMode { get; set; }
        public TextVerticalMode VerticalMode { get; set; }
        internal override IEnumerable<Point3d> Outline() => new[] { Position };
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbMText", "MTEXT")]
    public partial class MText : Entity
    {
        public string Contents { get; set; } = "";
        public string Text => Contents;
        public Point3d Location { get; set; }
        public double TextHeight { get; set; } = 1;
        public double Height => TextHeight;
        public double Width { get; set; }
        public double Rotation { get; set; }
        public ObjectId TextStyleId { get; set; }
        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        public Vector3d Direction { get; set; } = Vector3d.XAxis;
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        internal override IEnumerable<Point3d> Outline() => new[] { Location };
        public override void TransformBy(Matrix3d m) { Location = Location.TransformBy(m); }
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbPoint", "POINT")]
    public partial class DBPoint : Entity
    {
        public DBPoint() { }
        public DBPoint(Point3d position) { Position = position; }
        public Point3d Position { get; set; }
        internal override IEnumerable<Point3d> Outline() => new[] { Position };
    }

    [Autodesk.AutoCAD.Runtime.RxName("AcDbBlockReference", "INSERT")]
    public partial class BlockReference : Entity
    {
        public BlockReference() { }
        public BlockReference(Point3d position, ObjectId blockTableRecord) { Position = position; BlockTableRecord = blockTableRecord; }
        public Point3d Position { get; set; }
        public ObjectId BlockTableRecord { get; set; }
        public double Rotation { get; set; }
        public Scale3d ScaleFactors { get; set; } = new Scale3d(1);
        public string Name => BlockTableRecord.IsValid ? ((SymbolTableRecord)db.objects[BlockTableRecord.h]).Name : "";
        internal override IEnumerable<Point3d> Outline() => new[] { Position };
        public override void TransformBy(Matrix3d m) { Position = Position.TransformBy(m); }
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    [Serializable]
    public partial struct Scale3d
    {
        public double X, Y, Z;
        public Scale3d(double factor) { X = Y = Z = factor; }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
    }

    /// <summary>A bounded 2D line segment.</summary>
    public partial class LineSegment2d
    {
        public Point2d StartPoint { get; set; }
        public Point2d EndPoint { get; set; }
        public LineSegment2d() { }
        public LineSegment2d(Point2d start, Point2d end) { StartPoint = start; EndPoint = end; }
        public double Length => StartPoint.GetDistanceTo(EndPoint);
        public Point2d MidPoint => new Point2d((StartPoint.X + EndPoint.X) / 2, (StartPoint.Y + EndPoint.Y) / 2);
        public Vector2d Direction => StartPoint.GetVectorTo(EndPoint).GetNormal();
        /// <summary>The crossing points with another segment (none, or one).</summary>
        public Point2d[] IntersectWith(LineSegment2d other) => IntersectWith(other, Tolerance.Global);
        /// <summary>
        /// The tol argument is ignored and a fixed 1e-9 margin on each segment's fraction decides a
        /// hit, unlike AutoCAD, which applies the given tolerance.
        /// </summary>
        public Point2d[] IntersectWith(LineSegment2d other, Tolerance tol)
        {
            var r = StartPoint.GetVectorTo(EndPoint); var s = other.StartPoint.GetVectorTo(other.EndPoint);
            double d = r.X * s.Y - r.Y * s.X;
            if (Math.Abs(d) < 1e-15) return null;
            var q = StartPoint.GetVectorTo(other.StartPoint);
            double t = (q.X * s.Y - q.Y * s.X) / d, u = (q.X * r.Y - q.Y * r.X) / d;
            double e = 1e-9;
            if (t < -e || t > 1 + e || u < -e || u > 1 + e) return null;
            return new[] { StartPoint + r * t };
        }
        public Point2d GetClosestPointTo(Point2d p)
        {
            var v = StartPoint.GetVectorTo(EndPoint); double l2 = v.DotProduct(v);
            double t = l2 == 0 ? 0 : Math.Max(0, Math.Min(1, StartPoint.GetVectorTo(p).DotProduct(v) / l2));
            return StartPoint + v * t;
        }
        public double GetDistanceTo(Point2d p) => GetClosestPointTo(p).GetDistanceTo(p);
        public bool IsOn(Point2d p) => GetDistanceTo(p) <= Tolerance.Global.EqualPoint;
        public bool IsOn(Point2d p, Tolerance tol) => GetDistanceTo(p) <= tol.EqualPoint;
    }
}
