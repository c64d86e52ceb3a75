// Stand-in for the host's API: what the corridor work reads from the drawing besides Core's alignment and surface:
// an alignment's superelevation, a surface's profile along a section, and a drawing table.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        // Superelevation: cross slopes by station for each segment, linear between stations.
        double[] superStations = new double[0];
        int[] superSegments = new int[0];
        double[] superSlopes = new double[0];

        /// <summary>Stand-in helper to enter superelevation data: the cross slope of a segment at a station.</summary>
        public void SetCrossSlope(double station, SuperelevationCrossSegmentType segment, double slope)
        {
            int n = superStations.Length;
            Array.Resize(ref superStations, n + 1); Array.Resize(ref superSegments, n + 1); Array.Resize(ref superSlopes, n + 1);
            superStations[n] = station; superSegments[n] = (int)segment; superSlopes[n] = slope;
        }

        /// <summary>The cross slope of a superelevation segment at the station; throws when the alignment has none for it.</summary>
        public double GetCrossSlopeAtStation(double station, SuperelevationCrossSegmentType segment, bool interpolate)
        {
            var rows = new SortedList<double, double>();
            for (int i = 0; i < superStations.Length; i++)
                if (superSegments[i] == (int)segment) rows[superStations[i]] = superSlopes[i];
            if (rows.Count == 0) throw new InvalidOperationException("No superelevation for " + segment);
            if (station <= rows.Keys[0]) return rows.Values[0];
            for (int i = 1; i < rows.Count; i++)
                if (station <= rows.Keys[i])
                    return interpolate ? rows.Values[i - 1] + (station - rows.Keys[i - 1]) / (rows.Keys[i] - rows.Keys[i - 1]) * (rows.Values[i] - rows.Values[i - 1]) : rows.Values[i - 1];
            return rows.Values[rows.Count - 1];
        }
    }

    public partial class TinSurface
    {
        /// <summary>
        /// The surface along the section of an alignment at a station from one offset to another: rows of
        /// {offset, elevation, gap} in order from fromOffset, at the ends on the surface and wherever the section
        /// crosses a triangle edge (so also where it leaves or meets the surface); gap 1 marks a row reached after
        /// a stretch off the surface.
        /// </summary>
        public List<double[]> SampleSection(Alignment alignment, double station, double fromOffset, double toOffset)
        {
            double x0 = 0, y0 = 0, x1 = 0, y1 = 0;
            alignment.PointLocation(station, fromOffset, ref x0, ref y0);
            alignment.PointLocation(station, toOffset, ref x1, ref y1);
            double length = Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0));
            var rows = new List<double[]>();
            Point3d previous = default;
            foreach (Point3d p in SampleElevations(new Point3d(x0, y0, 0), new Point3d(x1, y1, 0)))
            {
                double t = length == 0 ? 0 : Math.Sqrt((p.X - x0) * (p.X - x0) + (p.Y - y0) * (p.Y - y0)) / length;
                double gap = 0;
                if (rows.Count > 0)
                    try { FindElevationAtXY((p.X + previous.X) / 2, (p.Y + previous.Y) / 2); } catch (PointNotOnEntityException) { gap = 1; }
                rows.Add(new[] { fromOffset + (toOffset - fromOffset) * t, p.Z, gap });
                previous = p;
            }
            return rows;
        }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A drawing table of text cells (the station tables the subassemblies read).</summary>
    public partial class Table : Entity
    {
        int numRows, numColumns;
        List<string> cells = new List<string>();

        public void SetSize(int rows, int columns)
        {
            var old = cells; int oldColumns = numColumns, oldRows = numRows;
            numRows = rows; numColumns = columns; cells = new List<string>(new string[rows * columns]);
            for (int r = 0; r < Math.Min(rows, oldRows); r++)
                for (int c = 0; c < Math.Min(columns, oldColumns); c++) cells[r * columns + c] = old[r * oldColumns + c];
        }
        public TableCount Rows => new TableCount(numRows);
        public TableCount Columns => new TableCount(numColumns);
        public TableCells Cells => new TableCells(this);

        public partial class TableCount { public int Count { get; } public TableCount(int count) { Count = count; } }
        public partial class TableCells
        {
            readonly Table table;
            public TableCells(Table table) { this.table = table; }
            public TableCell this[int row, int column] => new TableCell(table, row * table.numColumns + column);
        }
        public partial class TableCell
        {
            readonly Table table; readonly int index;
            public TableCell(Table table, int index) { this.table = table; this.index = index; }
            public string TextString { get => table.cells[index]; set => table.cells[index] = value; }
        }
    }
}
