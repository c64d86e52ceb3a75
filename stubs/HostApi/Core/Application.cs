// Stand-in for the host's API: Autodesk.AutoCAD.ApplicationServices (application, documents, system variables, dialogs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static DocumentCollection DocumentManager => Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager;
        public static object GetSystemVariable(string name) => Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable(name, value);
        public static void ShowAlertDialog(string message) => Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(message);
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();

        static readonly Dictionary<string, object> sysvars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["ANGDIR"] = (short)0, ["ANGBASE"] = 0.0, ["AUNITS"] = (short)0, ["AUPREC"] = (short)0, ["LUNITS"] = (short)2, ["LUPREC"] = (short)4,
            ["CVPORT"] = (short)2, ["TILEMODE"] = (short)1, ["USERS1"] = "", ["USERS2"] = "", ["USERS3"] = "", ["USERS4"] = "", ["USERS5"] = "",
            ["USERI1"] = (short)0, ["USERR1"] = 0.0, ["OSMODE"] = (short)0, ["CMDECHO"] = (short)1, ["FILEDIA"] = (short)1, ["CPLOTSTYLE"] = "ByLayer",
            ["PSTYLEMODE"] = (short)1, ["ACADVER"] = "24.3s (LMS Tech)", ["PRODUCT"] = "AutoCAD", ["PROGRAM"] = "acad", ["LOCALE"] = "ENU",
            ["CANNOSCALEVALUE"] = 1.0, ["MEASUREMENT"] = (short)1, ["INSUNITS"] = (short)6, ["PICKFIRST"] = (short)1, ["SELECTIONPREVIEW"] = (short)3,
            ["CTAB"] = "Model", ["UCSFOLLOW"] = (short)0, ["DRAWORDERCTL"] = (short)3, ["HPORDER"] = (short)1, ["SNAPMODE"] = (short)0,
            ["AUTOSNAP"] = (short)63, ["VIEWCTR"] = new Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), ["VIEWSIZE"] = 100.0, ["DBMOD"] = (short)0,
            ["PROXYNOTICE"] = (short)1, ["NOMUTT"] = (short)0, ["LTSCALE"] = 1.0, ["CELTYPE"] = "ByLayer", ["CECOLOR"] = "BYLAYER", ["DIMSCALE"] = 1.0
        };

        public static object GetSystemVariable(string name)
        {
            var doc = DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "DWGNAME": return doc == null ? "Drawing1.dwg" : System.IO.Path.GetFileName(doc.Name);
                case "DWGPREFIX": return doc == null ? Environment.CurrentDirectory + System.IO.Path.DirectorySeparatorChar : System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(doc.Name)) + System.IO.Path.DirectorySeparatorChar;
                case "CLAYER":
                    var db = doc?.Database; if (db == null || db.Clayer.IsNull) return "0";
                    return ((SymbolTableRecord)db.Clayer.GetObject(OpenMode.ForRead)).Name;
            }
            return sysvars.TryGetValue(name, out var v) ? v : throw new ArgumentException("unknown system variable " + name);
        }

        public static void SetSystemVariable(string name, object value)
        {
            // Any name is accepted and stored here, including unknown and read-only ones, which
            // the real host rejects with an exception; a value of another convertible type takes
            // the stored value's type, so the int 1 set on CMDECHO is kept as a short.
            if (sysvars.TryGetValue(name, out var old) && old != null && value != null && old.GetType() != value.GetType() && value is IConvertible)
                value = Convert.ChangeType(value, old.GetType(), System.Globalization.CultureInfo.InvariantCulture);
            sysvars[name] = value;
        }

        /// <summary>The COM application object of the host (Autodesk.AutoCAD.Interop.AcadApplication).</summary>
        public static object AcadApplication => Autodesk.AutoCAD.Interop.AcadApplication.Instance;

        public static Autodesk.AutoCAD.Windows.Window MainWindow { get; } = new Autodesk.AutoCAD.Windows.Window();
        public static Version Version => new Version(24, 3);
        /// <summary>
        /// Always true here; the real host reports false while a command or dialog is active.
        /// </summary>
        public static bool IsQuiescent => true;

        /// <summary>
        /// Writes the message to the console instead of showing the host's modal alert box, so it
        /// never waits for the user.
        /// </summary>
        public static void ShowAlertDialog(string message) { Console.WriteLine(message); }

        public static DialogResult ShowModalDialog(Form form) => ShowModalDialog(null, form, false);
        public static DialogResult ShowModalDialog(IWin32Window owner, Form form) => ShowModalDialog(owner, form, false);
        /// <summary>
        /// The owner and persistSizeAndPosition are ignored here, so a dialog's size and position
        /// are never remembered as the real host does when asked.
        /// </summary>
        public static DialogResult ShowModalDialog(IWin32Window owner, Form form, bool persistSizeAndPosition) => form.ShowDialog();
        public static void ShowModelessDialog(Form form) => ShowModelessDialog(null, form, false);
        public static void ShowModelessDialog(IWin32Window owner, Form form) => ShowModelessDialog(owner, form, false);
        public static void ShowModelessDialog(IWin32Window owner, Form form, bool persistSizeAndPosition) => form.Show();

        public static event EventHandler Idle;
        public static event EventHandler QuitWillStart;
        internal static void RaiseIdle() => Idle?.Invoke(null, EventArgs.Empty);
        internal static void RaiseQuit() => QuitWillStart?.Invoke(null, EventArgs.Empty);
        public static void UpdateScreen() { }
        /// <summary>
        /// Does nothing here and does not raise QuitWillStart, whereas the real call starts closing
        /// the host.
        /// </summary>
        public static void Quit() { }
    }

    public partial class DocumentCollectionEventArgs : EventArgs
    {
        public Document Document { get; }
        public DocumentCollectionEventArgs(Document d) { Document = d; }
    }
    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);

    /// <summary>The open documents; the host runner opens one drawing (or a new empty one).</summary>
    public partial class DocumentCollection : IEnumerable
    {
        readonly List<Document> docs = new List<Document>();
        public Document MdiActiveDocument { get; set; }
        public int Count => docs.Count;
        public bool IsApplicationContext => false;
        public event DocumentCollectionEventHandler DocumentActivated;
        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;
        public IEnumerator GetEnumerator() => docs.ToList().GetEnumerator();
        public Document GetDocument(Database db) => docs.FirstOrDefault(d => d.Database == db);

        /// <summary>Opens a drawing file of the stand-in's own format and makes it the active document.</summary>
        public Document Open(string fileName, bool forReadOnly = false, string password = null)
        {
            // forReadOnly and password are ignored in this stub: the drawing always opens
            // writable, and Document.IsReadOnly is always false.
            var db = new Database(false, true);
            db.ReadDwgFile(fileName, System.IO.FileShare.Read, true, "");
            return Activate(new Document(db, fileName));
        }

        /// <summary>A new empty drawing.</summary>
        public Document Add(string templateFileName)
        {
            var name = "Drawing" + (docs.Count + 1) + ".dwg";
            Database db;
            if (!string.IsNullOrEmpty(templateFileName) && System.IO.File.Exists(templateFileName)) { db = new Database(false, true); db.ReadDwgFile(templateFileName, System.IO.FileShare.Read, true, ""); db.Filename = ""; }
            else db = new Database(true, true);
            return Activate(new Document(db, name));
        }

        internal Document Activate(Document d)
        {
            docs.Add(d);
            MdiActiveDocument = d;
            HostApplicationServices.WorkingDatabase = d.Database;
            DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(d));
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(d));
            return d;
        }

        internal void Close(Document d)
        {
            DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(d));
            docs.Remove(d);
            if (MdiActiveDocument == d) { MdiActiveDocument = docs.LastOrDefault(); HostApplicationServices.WorkingDatabase = MdiActiveDocument?.Database; }
        }
    }

    public enum DocumentLockMode { NotLocked = 0, AutoWrite = 1, ProtectedAutoWrite = 2, Read = 4, ExclusiveWrite = 8, ProtectedWrite = 16, Write = 32 }

    public partial class DocumentLock : IDisposable
    {
        public void Dispose() { }
    }

    public partial class Document
    {
        public Database Database { get; }
        public Editor Editor { get; }
        public string Name { get; internal set; }
        public Hashtable UserData { get; } = new Hashtable();
        public bool IsReadOnly => false;
        public bool IsActive => Application.DocumentManager.MdiActiveDocument == this;
        public string CommandInProgress { get; internal set; } = "";
        public Document(Database db, string name) { Database = db; Name = name; Editor = new Editor(this); }
        /// <summary>
        /// No lock is taken and the mode and command names are ignored; the real host locks the
        /// document until the returned lock is disposed and can fail to lock.
        /// </summary>
        public DocumentLock LockDocument() => new DocumentLock();
        public DocumentLock LockDocument(DocumentLockMode mode, string globalCommandName, string localCommandName, bool promptIfFails) => new DocumentLock();
        /// <summary>Queues the text as command-line input, as if typed (a space or newline ends an item).</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) => HostInput.SendString(command);
        /// <summary>The COM document object (Autodesk.AutoCAD.Interop.AcadDocument) over this document.</summary>
        public object AcadDocument => Autodesk.AutoCAD.Interop.AcadDocument.For(this);
        public object GetAcadDocument() => AcadDocument;
        public void CloseAndDiscard() => Application.DocumentManager.Close(this);
        public void CloseAndSave(string fileName) { Database.SaveAs(fileName, DwgVersion.Current); Application.DocumentManager.Close(this); }
        public event EventHandler<CommandEventArgs> CommandEnded;
        public event EventHandler<CommandEventArgs> CommandWillStart;
        internal void RaiseCommandWillStart(string name) => CommandWillStart?.Invoke(this, new CommandEventArgs(name));
        internal void RaiseCommandEnded(string name) => CommandEnded?.Invoke(this, new CommandEventArgs(name));
    }

    public partial class CommandEventArgs : EventArgs
    {
        public string GlobalCommandName { get; }
        public CommandEventArgs(string name) { GlobalCommandName = name; }
    }
}

namespace Autodesk.AutoCAD.Windows
{
    public partial class Window : IWin32Window
    {
        public IntPtr Handle => IntPtr.Zero;
        public string Text { get; set; } = "AutoCAD";
        public void Focus() { }
    }
}

namespace Autodesk.AutoCAD.Internal
{
    public static partial class Utils
    {
        public static void SetFocusToDwgView() { }
    }
}
