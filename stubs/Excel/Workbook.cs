// Stand-in for Excel's interop API: a workbook and its sheets, read from and written to a plain XML form.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Excel
{
    public partial class _Workbook
    {
        internal readonly Application App;
        internal readonly Window Window = new Window();
        readonly Sheets sheets = new Sheets();

        /// <summary>
        /// A template is read in the stub's own XML form (Worksheet elements under the root), not
        /// as an Excel workbook or template file as Excel would read it.
        /// </summary>
        internal _Workbook(Application app, string template)
        {
            App = app;
            string baseName = "Book";
            if (!string.IsNullOrEmpty(template))
            {
                if (!File.Exists(template)) throw Application.Fail("Sorry, we couldn't find " + template + ".");
                XDocument doc;
                try { doc = XDocument.Load(template); }
                catch (Exception e) { throw Application.Fail("The file format of " + template + " is not valid: " + e.Message); }
                foreach (var ws in doc.Root.Elements("Worksheet")) sheets.Add(_Worksheet.FromXml((Workbook)this, ws));
                baseName = Path.GetFileNameWithoutExtension(template);
            }
            if (sheets.Count == 0) sheets.Add(new Worksheet((Workbook)this, "Sheet1"));
            Name = baseName + Application.NextBookNumber();
            ActiveSheet = sheets.First();
        }

        public string Name { get; }
        public Sheets Worksheets => sheets;
        public Sheets Sheets => sheets;
        public _Worksheet ActiveSheet { get; internal set; }

        public void Activate() => App.ActiveWorkbook = (Workbook)this;

        /// <summary>The folder the shown workbooks are written to.</summary>
        public static string OutputFolder => Path.Combine(Path.GetTempPath(), "ExcelStandIn");

        /// <summary>Writes the workbook as "Name.xml" (the same form the templates are read in) and each sheet as
        /// "Name - Sheet.csv" into OutputFolder.</summary>
        internal void WriteOut()
        {
            Directory.CreateDirectory(OutputFolder);
            var root = new XElement("Workbook", new XAttribute("Name", Name));
            foreach (_Worksheet ws in sheets)
            {
                root.Add(ws.ToXml());
                File.WriteAllText(Path.Combine(OutputFolder, Name + " - " + ws.Name + ".csv"), ws.ToCsv(), Encoding.UTF8);
            }
            string xml = Path.Combine(OutputFolder, Name + ".xml");
            new XDocument(root).Save(xml);
            if (!shown) Console.WriteLine("Excel (stand-in): workbook \"" + Name + "\" shown, written to " + xml);
            shown = true;
        }
        bool shown;
    }

    public partial class Workbook : _Workbook
    {
        internal Workbook(Application app, string template) : base(app, template) { }
    }

    public partial class Sheets : IEnumerable
    {
        readonly List<_Worksheet> list = new List<_Worksheet>();
        internal void Add(_Worksheet ws) => list.Add(ws);
        internal _Worksheet First() => list[0];
        public int Count => list.Count;

        /// <summary>A sheet by name (case-insensitive, as Excel) or by 1-based number.</summary>
        public object this[object Index]
        {
            get
            {
                _Worksheet ws = Index is string s
                    ? list.FirstOrDefault(w => string.Equals(w.Name, s, StringComparison.OrdinalIgnoreCase))
                    : Convert.ToInt32(Index) >= 1 && Convert.ToInt32(Index) <= list.Count ? list[Convert.ToInt32(Index) - 1] : null;
                if (ws == null) throw new System.Runtime.InteropServices.COMException("Invalid index.", unchecked((int)0x8002000B));
                return ws;
            }
        }

        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }
}
