// Stand-in for the Civil 3D host's API: the corridor points, links, shapes and targets a subassembly draws with.
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil
{
    public enum SuperelevationCrossSegmentType
    {
        LeftInLane = 0, LeftOutLane = 1, LeftInShoulder = 2, LeftOutShoulder = 3,
        RightInLane = 256, RightOutLane = 257, RightInShoulder = 258, RightOutShoulder = 259,
        LeftInLaneCrossSlope = 0, LeftOutLaneCrossSlope = 1, LeftInShoulderCrossSlope = 2, LeftOutShoulderCrossSlope = 3,
        RightInLaneCrossSlope = 256, RightOutLaneCrossSlope = 257, RightInShoulderCrossSlope = 258, RightOutShoulderCrossSlope = 259
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public enum AlignmentSide { Both = 0, Left = 1, Right = 2 }
    public enum CorridorLinkDisplay { Lines2d = 0, Lines3d = 1 }

    /// <summary>A point of a cross section: station, offset from the baseline and elevation.</summary>
    public partial interface IPoint
    {
        double Station { get; set; }
        double Offset { get; set; }
        double Elevation { get; set; }
    }

    public partial class PointInMem : IPoint
    {
        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
        public PointInMem() { }
        public PointInMem(double station, double offset, double elevation) { Station = station; Offset = offset; Elevation = elevation; }
    }

    /// <summary>The codes of a point, link or shape: a set of non-empty names in the order they came.</summary>
    public partial class CodeCollection : IEnumerable<string>
    {
        readonly List<string> codes = new List<string>();
        public int Count => codes.Count;
        public string this[int index] => codes[index];
        public void Add(string code) { TryAdd(code); }
        public bool TryAdd(string code)
        {
            if (string.IsNullOrEmpty(code) || codes.Contains(code)) return false;
            codes.Add(code); return true;
        }
        public bool Contains(string code) => codes.Contains(code);
        public bool Remove(string code) => codes.Remove(code);
        public IEnumerator<string> GetEnumerator() => codes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => codes.GetEnumerator();
        public override string ToString() => string.Join(",", codes);
    }

    /// <summary>A point a subassembly adds, with offset and elevation relative to its origin.</summary>
    public partial class Point : IPoint
    {
        public double Station { get; set; }
        public double Offset { get; set; }
        public double Elevation { get; set; }
        public bool IsHidden { get; set; }
        public int Index { get; internal set; }
        public CodeCollection Codes { get; } = new CodeCollection();
    }

    public partial class Link
    {
        public int Index { get; internal set; }
        public List<Point> Points { get; } = new List<Point>();
        public CodeCollection Codes { get; } = new CodeCollection();
        public CorridorLinkDisplay Display { get; set; }
    }

    public partial class Shape
    {
        public int Index { get; internal set; }
        public List<Link> Links { get; } = new List<Link>();
        public CodeCollection Codes { get; } = new CodeCollection();
    }

    public partial class PointCollection : IEnumerable<Point>
    {
        readonly List<Point> items = new List<Point>();
        internal double Station;
        public int Count => items.Count;
        public Point this[int index] => items[index];
        public Point Add(double offset, double elevation, string code)
        {
            var p = new Point { Station = Station, Offset = offset, Elevation = elevation, Index = items.Count };
            p.Codes.Add(code);
            items.Add(p);
            return p;
        }
        public IEnumerator<Point> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public partial class LinkCollection : IEnumerable<Link>
    {
        readonly List<Link> items = new List<Link>();
        public int Count => items.Count;
        public Link this[int index] => items[index];
        public Link Add(Point[] points, string code, CorridorLinkDisplay display)
        {
            var l = new Link { Index = items.Count, Display = display };
            foreach (var p in points) if (p != null) l.Points.Add(p);
            if (l.Points.Count < 2) throw new ArgumentException("A link needs two points.");
            l.Codes.Add(code);
            items.Add(l);
            return l;
        }
        public Link Add(Point[] points, string code) => Add(points, code, CorridorLinkDisplay.Lines2d);
        public Link Add(Point[] points) => Add(points, "", CorridorLinkDisplay.Lines2d);
        public Link Add(IPoint start, IPoint end, string code) => Add(new[] { (Point)start, (Point)end }, code);
        public Link Add(IPoint start, IPoint end) => Add(start, end, "");
        public IEnumerator<Link> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public partial class ShapeCollection : IEnumerable<Shape>
    {
        readonly List<Shape> items = new List<Shape>();
        public int Count => items.Count;
        public Shape this[int index] => items[index];
        public Shape Add(Link[] links, string code)
        {
            var s = new Shape { Index = items.Count };
            foreach (var l in links) if (l != null) s.Links.Add(l);
            s.Codes.Add(code);
            items.Add(s);
            return s;
        }
        public IEnumerator<Shape> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>
    /// An offset target: a line beside the baseline given as (station, offset) pairs, linear between them and held
    /// level beyond the ends; a single pair is a constant offset.
    /// </summary>
    public partial class WidthOffsetTarget
    {
        public string Name { get; set; }
        public List<double> Stations { get; } = new List<double>();
        public List<double> Offsets { get; } = new List<double>();

        public WidthOffsetTarget() { }
        public WidthOffsetTarget(string name, double offset) { Name = name; Stations.Add(0); Offsets.Add(offset); }
    }

    /// <summary>An elevation target given as (station, elevation) pairs, linear between them; throws beyond the ends.</summary>
    public partial class SlopeElevationTarget
    {
        public string Name { get; set; }
        public List<double> Stations { get; } = new List<double>();
        public List<double> Elevations { get; } = new List<double>();

        public SlopeElevationTarget() { }
        public SlopeElevationTarget(string name, double elevation) { Name = name; Stations.Add(0); Elevations.Add(elevation); }

        /// <summary>
        /// The alignmentId and side arguments are ignored in this stub, so only the station table
        /// decides the result, while the Civil 3D target is read against the given alignment and
        /// side.
        /// </summary>
        public double GetElevation(ObjectId alignmentId, double station, AlignmentSide side)
        {
            if (Stations.Count > 1 && (station < Stations[0] - 1e-6 || station > Stations[Stations.Count - 1] + 1e-6))
                throw new InvalidOperationException("Elevation target " + Name + " does not reach station " + station);
            return TargetTable.Interpolate(Stations, Elevations, station);
        }
    }

    internal static class TargetTable
    {
        internal static double Interpolate(List<double> keys, List<double> values, double at)
        {
            if (keys.Count == 0) throw new InvalidOperationException("Empty target.");
            if (keys.Count == 1 || at <= keys[0]) return values[0];
            for (int i = 1; i < keys.Count; i++)
                if (at <= keys[i]) return values[i - 1] + (at - keys[i - 1]) / (keys[i] - keys[i - 1]) * (values[i] - values[i - 1]);
            return values[values.Count - 1];
        }
    }
}
