// Stand-in for Excel's interop API: a worksheet as a map of cells (value, number format, bold, borders, comment).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Excel
{
    internal sealed class Cell
    {
        public object Value;
        public string NumberFormat;
        public bool Bold;
        public XlLineStyle[] Borders = { XlLineStyle.xlLineStyleNone, XlLineStyle.xlLineStyleNone, XlLineStyle.xlLineStyleNone, XlLineStyle.xlLineStyleNone };
        public Comment Comment;

        public void CopyFormatFrom(Cell c)
        {
            NumberFormat = c?.NumberFormat; Bold = c?.Bold ?? false;
            for (int i = 0; i < 4; i++) Borders[i] = c?.Borders[i] ?? XlLineStyle.xlLineStyleNone;
        }

        static readonly string[] EdgeNames = { "BorderLeft", "BorderTop", "BorderBottom", "BorderRight" };

        public XElement ToXml(string reference)
        {
            var e = new XElement("Cell", new XAttribute("Ref", reference));
            switch (Value)
            {
                case null: break;
                case DateTime d: e.Add(new XAttribute("Type", "d"), new XAttribute("Value", d.ToString("s", CultureInfo.InvariantCulture))); break;
                case bool b: e.Add(new XAttribute("Type", "b"), new XAttribute("Value", b ? "1" : "0")); break;
                case string s: e.Add(new XAttribute("Value", s)); break;
                default: e.Add(new XAttribute("Type", "n"), new XAttribute("Value", Convert.ToDouble(Value).ToString("R", CultureInfo.InvariantCulture))); break;
            }
            if (NumberFormat != null) e.Add(new XAttribute("NumberFormat", NumberFormat));
            if (Bold) e.Add(new XAttribute("Bold", "1"));
            for (int i = 0; i < 4; i++) if (Borders[i] != XlLineStyle.xlLineStyleNone) e.Add(new XAttribute(EdgeNames[i], (int)Borders[i]));
            if (Comment != null) e.Add(new XAttribute("Comment", Comment.Text),
                new XAttribute("CommentSize", Comment.Shape.Width.ToString(CultureInfo.InvariantCulture) + "x" + Comment.Shape.Height.ToString(CultureInfo.InvariantCulture)));
            return e;
        }

        public static Cell FromXml(XElement e)
        {
            var c = new Cell();
            string v = (string)e.Attribute("Value");
            switch ((string)e.Attribute("Type"))
            {
                case "n": c.Value = double.Parse(v, CultureInfo.InvariantCulture); break;
                case "d": c.Value = DateTime.Parse(v, CultureInfo.InvariantCulture); break;
                case "b": c.Value = v == "1"; break;
                default: c.Value = v; break;
            }
            c.NumberFormat = (string)e.Attribute("NumberFormat");
            c.Bold = (string)e.Attribute("Bold") == "1";
            for (int i = 0; i < 4; i++) if (e.Attribute(EdgeNames[i]) != null) c.Borders[i] = (XlLineStyle)(int)e.Attribute(EdgeNames[i]);
            if (e.Attribute("Comment") != null) c.Comment = new Comment((string)e.Attribute("Comment")) { Cell = c };
            return c;
        }

        /// <summary>The value as the cell shows it in the CSV dump.</summary>
        public string Text()
        {
            switch (Value)
            {
                case null: return "";
                // Dates always show in this fixed form whatever NumberFormat holds, while Excel
                // shows a date through the cell's number format.
                case DateTime d: return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                case bool b: return b ? "TRUE" : "FALSE";
                case string s: return s;
                default:
                    double x = Convert.ToDouble(Value);
                    // Only formats starting with "0" are applied, and by .NET's custom numeric
                    // rules rather than Excel's, so any other format, such as "#,##0", leaves the
                    // plain number where Excel would show the formatted text.
                    return NumberFormat != null && NumberFormat.StartsWith("0") ? x.ToString(NumberFormat, CultureInfo.InvariantCulture) : x.ToString(CultureInfo.InvariantCulture);
            }
        }
    }

    public partial class _Worksheet
    {
        internal readonly Workbook Book;
        internal readonly Dictionary<(int Row, int Col), Cell> Cells = new Dictionary<(int, int), Cell>();
        internal readonly Dictionary<int, double> RowHeights = new Dictionary<int, double>();

        internal _Worksheet(Workbook book, string name) { Book = book; Name = name; }

        /// <summary>
        /// Any name is taken here, even an empty, over-long or duplicate one, which Excel rejects
        /// with an error.
        /// </summary>
        public string Name { get; set; }

        /// <summary>A range from an address ("B6", "A8:E19", "$A$1") or from two corner cells or addresses.</summary>
        public Range Range(object Cell1, object Cell2 = null)
        {
            var a = Cell1 as Range ?? Excel.Range.Parse(this, Convert.ToString(Cell1));
            if (Cell2 == null) return a;
            var b = Cell2 as Range ?? Excel.Range.Parse(this, Convert.ToString(Cell2));
            return new Range(this, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2));
        }

        public void Activate()
        {
            Book.Activate();
            Book.ActiveSheet = this;
        }

        internal Cell Get(int r, int c) => Cells.TryGetValue((r, c), out var cell) ? cell : null;
        internal Cell GetOrAdd(int r, int c) => Cells.TryGetValue((r, c), out var cell) ? cell : Cells[(r, c)] = new Cell();

        internal static _Worksheet FromXml(Workbook book, XElement e)
        {
            var ws = new Worksheet(book, (string)e.Attribute("Name"));
            foreach (var c in e.Elements("Cell"))
            {
                var r = Excel.Range.Parse(ws, (string)c.Attribute("Ref"));
                ws.Cells[(r.R1, r.C1)] = Cell.FromXml(c);
            }
            foreach (var r in e.Elements("Row")) ws.RowHeights[(int)r.Attribute("Index")] = (double)r.Attribute("Height");
            return ws;
        }

        internal XElement ToXml()
        {
            var e = new XElement("Worksheet", new XAttribute("Name", Name));
            foreach (var kv in RowHeights.OrderBy(k => k.Key))
                e.Add(new XElement("Row", new XAttribute("Index", kv.Key), new XAttribute("Height", kv.Value)));
            foreach (var kv in Cells.OrderBy(k => k.Key.Row).ThenBy(k => k.Key.Col))
                e.Add(kv.Value.ToXml(Excel.Range.Address(kv.Key.Row, kv.Key.Col)));
            return e;
        }

        internal string ToCsv()
        {
            var used = Cells.Where(k => k.Value.Value != null).Select(k => k.Key).ToList();
            if (used.Count == 0) return "";
            int rows = used.Max(k => k.Row), cols = used.Max(k => k.Col);
            var sb = new StringBuilder();
            for (int r = 1; r <= rows; r++)
            {
                for (int c = 1; c <= cols; c++)
                {
                    if (c > 1) sb.Append(',');
                    string t = Get(r, c)?.Text() ?? "";
                    sb.Append(t.IndexOfAny(new[] { ',', '"', '\n' }) >= 0 ? "\"" + t.Replace("\"", "\"\"") + "\"" : t);
                }
                sb.Append('\n');
            }
            return sb.ToString();
        }
    }

    public partial class Worksheet : _Worksheet
    {
        internal Worksheet(Workbook book, string name) : base(book, name) { }
    }
}
