// Stand-in for Excel's interop API: a rectangular range of cells, its borders and comments.
using System;
using System.Globalization;

namespace Microsoft.Office.Interop.Excel
{
    public partial class Range
    {
        internal const int MaxColumns = 16384;
        internal readonly _Worksheet Sheet;
        internal readonly int R1, C1, R2, C2;

        internal Range(_Worksheet sheet, int r1, int c1, int r2, int c2)
        {
            Sheet = sheet; R1 = Math.Min(r1, r2); R2 = Math.Max(r1, r2); C1 = Math.Min(c1, c2); C2 = Math.Max(c1, c2);
        }

        internal static Range Parse(_Worksheet sheet, string address)
        {
            string[] parts = (address ?? "").Replace("$", "").ToUpperInvariant().Split(':');
            if (parts.Length > 2) throw Application.Fail("Method 'Range' of object '_Worksheet' failed");
            // Only the "A1" and "A1:B2" forms are read in this stub, and rows have no upper limit.
            // Excel also accepts whole columns ("A:A"), whole rows ("1:1"), names and comma-joined
            // areas, and all of these throw here.
            var a = ParseCell(parts[0]);
            var b = parts.Length == 2 ? ParseCell(parts[1]) : a;
            return new Range(sheet, a.Item1, a.Item2, b.Item1, b.Item2);
        }

        static Tuple<int, int> ParseCell(string s)
        {
            int i = 0, col = 0;
            while (i < s.Length && s[i] >= 'A' && s[i] <= 'Z') col = col * 26 + (s[i++] - 'A' + 1);
            if (i == 0 || i == s.Length || !int.TryParse(s.Substring(i), NumberStyles.None, CultureInfo.InvariantCulture, out int row) || row < 1 || col > MaxColumns)
                throw Application.Fail("Method 'Range' of object '_Worksheet' failed");
            return Tuple.Create(row, col);
        }

        internal static string Address(int row, int col)
        {
            string letters = "";
            for (int c = col; c > 0; c = (c - 1) / 26) letters = (char)('A' + (c - 1) % 26) + letters;
            return letters + row;
        }

        public int Row => R1;
        public int Column => C1;
        public Range Cells => this;
        public Range EntireRow => new Range(Sheet, R1, 1, R2, MaxColumns);

        /// <summary>One cell: its value. Several cells: a 1-based object(rows, columns) array.</summary>
        public object Value
        {
            get
            {
                if (R1 == R2 && C1 == C2) return Sheet.Get(R1, C1)?.Value;
                var a = (object[,])Array.CreateInstance(typeof(object), new[] { R2 - R1 + 1, C2 - C1 + 1 }, new[] { 1, 1 });
                for (int r = R1; r <= R2; r++)
                    for (int c = C1; c <= C2; c++) a[r - R1 + 1, c - C1 + 1] = Sheet.Get(r, c)?.Value;
                return a;
            }
            set
            {
                var a = value as object[,];
                for (int r = R1; r <= R2; r++)
                    for (int c = C1; c <= C2; c++)
                    {
                        object v = value;
                        if (a != null)
                        {
                            int i = a.GetLowerBound(0) + r - R1, j = a.GetLowerBound(1) + c - C1;
                            // Cells beyond a smaller array get the text "#N/A" in this stub,
                            // whereas Excel fills them with the #N/A error value.
                            v = i <= a.GetUpperBound(0) && j <= a.GetUpperBound(1) ? a[i, j] : "#N/A";
                        }
                        Set(r, c, v);
                    }
            }
        }

        /// <summary>Stores a value as Excel does: empty text clears the cell, text that reads as a number becomes
        /// the number (read as Excel's interop reads it, in the en-US form) unless the cell is formatted as text ("@").</summary>
        void Set(int r, int c, object v)
        {
            var cell = Sheet.GetOrAdd(r, c);
            // Text starting with "=" stays plain text here, while Excel enters it as a formula.
            if (v is string s)
            {
                if (s.Length == 0) v = null;
                else if (cell.NumberFormat != "@" && double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out double d)) v = d;
            }
            else if (v != null && !(v is DateTime) && !(v is bool)) v = Convert.ToDouble(v);
            cell.Value = v;
        }

        /// <summary>Sets each row's height to fit its text (15 points a line).</summary>
        public object AutoFit()
        {
            // Only row heights change in this stub, at a fixed 15 points per line of text, whereas
            // Excel measures the cells' font.
            for (int r = R1; r <= R2; r++)
            {
                int lines = 1;
                foreach (var kv in Sheet.Cells)
                    if (kv.Key.Row == r && kv.Key.Col >= C1 && kv.Key.Col <= C2 && kv.Value.Value is string s)
                        lines = Math.Max(lines, s.Split('\n').Length);
                Sheet.RowHeights[r] = 15.0 * lines;
            }
            return true;
        }

        public Comment Comment => Sheet.Get(R1, C1)?.Comment;

        public Comment AddComment(object Text = null)
        {
            var cell = Sheet.GetOrAdd(R1, C1);
            if (cell.Comment != null) throw Application.Fail("Application-defined or object-defined error");
            return cell.Comment = new Comment(Convert.ToString(Text)) { Cell = cell };
        }

        public void ClearComments()
        {
            for (int r = R1; r <= R2; r++)
                for (int c = C1; c <= C2; c++) { var cell = Sheet.Get(r, c); if (cell != null) cell.Comment = null; }
        }

        public Borders Borders => new Borders(this);

        public object Copy()
        {
            Sheet.Book.App.Clipboard = this;
            return true;
        }

        /// <summary>Pastes the copied range's formats. A target that is a whole multiple of the copied block gets it
        /// repeated over its area; any other target gets one copy from its top-left cell.</summary>
        public object PasteSpecial(XlPasteType Paste = XlPasteType.xlPasteFormats, XlPasteSpecialOperation Operation = XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                   object SkipBlanks = null, object Transpose = null)
        {
            // The Paste, Operation, SkipBlanks and Transpose arguments are ignored, so formats are
            // always what is pasted, unlike Excel, which honors each one.
            var src = Sheet.Book.App.Clipboard;
            if (src == null) throw Application.Fail("PasteSpecial method of Range class failed");
            int h = src.R2 - src.R1 + 1, w = src.C2 - src.C1 + 1;
            int rows = R2 - R1 + 1, cols = C2 - C1 + 1;
            if (rows % h != 0 || cols % w != 0) { rows = h; cols = w; }
            var formats = new Cell[h, w];
            for (int i = 0; i < h; i++)
                for (int j = 0; j < w; j++) { formats[i, j] = new Cell(); formats[i, j].CopyFormatFrom(src.Sheet.Get(src.R1 + i, src.C1 + j)); }
            for (int i = 0; i < rows; i++)
                for (int j = 0; j < cols; j++) Sheet.GetOrAdd(R1 + i, C1 + j).CopyFormatFrom(formats[i % h, j % w]);
            return true;
        }

        public object Select()
        {
            Sheet.Book.Window.Selection = this;
            return true;
        }
    }

    public partial class Borders
    {
        readonly Range range;
        internal Borders(Range range) { this.range = range; }
        public Border this[XlBordersIndex Index] => new Border(range, Index);
    }

    /// <summary>One outer edge of a range: its line style is the style of that edge of the cells along it.</summary>
    public partial class Border
    {
        readonly Range range;
        readonly XlBordersIndex edge;
        internal Border(Range range, XlBordersIndex edge) { this.range = range; this.edge = edge; }

        int Slot => (int)edge - (int)XlBordersIndex.xlEdgeLeft;

        public object LineStyle
        {
            get { return range.Sheet.Get(EdgeRow(), EdgeCol())?.Borders[Slot] ?? XlLineStyle.xlLineStyleNone; }
            set
            {
                var style = (XlLineStyle)Convert.ToInt32(value);
                bool horizontal = edge == XlBordersIndex.xlEdgeTop || edge == XlBordersIndex.xlEdgeBottom;
                if (horizontal) for (int c = range.C1; c <= range.C2; c++) range.Sheet.GetOrAdd(EdgeRow(), c).Borders[Slot] = style;
                else for (int r = range.R1; r <= range.R2; r++) range.Sheet.GetOrAdd(r, EdgeCol()).Borders[Slot] = style;
            }
        }

        int EdgeRow() => edge == XlBordersIndex.xlEdgeBottom ? range.R2 : range.R1;
        int EdgeCol() => edge == XlBordersIndex.xlEdgeRight ? range.C2 : range.C1;
    }

    public partial class Comment
    {
        internal Cell Cell;
        internal Comment(string text) { Text = text; }
        internal string Text;
        public Shape Shape { get; } = new Shape { Width = 96, Height = 55.5f };

        public void Delete()
        {
            if (Cell != null && Cell.Comment == this) Cell.Comment = null;
        }
    }

    public partial class Shape
    {
        public float Width { get; set; }
        public float Height { get; set; }
    }
}
