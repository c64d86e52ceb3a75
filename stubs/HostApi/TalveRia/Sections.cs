// Stand-in for the host's API: sample line groups, sample lines, sections sampled from TIN surfaces along the sample
// lines, section view groups and section views (station/offset/elevation <-> drawing XY), section styles.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.DatabaseServices.Styles;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        /// <summary>The sample line groups made along this alignment.</summary>
        public ObjectIdCollection GetSampleLineGroupIds() => new ObjectIdCollection(db == null ? new ObjectId[0]
            : db.AllObjects.OfType<SampleLineGroup>().Where(g => g.alignmentId == ObjectId).Select(g => g.ObjectId).ToArray());
    }

    public partial class SurfaceBreakline
    {
        /// <summary>The drawing entities (3D polylines) the breakline was made from; their vertices are read again on rebuild.</summary>
        public ObjectId[] EntityIds = new ObjectId[0];
    }

    [Serializable]
    public partial class SurfaceBoundaryData
    {
        public string Name = "";
        public int Type;
        public ObjectId EntityId;
        public Point3d[] Vertices = new Point3d[0];
    }

    public partial class TinSurface
    {
        internal List<SurfaceBoundaryData> boundaries = new List<SurfaceBoundaryData>();
        internal Autodesk.AECC.Interop.Land.AeccTinDefinitionProperties definition;
        /// <summary>Takes each breakline's vertices again from its entities (the stand-in's rebuild of breaklines).</summary>
        internal void RefreshBreaklines()
        {
            foreach (var b in breaklines)
            {
                var pts = new List<Point3d>();
                foreach (var id in b.EntityIds ?? new ObjectId[0])
                    if (db != null && db.objects.TryGetValue(id.h, out var o) && !o.IsErased && o is Curve c) pts.AddRange(c.Pts);
                if (pts.Count > 0) b.Vertices = pts.ToArray();
            }
            Invalidate();
        }
    }

    /// <summary>A surface sampled by a sample line group: sections are made for it when Sample is on.</summary>
    [Serializable]
    public partial class SectionSourceData
    {
        public ObjectId SourceId;
        public bool IsSampled = true;
        public ObjectId StyleId;
    }

    [Serializable]
    public partial class SectionViewGroupData
    {
        public string Name = "";
        public List<ObjectId> ViewIds = new List<ObjectId>();
    }

    /// <summary>Sample lines along an alignment, the surfaces they sample, and their section view groups.</summary>
    [RxName("AeccDbSampleLineGroup", "AECC_SAMPLELINE_GROUP")]
    public partial class SampleLineGroup : Feature
    {
        internal ObjectId alignmentId;
        internal List<SectionSourceData> sources = new List<SectionSourceData>();
        internal List<SectionViewGroupData> viewGroups = new List<SectionViewGroupData>();
        public ObjectId ParentAlignmentId => alignmentId;

        public static ObjectId Create(string groupName, ObjectId alignmentId)
        {
            var g = new SampleLineGroup { Name = groupName, alignmentId = alignmentId };
            return AddToModelSpace(alignmentId.Database, g);
        }
        public ObjectIdCollection GetSampleLineIds() => new ObjectIdCollection(SampleLines.Select(s => s.ObjectId).ToArray());
        internal List<SampleLine> SampleLines => db == null ? new List<SampleLine>()
            : db.AllObjects.OfType<SampleLine>().Where(s => s.groupId == ObjectId).OrderBy(s => s.Station).ToList();
        public SectionViewGroupCollection SectionViewGroups => new SectionViewGroupCollection(this);
        internal SampleLineGroup Touch() { db?.TransactionManager.TopTransaction?.Touch(this); return this; }

        /// <summary>Adds a sampled surface (at the end); CreateSectionsAtSampleLines makes its sections.</summary>
        internal SectionSourceData AddSource(ObjectId surfaceId, ObjectId styleId)
        {
            Touch();
            var s = new SectionSourceData { SourceId = surfaceId, StyleId = styleId };
            sources.Add(s);
            return s;
        }

        /// <summary>Makes the missing sections of every sampled surface at every sample line.</summary>
        public void CreateSectionsAtSampleLines()
        {
            foreach (var sl in SampleLines)
                foreach (var src in sources.Where(x => x.IsSampled && x.SourceId.IsValid && !x.SourceId.IsErased))
                    if (!sl.Sections.Any(x => x.surfaceId == src.SourceId))
                    {
                        var sec = new Section { Name = sl.Name + " - " + ((Entity)db.objects[src.SourceId.h]).Name, surfaceId = src.SourceId, sampleLineId = sl.ObjectId, StyleId = src.StyleId };
                        AddToModelSpace(db, sec);
                    }
        }

        /// <summary>Drops the sections of a surface that is no longer sampled.</summary>
        internal void RemoveSectionsOf(ObjectId surfaceId)
        {
            foreach (var sl in SampleLines) foreach (var s in sl.Sections.Where(x => x.surfaceId == surfaceId)) s.Erase();
        }
    }

    public partial class SectionViewGroupCollection : IEnumerable
    {
        readonly SampleLineGroup g;
        internal SectionViewGroupCollection(SampleLineGroup g) { this.g = g; }
        public int Count => g.viewGroups.Count;
        public SectionViewGroup this[int i] => new SectionViewGroup(g, g.viewGroups[i]);
        public IEnumerator GetEnumerator() => g.viewGroups.Select(v => new SectionViewGroup(g, v)).ToList().GetEnumerator();
        /// <summary>Places one section view per sample line in a row from the point, spaced by the views' widths.</summary>
        public SectionViewGroup Add(Point3d location, double offsetLeft, double offsetRight, double elevationMin, double elevationMax, string name)
        {
            g.Touch();
            var data = new SectionViewGroupData { Name = name ?? ("Section View Group - (" + (g.viewGroups.Count + 1) + ")") };
            double x = location.X;
            foreach (var sl in g.SampleLines)
            {
                var sv = new SectionView { Name = "Section View - " + sl.Name, sampleLineId = sl.ObjectId, location = new Point3d(x, location.Y, 0), offsetMin = -offsetLeft, offsetMax = offsetRight, elevationMin = elevationMin, elevationMax = elevationMax };
                data.ViewIds.Add(Entity.AddToModelSpace(g.Database, sv));
                x += offsetLeft + offsetRight + 10;
            }
            g.viewGroups.Add(data);
            return new SectionViewGroup(g, data);
        }
    }

    public partial class SectionViewGroup
    {
        readonly SampleLineGroup g; readonly SectionViewGroupData d;
        internal SectionViewGroup(SampleLineGroup g, SectionViewGroupData d) { this.g = g; this.d = d; }
        public string Name { get => d.Name; set => d.Name = value; }
        public ObjectIdCollection GetSectionViewIds() => new ObjectIdCollection(d.ViewIds.Where(i => i.IsValid && !i.IsErased).ToArray());
    }

    /// <summary>A sample line: a polyline across the alignment at a station (left to right).</summary>
    [RxName("AeccDbSampleLine", "AECC_SAMPLE_LINE")]
    public partial class SampleLine : Feature
    {
        internal ObjectId groupId;
        internal double station;
        internal List<Point3d> vertices = new List<Point3d>();
        public double Station => station;
        public ObjectId GroupId => groupId;
        public int Number { get; set; }

        /// <summary>A sample line of the group at a station, from left offset to right offset.</summary>
        public static ObjectId Create(string name, ObjectId groupId, double station, double leftOffset, double rightOffset)
        {
            var g = (SampleLineGroup)groupId.Database.objects[groupId.h];
            var a = (Alignment)groupId.Database.objects[g.alignmentId.h];
            double lx = 0, ly = 0, rx = 0, ry = 0;
            a.PointLocation(station, -Math.Abs(leftOffset), ref lx, ref ly);
            a.PointLocation(station, Math.Abs(rightOffset), ref rx, ref ry);
            var s = new SampleLine { Name = name, groupId = groupId, station = station };
            s.vertices.Add(new Point3d(lx, ly, 0)); s.vertices.Add(new Point3d(rx, ry, 0));
            return AddToModelSpace(groupId.Database, s);
        }
        internal SampleLineGroup Group => db != null && db.objects.TryGetValue(groupId.h, out var o) ? o as SampleLineGroup : null;
        internal Alignment Alignment => Group != null && db.objects.TryGetValue(Group.alignmentId.h, out var o) ? o as Alignment : null;
        internal List<Section> Sections => db == null ? new List<Section>() : db.AllObjects.OfType<Section>().Where(x => x.sampleLineId == ObjectId).ToList();
        internal List<SectionView> SectionViews => db == null ? new List<SectionView>() : db.AllObjects.OfType<SectionView>().Where(x => x.sampleLineId == ObjectId).ToList();
        public ObjectIdCollection GetSectionIds() => new ObjectIdCollection(Sections.Select(s => s.ObjectId).ToArray());
        public ObjectIdCollection GetSectionViewIds() => new ObjectIdCollection(SectionViews.Select(s => s.ObjectId).ToArray());
        public Point3dCollection Vertices3d => new Point3dCollection(vertices.ToArray());
        internal List<Point3d> Points => vertices;
        internal void SetVertex(int i, Point3d p) { db?.TransactionManager.TopTransaction?.Touch(this); vertices[i] = p; }

        /// <summary>The offset (right positive) of a point of the sample line: its signed distance from the alignment crossing.</summary>
        internal double OffsetOf(Point3d p)
        {
            var a = Alignment; double cx = 0, cy = 0;
            if (a != null) { try { a.PointLocation(station, 0, ref cx, ref cy); } catch (PointNotOnEntityException) { cx = vertices[0].X; cy = vertices[0].Y; } }
            var d = new Vector2d(p.X - cx, p.Y - cy).Length;
            var dir = new Vector2d(vertices[vertices.Count - 1].X - vertices[0].X, vertices[vertices.Count - 1].Y - vertices[0].Y);
            return (p.X - cx) * dir.X + (p.Y - cy) * dir.Y >= 0 ? d : -d;
        }
        internal override IEnumerable<Point3d> Outline() => vertices;
    }

    /// <summary>A section: the profile of a surface across a sample line, as offset/elevation points, sampled when read.</summary>
    [RxName("AeccDbSection", "AECC_SECTION")]
    public partial class Section : Entity
    {
        internal ObjectId surfaceId, sampleLineId;
        internal bool isStatic;
        internal List<Point2d> staticPoints = new List<Point2d>();
        public ObjectId SurfaceId => surfaceId;
        public ObjectId SampleLineId => sampleLineId;
        public bool IsDynamic => !isStatic;

        /// <summary>Offset (X) / elevation (Y) pairs of the surface along the sample line, left to right.</summary>
        public List<Point2d> OffsetElevations()
        {
            if (isStatic) return staticPoints.ToList();
            var res = new List<Point2d>();
            if (db == null || !db.objects.TryGetValue(sampleLineId.h, out var so) || !(so is SampleLine sl)) return res;
            if (!db.objects.TryGetValue(surfaceId.h, out var su) || su.IsErased || !(su is Surface surf)) return res;
            for (int i = 0; i < sl.vertices.Count - 1; i++)
                foreach (Point3d p in surf.SampleElevations(sl.vertices[i], sl.vertices[i + 1]))
                {
                    var q = new Point2d(sl.OffsetOf(p), p.Z);
                    if (res.Count == 0 || res[res.Count - 1].GetDistanceTo(q) > 1e-9) res.Add(q);
                }
            return res;
        }
        public double MinmumOffset => OffsetElevations().Select(p => p.X).DefaultIfEmpty().Min();
        public double MaximumOffset => OffsetElevations().Select(p => p.X).DefaultIfEmpty().Max();
        public double MinmumElevation => OffsetElevations().Select(p => p.Y).DefaultIfEmpty().Min();
        public double MaximumElevation => OffsetElevations().Select(p => p.Y).DefaultIfEmpty().Max();
        internal override IEnumerable<Point3d> Outline()
        {
            var sv = db?.AllObjects.OfType<SectionView>().FirstOrDefault(v => v.sampleLineId == sampleLineId);
            if (sv == null) return Enumerable.Empty<Point3d>();
            return OffsetElevations().Select(p => { double x = 0, y = 0; sv.FindXYAtOffsetAndElevation(p.X, p.Y, ref x, ref y); return new Point3d(x, y, 0); });
        }
    }

    /// <summary>A section view: a grid in the drawing whose lower left corner (Location) shows offset OffsetMin and elevation ElevationMin.</summary>
    [RxName("AeccDbGraphSectionView", "AECC_GRAPH_SECTION_VIEW")]
    public partial class SectionView : Feature
    {
        internal ObjectId sampleLineId;
        internal Point3d location;
        internal double offsetMin = -20, offsetMax = 20, elevationMin, elevationMax = 20, verticalScale = 1;
        public ObjectId SampleLineId => sampleLineId;
        public Point3d Location { get => location; set => location = value; }
        public double OffsetMin { get => offsetMin; set => offsetMin = value; }
        public double OffsetMax { get => offsetMax; set => offsetMax = value; }
        public double ElevationMin { get => elevationMin; set => elevationMin = value; }
        public double ElevationMax { get => elevationMax; set => elevationMax = value; }
        /// <summary>
        /// These flags are only stored in this stub, and nothing fits the offset or elevation range
        /// to the sections; in Civil 3D an automatic range follows the sampled sections.
        /// </summary>
        public bool IsElevationRangeAutomatic { get; set; } = true;
        public bool IsOffsetRangeAutomatic { get; set; } = true;
        /// <summary>
        /// The exaggeration is fixed at 1 here with no way to change it, so both conversions map
        /// elevation one to one; in Civil 3D it comes from the section view's style.
        /// </summary>
        public double VerticalExaggeration => verticalScale;

        public void FindXYAtOffsetAndElevation(double offset, double elevation, ref double x, ref double y)
        {
            x = location.X + (offset - offsetMin);
            y = location.Y + (elevation - elevationMin) * verticalScale;
        }
        public void FindOffsetAndElevationAtXY(double x, double y, ref double offset, ref double elevation)
        {
            offset = offsetMin + (x - location.X);
            elevation = elevationMin + (y - location.Y) / verticalScale;
        }
        internal override IEnumerable<Point3d> Outline()
        {
            double x0 = 0, y0 = 0, x1 = 0, y1 = 0;
            FindXYAtOffsetAndElevation(offsetMin, elevationMin, ref x0, ref y0);
            FindXYAtOffsetAndElevation(offsetMax, elevationMax, ref x1, ref y1);
            return new[] { new Point3d(x0, y0, 0), new Point3d(x1, y1, 0) };
        }
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    /// <summary>A section style: the layer, color and linetype its section segments are drawn with.</summary>
    public partial class SectionStyle : StyleBase
    {
        public string SegmentLayer = "0";
        public short SegmentColorIndex = 7;
        public string SegmentLinetype = "Continuous";
    }
}
