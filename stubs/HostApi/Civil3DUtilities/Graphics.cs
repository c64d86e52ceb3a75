// Stand-in for the host's API: drawable overrules and the display they draw into. The stand-in's display is a record:
// Display.Regen runs the enabled DrawableOverrules over the model space entities and keeps what their ViewportDraw
// draws (in-memory MText and polylines); nothing is rendered. Also the curve geometry the overrule reads (circular
// arcs, polyline segments, projections).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public partial class WorldDraw
    {
        public ViewportGeometry Geometry { get; } = new ViewportGeometry();
        public bool RegenAbort => false;
    }

    public partial class Viewport
    {
        /// <summary>The viewport number (the CVPORT value of the viewport drawn into).</summary>
        public int AcadWindowId { get; internal set; } = 2;
        public Matrix3d EyeToWorldTransform { get; internal set; } = Matrix3d.Identity;
    }

    public partial class ViewportDraw
    {
        /// <summary>The entities drawn into this viewport by ViewportDraw calls.</summary>
        public List<Entity> Drawn { get; } = new List<Entity>();
    }

    /// <summary>An entity seen as a drawable (what the display hands to overrules).</summary>
    public partial class EntityDrawable : Drawable
    {
        public Entity Entity { get; }
        public EntityDrawable(Entity e) { Entity = e; }
        public override RXClass GetRXClass() => Entity.GetRXClass();
    }

    public abstract partial class Drawable
    {
        /// <summary>Draws the object into the viewport: the stand-in records it.</summary>
        public virtual void ViewportDraw(ViewportDraw vd) { if (this is EntityDrawable e) vd.Drawn.Add(e.Entity); }
        public virtual bool WorldDraw(WorldDraw wd) => false;
        public static explicit operator Drawable(Entity e) => new EntityDrawable(e);
        static T As<T>(Drawable d) where T : Entity => (d as EntityDrawable)?.Entity as T ?? throw new InvalidCastException("Unable to cast " + d?.GetRXClass()?.Name + " to " + typeof(T).Name);
        public static explicit operator Polyline(Drawable d) => As<Polyline>(d);
        public static explicit operator Polyline3d(Drawable d) => As<Polyline3d>(d);
        public static explicit operator Autodesk.Civil.DatabaseServices.SurveyFigure(Drawable d) => As<Autodesk.Civil.DatabaseServices.SurveyFigure>(d);
        public static explicit operator Autodesk.Civil.DatabaseServices.FeatureLine(Drawable d) => As<Autodesk.Civil.DatabaseServices.FeatureLine>(d);
    }

    public partial class DrawableOverrule : Overrule
    {
        public virtual bool WorldDraw(Drawable drawable, WorldDraw wd) => drawable.WorldDraw(wd);
        public virtual void ViewportDraw(Drawable drawable, ViewportDraw vd) => drawable.ViewportDraw(vd);
    }

    /// <summary>The stand-in's display of the active drawing: what the last regeneration drew through the overrules.</summary>
    public static partial class Display
    {
        public static ViewportDraw Last { get; private set; } = new ViewportDraw();
        /// <summary>In the host a survey figure is a feature line: an overrule of feature lines applies to figures too.</summary>
        static readonly Dictionary<Type, Type> hostParent = new Dictionary<Type, Type> { [typeof(Autodesk.Civil.DatabaseServices.SurveyFigure)] = typeof(Autodesk.Civil.DatabaseServices.FeatureLine) };
        static bool Applies(RXClass target, Type t) => target.ManagedType.IsAssignableFrom(t) || (hostParent.TryGetValue(t, out var p) && target.ManagedType.IsAssignableFrom(p));

        /// <summary>Regenerates the model: each entity goes through the enabled drawable overrules of its class (world draw, then viewport draw in the current viewport).</summary>
        public static ViewportDraw Regen()
        {
            var vd = new ViewportDraw();
            vd.Viewport.AcadWindowId = Convert.ToInt32(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("CVPORT"));
            var doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
            if (doc != null && Overrule.Overruling)
                foreach (var e in doc.Editor.ModelSpaceEntities().ToList())
                    foreach (var o in Overrule.Added.Where(a => a.Value is DrawableOverrule && Applies(a.Key, e.GetType())).Select(a => (DrawableOverrule)a.Value).Distinct())
                    {
                        var d = new EntityDrawable(e);
                        if (!o.WorldDraw(d, new WorldDraw())) o.ViewportDraw(d, vd);
                    }
            Last = vd;
            return vd;
        }

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            // the host's REGEN redraws the model, overrules included, and tells what they drew
            HostRunner.BuiltIns["REGEN"] = HostRunner.BuiltIns["REGENALL"] = () =>
            {
                var vd = Regen();
                Console.WriteLine("Regenerating model.");
                foreach (var m in vd.Drawn.OfType<MText>()) Console.WriteLine("  [MText] " + m.Contents.Replace("\n", "\\P"));
            };
        }
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    public partial class Plane
    {
        public Plane(Point3d origin, Vector3d uAxis, Vector3d vAxis) : this(origin, uAxis.CrossProduct(vAxis)) { }
    }

    public partial struct Vector2d
    {
        public Vector2d DivideBy(double d) => this / d;
    }

    public partial struct Vector3d
    {
        /// <summary>The angle of the vector projected on the plane, from the X axis (about the plane's normal, for the XY plane).</summary>
        public double AngleOnPlane(Plane plane) { var a = Math.Atan2(Y, X); return a < 0 ? a + 2 * Math.PI : a; }
    }

    /// <summary>A circular arc in the plane: centre, radius, start and end angles (counter-clockwise from start to end unless clockwise); the parameter is the angle.</summary>
    public partial class CircularArc2d
    {
        public Point2d Center { get; private set; }
        public double Radius { get; private set; }
        public double StartAngle { get; private set; }
        public double EndAngle { get; private set; }
        public bool IsClockWise { get; private set; }
        public CircularArc2d() { }
        /// <summary>The arc through three points.</summary>
        public CircularArc2d(Point2d a, Point2d b, Point2d c)
        {
            double d = 2 * (a.X * (b.Y - c.Y) + b.X * (c.Y - a.Y) + c.X * (a.Y - b.Y));
            if (Math.Abs(d) < 1e-12) throw new ArgumentException("The points are on one line.");
            double ux = ((a.X * a.X + a.Y * a.Y) * (b.Y - c.Y) + (b.X * b.X + b.Y * b.Y) * (c.Y - a.Y) + (c.X * c.X + c.Y * c.Y) * (a.Y - b.Y)) / d;
            double uy = ((a.X * a.X + a.Y * a.Y) * (c.X - b.X) + (b.X * b.X + b.Y * b.Y) * (a.X - c.X) + (c.X * c.X + c.Y * c.Y) * (b.X - a.X)) / d;
            Set(new Point2d(ux, uy), a, c, d < 0);
        }
        void Set(Point2d center, Point2d start, Point2d end, bool clockwise)
        {
            Center = center; Radius = center.GetDistanceTo(start); IsClockWise = clockwise;
            // the arc runs counter-clockwise from StartAngle to EndAngle, from the start point (or from the end point when clockwise)
            var from = clockwise ? end : start; var to = clockwise ? start : end;
            StartAngle = Math.Atan2(from.Y - center.Y, from.X - center.X);
            EndAngle = Math.Atan2(to.Y - center.Y, to.X - center.X);
            while (EndAngle <= StartAngle) EndAngle += 2 * Math.PI;
        }
        /// <summary>The arc of a polyline segment of this bulge.</summary>
        internal static CircularArc2d FromBulge(Point2d start, Point2d end, double bulge)
        {
            double theta = 4 * Math.Atan(bulge), chord = start.GetDistanceTo(end), r = chord / (2 * Math.Sin(Math.Abs(theta) / 2));
            var mid = new Point2d((start.X + end.X) / 2, (start.Y + end.Y) / 2);
            var n = start.GetVectorTo(end).GetNormal().GetPerpendicularVector();
            double h = Math.Sqrt(Math.Max(0, r * r - chord * chord / 4)) * (Math.Abs(theta) > Math.PI ? -1 : 1);
            var c = mid + n * (bulge > 0 ? h : -h);
            var a = new CircularArc2d(); a.Set(c, start, end, bulge < 0); return a;
        }
        Point2d At(double angle) => Center + new Vector2d(Math.Cos(angle), Math.Sin(angle)) * Radius;
        public Point2d StartPoint => IsClockWise ? At(EndAngle) : At(StartAngle);
        public Point2d EndPoint => IsClockWise ? At(StartAngle) : At(EndAngle);
        public double GetParameterOf(Point2d p)
        {
            double a = Math.Atan2(p.Y - Center.Y, p.X - Center.X);
            while (a < StartAngle - 1e-9) a += 2 * Math.PI;
            while (a > StartAngle + 2 * Math.PI - 1e-9) a -= 2 * Math.PI;
            return a;
        }
        public Point2d EvaluatePoint(double param) => At(param);
        public double GetLength(double fromParameter, double toParameter) => Math.Abs(toParameter - fromParameter) * Radius;
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum SegmentType { Line = 0, Arc = 1, Coincident = 2, Point = 3, Empty = 4 }

    public partial class Polyline
    {
        public SegmentType GetSegmentType(int index)
        {
            if (index >= vertices.Count - (closed ? 0 : 1)) return vertices.Count == 1 ? SegmentType.Point : SegmentType.Empty;
            if (vertices[index] == vertices[(index + 1) % vertices.Count]) return SegmentType.Coincident;
            return bulges[index] == 0 ? SegmentType.Line : SegmentType.Arc;
        }
        public CircularArc2d GetArcSegment2dAt(int index) => CircularArc2d.FromBulge(vertices[index], vertices[(index + 1) % vertices.Count], bulges[index]);
        /// <summary>Takes the vertices of a polyline or 3D polyline (at their X and Y).</summary>
        public void ConvertFrom(Entity entity, bool transferId)
        {
            vertices.Clear(); bulges.Clear();
            foreach (var p in ((Curve)entity).Pts) { vertices.Add(new Point2d(p.X, p.Y)); bulges.Add(0); }
            if (entity is Polyline pl) { bulges.Clear(); bulges.AddRange(pl.bulges); Elevation = pl.Elevation; }
            closed = ((Curve)entity).Closed;
        }
    }

    public abstract partial class Curve
    {
        /// <summary>Whether all the curve's points lie in one plane.</summary>
        public bool IsPlanar
        {
            get
            {
                var p = Pts; if (p.Count < 4) return true;
                Vector3d n = new Vector3d();
                for (int i = 1; i < p.Count - 1 && n.Length < 1e-12; i++) n = (p[i] - p[0]).CrossProduct(p[i + 1] - p[0]);
                return n.Length < 1e-12 || p.All(q => Math.Abs((q - p[0]).DotProduct(n.GetNormal())) < 1e-9);
            }
        }
        /// <summary>The curve projected straight onto a plane (the XY plane here): a 3D polyline at Z 0.</summary>
        public Curve GetOrthoProjectedCurve(Plane plane) => new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(Pts.Select(q => new Point3d(q.X, q.Y, 0)).ToArray()), Closed);
    }

    public partial class MText
    {
        /// <summary>The width of the longest line, at 0.6 of the height per character, with formatting codes left out.</summary>
        public double ActualWidth
        {
            get
            {
                var plain = System.Text.RegularExpressions.Regex.Replace(Contents ?? "", @"\\[A-Za-z][^;\\]*;|[{}]", "");
                return plain.Split('\n').Max(l => l.Length) * TextHeight * 0.6;
            }
        }
    }
}
