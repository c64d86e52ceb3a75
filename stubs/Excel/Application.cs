// Stand-in for Excel's interop API: the application, its workbooks and windows, held in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>An Excel instance. It cannot show a window here: when it is made visible (and again when screen
    /// updating is turned back on while visible) each open workbook is written out as XML and one CSV per sheet
    /// into the folder "ExcelStandIn" under the temp folder, and the path is printed.</summary>
    public partial class Application
    {
        static int bookCounter;
        readonly Workbooks workbooks;
        bool visible, screenUpdating = true, quit;
        internal Range Clipboard;

        public Application() { workbooks = new Workbooks(this); }

        public Workbooks Workbooks => workbooks;
        public Workbook ActiveWorkbook { get; internal set; }
        public Window ActiveWindow => ActiveWorkbook?.Window;
        public bool UserControl { get; set; }

        public XlCutCopyMode CutCopyMode
        {
            get => Clipboard == null ? 0 : XlCutCopyMode.xlCopy;
            set { if (value == 0) Clipboard = null; }
        }

        public bool Visible
        {
            get => visible;
            set { visible = value; if (value) Show(); }
        }

        public bool ScreenUpdating
        {
            get => screenUpdating;
            set { screenUpdating = value; if (value && visible) Show(); }
        }

        /// <summary>Excel's prompts (such as "save changes?" on Quit); the stand-in asks nothing either way.</summary>
        public bool DisplayAlerts { get; set; } = true;

        /// <summary>Ends this instance: its workbooks are left unsaved and nothing more is written.</summary>
        public void Quit() => quit = true;

        internal static int NextBookNumber() => ++bookCounter;

        void Show()
        {
            if (quit) return;
            foreach (Workbook wb in workbooks) wb.WriteOut();
        }

        internal static COMException Fail(string message) => new COMException(message, unchecked((int)0x800A03EC));
    }

    public partial class Workbooks : IEnumerable
    {
        readonly Application app;
        readonly List<Workbook> list = new List<Workbook>();
        internal Workbooks(Application app) { this.app = app; }

        /// <summary>A new workbook: from the template file when one is given (the stand-in's XML workbook form),
        /// else one empty sheet.</summary>
        public Workbook Add(object Template = null)
        {
            var wb = new Workbook(app, Template as string);
            list.Add(wb);
            app.ActiveWorkbook = wb;
            return wb;
        }

        public int Count => list.Count;
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public partial class Window
    {
        public XlWindowState WindowState { get; set; } = XlWindowState.xlNormal;
        public bool DisplayHorizontalScrollBar { get; set; } = true;
        public bool DisplayVerticalScrollBar { get; set; } = true;
        public int ScrollRow { get; set; } = 1;
        /// <summary>The selected range (set by Range.Select).</summary>
        public Range Selection { get; internal set; }
    }
}
