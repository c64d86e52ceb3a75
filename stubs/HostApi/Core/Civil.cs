// Stand-in for the host's API: the Civil documents and the two Civil objects most parts share, alignments (lines and
// arcs, station/offset both ways) and TIN surfaces (points and breaklines, a plain Delaunay triangulation, elevations,
// samples along a line).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil
{
    public partial class PointNotOnEntityException : Autodesk.AutoCAD.Runtime.Exception
    {
        public PointNotOnEntityException() : base(ErrorStatus.InvalidInput, "Point is not on the entity.") { }
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public static partial class CivilApplication
    {
        public static CivilDocument ActiveDocument => CivilDocument.GetCivilDocument(HostApplicationServices.WorkingDatabase
            ?? Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument?.Database);
    }

    /// <summary>The Civil side of a drawing: its Civil objects are found in the drawing's model space.</summary>
    public partial class CivilDocument
    {
        static readonly System.Runtime.CompilerServices.ConditionalWeakTable<Database, CivilDocument> docs = new System.Runtime.CompilerServices.ConditionalWeakTable<Database, CivilDocument>();
        public Database Database { get; }
        CivilDocument(Database db) { Database = db; }
        public static CivilDocument GetCivilDocument(Database db) => db == null ? null : docs.GetValue(db, d => new CivilDocument(d));
        internal ObjectIdCollection IdsOf<T>() where T : DBObject => new ObjectIdCollection(Database.AllObjects.OfType<T>().Select(o => o.ObjectId).ToArray());
        public ObjectIdCollection GetAlignmentIds() => IdsOf<Alignment>();
        /// <summary>
        /// Returns every alignment, exactly as GetAlignmentIds does, whereas the real document
        /// returns only alignments that belong to no site.
        /// </summary>
        public ObjectIdCollection GetSitelessAlignmentIds() => IdsOf<Alignment>();
        public ObjectIdCollection GetSurfaceIds() => IdsOf<Surface>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>Base of the Civil objects: name, description and style.</summary>
    public abstract partial class Entity : Autodesk.AutoCAD.DatabaseServices.Entity
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public ObjectId StyleId { get; set; }
        public string StyleName
        {
            get => StyleId.IsValid ? (StyleId.GetObject(OpenMode.ForRead) as Autodesk.Civil.DatabaseServices.Styles.StyleBase)?.Name ?? "" : styleName ?? "";
            set => styleName = value;
        }
        internal string styleName;

        /// <summary>Adds a new Civil object to the drawing's model space.</summary>
        internal static ObjectId AddToModelSpace(Database db, Autodesk.AutoCAD.DatabaseServices.Entity e)
        {
            var ms = (BlockTableRecord)db.objects[db.CurrentSpaceId.h];
            var id = ms.AppendEntity(e);
            db.TransactionManager.TopTransaction?.Added(e);
            return id;
        }
    }

    public abstract partial class Feature : Entity { }

    [Serializable]
    public partial class AlignmentSegment
    {
        public bool IsArc;
        public Point2d Start, End, Center;
        public double Radius, StartAngle, Delta; // Delta > 0: counter-clockwise (turning left)
        public double Length => IsArc ? Radius * Math.Abs(Delta) : Start.GetDistanceTo(End);
        internal Point2d At(double s, out Vector2d dir)
        {
            if (!IsArc) { dir = Start.GetVectorTo(End).GetNormal(); return Start + dir * s; }
            double a = StartAngle + Math.Sign(Delta) * s / Radius;
            var r = new Vector2d(Math.Cos(a), Math.Sin(a));
            dir = Delta > 0 ? r.GetPerpendicularVector() : r.GetPerpendicularVector().Negate();
            return Center + r * Radius;
        }
        /// <summary>Distance along and offset (right positive) of a point, or false when it is beyond the segment's ends.</summary>
        internal bool Project(Point2d p, out double s, out double off)
        {
            const double tol = 1e-7;
            if (!IsArc)
            {
                var d = Start.GetVectorTo(End).GetNormal(); var v = Start.GetVectorTo(p);
                s = v.DotProduct(d); off = -(d.X * v.Y - d.Y * v.X);
                return s >= -tol && s <= Length + tol;
            }
            var c = Center.GetVectorTo(p);
            double ang = Math.Atan2(c.Y, c.X) - StartAngle;
            if (Delta > 0) { while (ang < -tol) ang += 2 * Math.PI; while (ang > 2 * Math.PI - tol) ang -= 2 * Math.PI; }
            else { ang = -ang; while (ang < -tol) ang += 2 * Math.PI; while (ang > 2 * Math.PI - tol) ang -= 2 * Math.PI; }
            s = ang * Radius; double dist = c.Length;
            off = Delta > 0 ? dist - Radius : Radius - dist;
            return ang <= Math.Abs(Delta) + tol / Radius;
        }
    }

    public partial class AlignmentEntityCollection
    {
        readonly Alignment owner;
        internal AlignmentEntityCollection(Alignment a) { owner = a; }
        public int Count => owner.segments.Count;
        Point2d Last => owner.segments.Count == 0 ? Point2d.Origin : owner.segments[owner.segments.Count - 1].End;
        public AlignmentSegment AddFixedLine(Point3d start, Point3d end)
        {
            var s = new AlignmentSegment { Start = new Point2d(start.X, start.Y), End = new Point2d(end.X, end.Y) };
            owner.segments.Add(s); return s;
        }
        public AlignmentSegment AddFixedLine(int previousEntityId, Point3d start, Point3d end) => AddFixedLine(start, end);
        /// <summary>An arc through three points.</summary>
        public AlignmentSegment AddFixedCurve(Point3d start, Point3d middle, Point3d end)
        {
            Point2d a = new Point2d(start.X, start.Y), b = new Point2d(middle.X, middle.Y), c = new Point2d(end.X, end.Y);
            double d = 2 * (a.X * (b.Y - c.Y) + b.X * (c.Y - a.Y) + c.X * (a.Y - b.Y));
            double ux = ((a.X * a.X + a.Y * a.Y) * (b.Y - c.Y) + (b.X * b.X + b.Y * b.Y) * (c.Y - a.Y) + (c.X * c.X + c.Y * c.Y) * (a.Y - b.Y)) / d;
            double uy = ((a.X * a.X + a.Y * a.Y) * (c.X - b.X) + (b.X * b.X + b.Y * b.Y) * (a.X - c.X) + (c.X * c.X + c.Y * c.Y) * (b.X - a.X)) / d;
            var ctr = new Point2d(ux, uy);
            double a0 = Math.Atan2(a.Y - uy, a.X - ux), a2 = Math.Atan2(c.Y - uy, c.X - ux);
            bool ccw = (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X) > 0;
            double delta = a2 - a0;
            if (ccw) { while (delta <= 0) delta += 2 * Math.PI; } else { while (delta >= 0) delta -= 2 * Math.PI; }
            var s = new AlignmentSegment { IsArc = true, Start = a, End = c, Center = ctr, Radius = ctr.GetDistanceTo(a), StartAngle = a0, Delta = delta };
            owner.segments.Add(s); return s;
        }
        public AlignmentSegment AddFixedCurve(int previousEntityId, Point3d start, Point3d middle, Point3d end) => AddFixedCurve(start, middle, end);
        public AlignmentSegment this[int i] => owner.segments[i];
    }

    /// <summary>A horizontal alignment: a chain of lines and arcs; station grows along it from StartingStation; offset is positive to the right.</summary>
    [RxName("AeccDbAlignment", "AECC_ALIGNMENT")]
    public partial class Alignment : Feature
    {
        internal List<AlignmentSegment> segments = new List<AlignmentSegment>();
        internal double startingStation;
        public AlignmentEntityCollection Entities => new AlignmentEntityCollection(this);
        public double StartingStation => startingStation;
        public double EndingStation => startingStation + Length;
        public double Length => segments.Sum(s => s.Length);
        public double ReferencePointStation { get => startingStation; set => startingStation = value; }
        public Point2d ReferencePoint => segments.Count == 0 ? Point2d.Origin : segments[0].Start;

        public static ObjectId Create(Database db, string name, string siteName, string layerName, string styleName, string labelSetName)
        {
            // siteName and labelSetName are ignored here; the real call places the alignment in
            // the named site and applies the named label set.
            var a = new Alignment { Name = name, Layer = string.IsNullOrEmpty(layerName) ? "0" : layerName, styleName = styleName };
            return AddToModelSpace(db, a);
        }
        public static ObjectId Create(Autodesk.Civil.ApplicationServices.CivilDocument doc, string name, ObjectId siteId, ObjectId layerId, ObjectId styleId, ObjectId labelSetId)
        {
            // siteId and labelSetId are ignored here, unlike the real call, which uses them for
            // the alignment's site and labels.
            var a = new Alignment { Name = name, StyleId = styleId };
            var id = AddToModelSpace(doc.Database, a);
            if (layerId.IsValid) a.LayerId = layerId;
            return id;
        }

        /// <summary>Station and offset (right positive) of a point; throws PointNotOnEntityException when no segment lies abeam of it.</summary>
        public void StationOffset(double easting, double northing, ref double station, ref double offset)
        {
            var p = new Point2d(easting, northing); double along = 0, best = double.MaxValue; bool found = false;
            foreach (var s in segments)
            {
                if (s.Project(p, out var d, out var o) && Math.Abs(o) < Math.Abs(best))
                { best = o; station = startingStation + along + Math.Max(0, Math.Min(s.Length, d)); found = true; }
                along += s.Length;
            }
            if (!found) throw new PointNotOnEntityException();
            offset = best;
        }

        /// <summary>The point at a station and offset (right positive).</summary>
        public void PointLocation(double station, double offset, ref double easting, ref double northing)
        {
            var p = PointAt(station, offset, out _);
            easting = p.X; northing = p.Y;
        }
        public void PointLocation(double station, double offset, double tolerance, ref double easting, ref double northing, ref double bearing)
        {
            var p = PointAt(station, offset, out var dir);
            easting = p.X; northing = p.Y; bearing = (Math.Atan2(dir.X, dir.Y) + 2 * Math.PI) % (2 * Math.PI);   // north azimuth, clockwise
        }

        internal Point2d PointAt(double station, double offset, out Vector2d dir)
        {
            double s = station - startingStation;
            if (segments.Count == 0 || s < -1e-6 || s > Length + 1e-6) throw new PointNotOnEntityException();
            foreach (var seg in segments)
            {
                if (s <= seg.Length + 1e-9 || seg == segments[segments.Count - 1])
                {
                    var p = seg.At(Math.Min(s, seg.Length), out dir);
                    var right = new Vector2d(dir.Y, -dir.X);
                    return p + right * offset;
                }
                s -= seg.Length;
            }
            throw new PointNotOnEntityException();
        }

        /// <summary>Direction (radians from the X axis) of the alignment at a station.</summary>
        public double DirectionAtStation(double station) { PointAt(station, 0, out var d); return d.Angle; }

        internal override IEnumerable<Point3d> Outline()
        {
            if (segments.Count == 0) yield break;
            double len = Length; int n = Math.Max(2, Math.Min(400, (int)(len / 1.0)));
            for (int i = 0; i <= n; i++) { var p = PointAt(startingStation + len * i / n, 0, out _); yield return new Point3d(p.X, p.Y, 0); }
        }
    }

    [Serializable]
    public partial class SurfaceBreakline
    {
        public Point3d[] Vertices = new Point3d[0];
        public string Description = "";
        public bool IsClosed;
    }

    public partial class SurfaceOperationAddBreakline
    {
        internal SurfaceOperationAddBreakline() { }
    }

    /// <summary>The breaklines of a TIN surface.</summary>
    public partial class SurfaceDefinitionBreaklines
    {
        readonly TinSurface owner;
        internal SurfaceDefinitionBreaklines(TinSurface s) { owner = s; }
        public int Count => owner.breaklines.Count;
        public SurfaceBreakline this[int i] => owner.breaklines[i];
        public SurfaceOperationAddBreakline AddStandardBreaklines(Point3dCollection points, double midOrdinateDistance, double maximumDistance, double weedingDistance, double weedingAngle)
        {
            // The mid-ordinate, maximum, weeding distance and weeding angle arguments are ignored,
            // and the points become one breakline exactly as given, whereas the real operation
            // uses them to add and weed vertices.
            owner.breaklines.Add(new SurfaceBreakline { Vertices = points.ToArray() });
            owner.Invalidate();
            return new SurfaceOperationAddBreakline();
        }
        public SurfaceOperationAddBreakline AddStandardBreaklines(ObjectIdCollection entities, double midOrdinateDistance, double maximumDistance, double weedingDistance, double weedingAngle)
        {
            // The same distance and angle arguments are ignored here.
            foreach (ObjectId id in entities)
                if (id.GetObject(OpenMode.ForRead) is Curve c)
                    owner.breaklines.Add(new SurfaceBreakline { Vertices = c.Pts.ToArray(), IsClosed = c.Closed });
            owner.Invalidate();
            return new SurfaceOperationAddBreakline();
        }
        public void RemoveAt(int index) { owner.breaklines.RemoveAt(index); owner.Invalidate(); }
        public void Clear() { owner.breaklines.Clear(); owner.Invalidate(); }
    }

    public abstract partial class Surface : Feature
    {
        public virtual double FindElevationAtXY(double x, double y) => throw new PointNotOnEntityException();
        /// <summary>
        /// Only TinSurface overrides this and FindElevationAtXY, so any other surface gives no
        /// samples and no elevations in this stub, unlike the real host.
        /// </summary>
        public virtual Point3dCollection SampleElevations(Point3d startPoint, Point3d endPoint) => new Point3dCollection();
        public virtual void Rebuild() { }
        public bool IsOutOfDate { get; internal set; }
        /// <summary>
        /// Both are always false here, whatever the surface.
        /// </summary>
        public bool IsSnapshotted => false;
        public bool IsVolumeSurface => false;
    }

    /// <summary>A TIN surface: points and breaklines (their vertices join the points), triangulated by plain Delaunay.</summary>
    [RxName("AeccDbSurfaceTin", "AECC_TIN_SURFACE")]
    public partial class TinSurface : Surface
    {
        internal List<Point3d> points = new List<Point3d>();
        internal List<SurfaceBreakline> breaklines = new List<SurfaceBreakline>();
        [NonSerialized] List<Point3d[]> triangles;

        public static ObjectId Create(Database database, string surfaceName)
        {
            var s = new TinSurface { Name = surfaceName };
            return AddToModelSpace(database, s);
        }
        public static ObjectId Create(string surfaceName, ObjectId styleId)
        {
            var s = new TinSurface { Name = surfaceName, StyleId = styleId };
            return AddToModelSpace(HostApplicationServices.WorkingDatabase, s);
        }

        public SurfaceDefinitionBreaklines BreaklinesDefinition => new SurfaceDefinitionBreaklines(this);
        public void AddVertex(Point3d p) { points.Add(p); Invalidate(); }
        public void AddVertices(Point3dCollection pts) { points.AddRange(pts); Invalidate(); }
        public void DeleteVertices() { points.Clear(); Invalidate(); }
        internal void Invalidate() { triangles = null; IsOutOfDate = true; }
        public override void Rebuild() { triangles = null; IsOutOfDate = false; }

        /// <summary>All the surface's points: its own and its breaklines' vertices, without repeats.</summary>
        internal List<Point3d> AllPoints()
        {
            var all = new List<Point3d>();
            // Breakline vertices simply join the point set, so a breakline does not force triangle
            // edges as it does in a real TIN surface, and a triangle may cross it.
            foreach (var p in points.Concat(breaklines.SelectMany(b => b.Vertices)))
                if (!all.Any(q => Math.Abs(q.X - p.X) < 1e-9 && Math.Abs(q.Y - p.Y) < 1e-9)) all.Add(p);
            return all;
        }

        /// <summary>The triangles of the surface (each three points, counter-clockwise).</summary>
        internal List<Point3d[]> Triangles => triangles ?? (triangles = Triangulate(AllPoints()));

        static List<Point3d[]> Triangulate(List<Point3d> pts)
        {
            var result = new List<Point3d[]>();
            if (pts.Count < 3) return result;
            double minX = pts.Min(p => p.X), minY = pts.Min(p => p.Y), maxX = pts.Max(p => p.X), maxY = pts.Max(p => p.Y);
            double d = Math.Max(maxX - minX, maxY - minY) * 20 + 1, mx = (minX + maxX) / 2, my = (minY + maxY) / 2;
            var v = new List<Point3d>(pts) { new Point3d(mx - d, my - d, 0), new Point3d(mx + d, my - d, 0), new Point3d(mx, my + d, 0) };
            int n = pts.Count;
            var tris = new List<int[]> { new[] { n, n + 1, n + 2 } };
            for (int i = 0; i < n; i++)
            {
                var bad = tris.Where(t => InCircle(v[t[0]], v[t[1]], v[t[2]], v[i])).ToList();
                var edges = new List<(int, int)>();
                foreach (var t in bad)
                    for (int k = 0; k < 3; k++)
                    {
                        var e = (t[k], t[(k + 1) % 3]);
                        int idx = edges.FindIndex(x => x.Item1 == e.Item2 && x.Item2 == e.Item1);
                        if (idx >= 0) edges.RemoveAt(idx); else edges.Add(e);
                    }
                tris.RemoveAll(bad.Contains);
                foreach (var (a, b) in edges) tris.Add(new[] { a, b, i });
            }
            foreach (var t in tris)
                if (t.All(i => i < n) && Math.Abs(Cross(v[t[0]], v[t[1]], v[t[2]])) > 1e-12) result.Add(new[] { v[t[0]], v[t[1]], v[t[2]] });
            return result;
        }
        static double Cross(Point3d a, Point3d b, Point3d c) => (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X);
        static bool InCircle(Point3d a, Point3d b, Point3d c, Point3d p)
        {
            if (Cross(a, b, c) < 0) { var t = b; b = c; c = t; }
            double ax = a.X - p.X, ay = a.Y - p.Y, bx = b.X - p.X, by = b.Y - p.Y, cx = c.X - p.X, cy = c.Y - p.Y;
            return (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay) > 1e-12;
        }

        /// <summary>Elevation at a point, from the plane of the triangle under it; throws PointNotOnEntityException outside the surface.</summary>
        public override double FindElevationAtXY(double x, double y)
        {
            foreach (var t in Triangles)
            {
                double den = Cross(t[0], t[1], t[2]);
                double l1 = Cross(new Point3d(x, y, 0), t[1], t[2]) / den, l2 = Cross(t[0], new Point3d(x, y, 0), t[2]) / den, l3 = 1 - l1 - l2;
                if (l1 >= -1e-9 && l2 >= -1e-9 && l3 >= -1e-9) return l1 * t[0].Z + l2 * t[1].Z + l3 * t[2].Z;
            }
            throw new PointNotOnEntityException();
        }

        /// <summary>The surface points along a line: where it crosses triangle edges and its ends, ordered from the start.</summary>
        public override Point3dCollection SampleElevations(Point3d startPoint, Point3d endPoint)
        {
            var a = new Point2d(startPoint.X, startPoint.Y); var b = new Point2d(endPoint.X, endPoint.Y);
            var seg = new LineSegment2d(a, b);
            var ts = new List<double> { 0, 1 };
            foreach (var t in Triangles)
                for (int k = 0; k < 3; k++)
                {
                    var x = seg.IntersectWith(new LineSegment2d(new Point2d(t[k].X, t[k].Y), new Point2d(t[(k + 1) % 3].X, t[(k + 1) % 3].Y)));
                    if (x != null) ts.Add(seg.Length == 0 ? 0 : a.GetDistanceTo(x[0]) / seg.Length);
                }
            var result = new Point3dCollection();
            foreach (var t in ts.OrderBy(x => x))
            {
                var p = a + a.GetVectorTo(b) * t;
                if (result.Count > 0 && new Point2d(result[result.Count - 1].X, result[result.Count - 1].Y).GetDistanceTo(p) < 1e-9) continue;
                try { result.Add(new Point3d(p.X, p.Y, FindElevationAtXY(p.X, p.Y))); } catch (PointNotOnEntityException) { }
            }
            return result;
        }

        internal override IEnumerable<Point3d> Outline() => AllPoints();
    }
}
