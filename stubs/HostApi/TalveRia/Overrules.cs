// Stand-in for the host's API: overrules (registered and kept; the stand-in draws and snaps nothing itself), glyphs
// and viewport drawing, 2D lines and rays, survey figures and the document activation event.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.Runtime
{
    public partial class Overrule : RXObject
    {
        /// <summary>The overrules added, by the runtime class they apply to.</summary>
        public static readonly List<KeyValuePair<RXClass, Overrule>> Added = new List<KeyValuePair<RXClass, Overrule>>();
        public static bool Overruling { get; set; }
        public static void AddOverrule(RXClass targetClass, Overrule overrule, bool addAtHead)
        {
            if (addAtHead) Added.Insert(0, new KeyValuePair<RXClass, Overrule>(targetClass, overrule));
            else Added.Add(new KeyValuePair<RXClass, Overrule>(targetClass, overrule));
        }
        public static void RemoveOverrule(RXClass targetClass, Overrule overrule) => Added.RemoveAll(p => p.Key == targetClass && p.Value == overrule);
        public void SetXDataFilter(string appName) { XDataFilter = appName; }
        public string XDataFilter { get; private set; }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    [Flags]
    public enum ObjectSnapModes { ModeEnd = 1, ModeMid = 2, ModeCenter = 4, ModeNode = 8, ModeQuad = 16, ModeIntersection = 32, ModeIns = 64, ModePerpendicular = 128, ModeTangent = 256, ModeNear = 512, ModeApparentIntersection = 2048, ModePar = 4096, ModeStart = 8192 }
    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3 }

    public partial struct FullSubentityPath { }

    public partial class OsnapOverrule : Autodesk.AutoCAD.Runtime.Overrule
    {
        /// <summary>
        /// Both base methods add no snap points, while AutoCAD's base overrule passes the call on
        /// to the entity's own snapping.
        /// </summary>
        public virtual void GetObjectSnapPoints(Entity entity, ObjectSnapModes snapMode, IntPtr gsSelectionMark, Point3d pickPoint, Point3d lastPoint, Matrix3d viewTransform, Point3dCollection snapPoints, IntegerCollection geometryIds) { }
        public virtual void GetObjectSnapPoints(Entity entity, ObjectSnapModes snapMode, IntPtr gsSelectionMark, Point3d pickPoint, Point3d lastPoint, Matrix3d viewTransform, Point3dCollection snapPoints, IntegerCollection geometryIds, Matrix3d insertionMat) { }
        public virtual bool IsContentSnappable(Entity entity) => true;
    }

    public partial class GeometryOverrule : Autodesk.AutoCAD.Runtime.Overrule
    {
        public virtual void IntersectWith(Entity entity, Entity entityPointer, Intersect intersectType, Plane projectionPlane, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker) { }
        /// <summary>
        /// Both base methods find no points, while AutoCAD's base overrule passes the call on to
        /// the entity's own intersection code.
        /// </summary>
        public virtual void IntersectWith(Entity entity, Entity entityPointer, Intersect intersectType, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker) { }
    }

    public partial class HighlightOverrule : Autodesk.AutoCAD.Runtime.Overrule
    {
        public virtual void Highlight(Entity entity, FullSubentityPath subId, bool highlightAll) { }
        public virtual void Unhighlight(Entity entity, FullSubentityPath subId, bool highlightAll) { }
    }

    public partial class CustomObjectSnapMode
    {
        public static int GlyphSize { get; set; } = 6;
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract partial class Glyph : Drawable
    {
        public virtual void SetLocation(Point3d point) { }
        protected virtual void SubViewportDraw(ViewportDraw vd) { }
    }

    public partial class Viewport
    {
        /// <summary>
        /// Always one pixel per unit, while AutoCAD's value depends on the viewport's zoom.
        /// </summary>
        public Point2d GetNumPixelsInUnitSquare(Point3d point) => new Point2d(1, 1);
    }
    public partial class SubEntityTraits { public short Color { get; set; } }
    public partial class ViewportGeometry
    {
        public readonly List<Point3d[]> Lines = new List<Point3d[]>();
        public bool WorldLine(Point3d startPoint, Point3d endPoint) { Lines.Add(new[] { startPoint, endPoint }); return true; }
    }
    public partial class ViewportDraw
    {
        public Viewport Viewport { get; } = new Viewport();
        public SubEntityTraits SubEntityTraits { get; } = new SubEntityTraits();
        public ViewportGeometry Geometry { get; } = new ViewportGeometry();
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>An unbounded 2D line (Line2d) or a half line (Ray2d): a point and a direction.</summary>
    public abstract partial class LinearEntity2d
    {
        public Point2d StartPoint { get; protected set; }
        public Vector2d Direction { get; protected set; }
        protected LinearEntity2d(Point2d p, Vector2d dir) { StartPoint = p; Direction = dir.GetNormal(); }
        internal abstract bool OnEntity(double t);
    }
    public partial class Line2d : LinearEntity2d
    {
        public Line2d(Point2d point1, Point2d point2) : base(point1, point1.GetVectorTo(point2)) { }
        public Line2d(Point2d point, Vector2d direction) : base(point, direction) { }
        internal override bool OnEntity(double t) => true;
    }
    public partial class Ray2d : LinearEntity2d
    {
        public Ray2d(Point2d point1, Point2d point2) : base(point1, point1.GetVectorTo(point2)) { }
        public Ray2d(Point2d point, Vector2d direction) : base(point, direction) { }
        internal override bool OnEntity(double t) => t >= -1e-9;
    }

    public partial class LineSegment2d
    {
        /// <summary>The crossing point with a line or ray (none, or one).</summary>
        public Point2d[] IntersectWith(LinearEntity2d other, Tolerance tol)
        {
            // The tolerance argument is ignored; fixed limits of 1e-15 for parallel lines and 1e-9
            // for the segment's ends are used instead.
            var r = StartPoint.GetVectorTo(EndPoint); var s = other.Direction;
            double d = r.X * s.Y - r.Y * s.X;
            if (Math.Abs(d) < 1e-15) return null;
            var q = StartPoint.GetVectorTo(other.StartPoint);
            double t = (q.X * s.Y - q.Y * s.X) / d, u = (q.X * r.Y - q.Y * r.X) / d;
            if (t < -1e-9 || t > 1 + 1e-9 || !other.OnEntity(u)) return null;
            return new[] { StartPoint + r * t };
        }
        public Point2d[] IntersectWith(LinearEntity2d other) => IntersectWith(other, Tolerance.Global);
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>A survey figure: a 3D line through its points.</summary>
    [Autodesk.AutoCAD.Runtime.RxName("AeccDbSvFigure", "AECC_SVFIGURE")]
    public partial class SurveyFigure : Feature
    {
        internal List<Point3d> points = new List<Point3d>();
        public Point3dCollection GetPoints() => new Point3dCollection(points.ToArray());
        public void SetPoints(Point3dCollection pts) { points = pts.ToList(); }
        internal override IEnumerable<Point3d> Outline() => points;
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class DocumentActivationChangedEventArgs : EventArgs
    {
        public bool NewValue { get; }
        public DocumentActivationChangedEventArgs(bool value) { NewValue = value; }
    }
    public delegate void DocumentActivationChangedEventHandler(object sender, DocumentActivationChangedEventArgs e);
    public partial class DocumentCollection
    {
        public event DocumentActivationChangedEventHandler DocumentActivationChanged;
    }
}
