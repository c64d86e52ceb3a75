// Stand-in for the host's API: the survey application's COM faces (Autodesk.AECC.Interop.UiSurvey / .Survey): the
// survey document and its figure prefix databases, kept as plain XML files in the survey working folder.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Autodesk.AECC.Interop.Survey;
using Autodesk.AutoCAD.DatabaseServices;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

namespace Autodesk.AECC.Interop.UiSurvey
{
    internal static class SurveyApplicationRegistration
    {
        /// <summary>Hands out the survey application to AcadApplication.GetInterfaceObject("AeccXUiSurvey.AeccSurveyApplication[.version]").</summary>
        [ModuleInitializer]
        internal static void Register()
        {
            // AutoCAD's GetInterfaceObject creates the COM object registered under the given
            // ProgID inside the AutoCAD process. In this stub, the ProgID instead maps to this
            // factory, which builds a new survey application each time it runs and passes it the
            // application object it receives.
            Autodesk.AutoCAD.Interop.AcadApplication.InterfaceObjects["AeccXUiSurvey.AeccSurveyApplication"] = app =>
            {
                var s = new AeccSurveyApplication(); s.Init(app); return s;
            };
        }
    }

    /// <summary>The survey application: its active document follows the host's active drawing.</summary>
    public partial class AeccSurveyApplication
    {
        /// <summary>The survey working folder (figure prefix databases live in its "Figure Prefix Databases" folder).</summary>
        public static string WorkingFolder { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Civil 3D Projects");
        object acad;
        public void Init(object acadApplication) { acad = acadApplication; }
        public object Application => acad;
        public AeccSurveyDocument ActiveDocument => AeccSurveyDocument.For(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument);
    }

    public partial class AeccSurveyDocument
    {
        static readonly ConditionalWeakTable<Autodesk.AutoCAD.ApplicationServices.Document, AeccSurveyDocument> map = new ConditionalWeakTable<Autodesk.AutoCAD.ApplicationServices.Document, AeccSurveyDocument>();
        public static AeccSurveyDocument For(Autodesk.AutoCAD.ApplicationServices.Document d) => d == null ? null : map.GetValue(d, x => new AeccSurveyDocument());
        AeccSurveyFigurePrefixDatabases prefixDatabases;
        readonly AeccSurveyDatabase database = new AeccSurveyDatabase();
        public AeccSurveyDatabase Database => database;
        public AeccSurveyFigurePrefixDatabases FigurePrefixDatabases => prefixDatabases ?? (prefixDatabases = new AeccSurveyFigurePrefixDatabases(Path.Combine(AeccSurveyApplication.WorkingFolder, "Figure Prefix Databases")));
        public AeccSurveyProject CurrentProject => database.CurrentProject;
        public AeccSurveyProjects Projects => database.Projects;
        /// <summary>Writes the changed figure prefix databases to their files.</summary>
        public void Save() { prefixDatabases?.Save(); }
    }
}

namespace Autodesk.AECC.Interop.Survey
{
    /// <summary>The survey database: its projects (survey databases) and the open one. No project is open here.</summary>
    public partial class AeccSurveyDatabase
    {
        public AeccSurveyProjects Projects { get; } = new AeccSurveyProjects();
        public AeccSurveyProject CurrentProject => Projects.OfType<AeccSurveyProject>().FirstOrDefault(p => p.IsOpen);
    }

    public partial class AeccSurveyProjects : IEnumerable
    {
        internal readonly List<AeccSurveyProject> items = new List<AeccSurveyProject>();
        public int Count => items.Count;
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public partial class AeccSurveyProject
    {
        public string Name { get; set; } = "";
        public bool IsOpen { get; private set; }
        public List<AeccSurveyFigure> Figures { get; } = new List<AeccSurveyFigure>();
        public void Open() { IsOpen = true; }
        public void Close() { IsOpen = false; }
    }

    /// <summary>A survey figure; once inserted it refers to its drawing object by handle.</summary>
    public partial class AeccSurveyFigure
    {
        public int ID { get; set; }
        public string Name { get; set; } = "";
        public long DrawingHandle { get; set; }
        public bool IsInDrawing(object database) => GetObjectId(database) != 0;
        public long GetObjectId(object database)
        {
            var db = (database as Autodesk.AutoCAD.Interop.Common.AcadDatabase)?.Database ?? Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument?.Database;
            return db != null && DrawingHandle != 0 && db.TryGetObjectId(new Handle(DrawingHandle), out _) ? DrawingHandle : 0;
        }
    }

    /// <summary>The figure prefix databases of the working folder, one XML file each.</summary>
    public partial class AeccSurveyFigurePrefixDatabases : IEnumerable
    {
        readonly string folder;
        readonly List<AeccSurveyFigurePrefixDatabase> items = new List<AeccSurveyFigurePrefixDatabase>();
        readonly List<string> removed = new List<string>();
        internal AeccSurveyFigurePrefixDatabases(string folder)
        {
            this.folder = folder;
            if (Directory.Exists(folder))
                foreach (var f in Directory.GetFiles(folder, "*.xml").OrderBy(x => x, StringComparer.OrdinalIgnoreCase))
                    items.Add(AeccSurveyFigurePrefixDatabase.Load(f));
        }
        public int Count => items.Count;
        public AeccSurveyFigurePrefixDatabase Item(object index) => index is string s ? FindItem(s) : items[Convert.ToInt32(index)];
        public AeccSurveyFigurePrefixDatabase FindItem(string name) =>
            items.FirstOrDefault(d => string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("Figure prefix database not found: " + name);
        public AeccSurveyFigurePrefixDatabase Create(string name)
        {
            if (string.IsNullOrWhiteSpace(name) || items.Any(d => string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase)))
                throw new COMException("Cannot create figure prefix database: " + name);
            var d = new AeccSurveyFigurePrefixDatabase(name) { Changed = true };
            items.Add(d);
            return d;
        }
        public void Remove(string name) { var d = FindItem(name); items.Remove(d); removed.Add(d.Name); }
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
        internal void Save()
        {
            Directory.CreateDirectory(folder);
            foreach (var n in removed) File.Delete(Path.Combine(folder, n + ".xml"));
            removed.Clear();
            foreach (var d in items.Where(d => d.Changed)) d.Write(Path.Combine(folder, d.Name + ".xml"));
        }
    }

    /// <summary>A figure prefix database: its prefixes by ID.</summary>
    public partial class AeccSurveyFigurePrefixDatabase : IEnumerable
    {
        readonly List<AeccSurveyFigurePrefix> items = new List<AeccSurveyFigurePrefix>();
        int nextId = 1;
        internal bool Changed;
        internal AeccSurveyFigurePrefixDatabase(string name) { Name = name; }
        public string Name { get; }
        public int Count => items.Count;
        public AeccSurveyFigurePrefix Create(string name)
        {
            if (string.IsNullOrEmpty(name) || items.Any(p => p.Name == name)) throw new COMException("Cannot create figure prefix: " + name);
            var p = new AeccSurveyFigurePrefix(this, nextId++) { Name = name };
            items.Add(p); Changed = true;
            return p;
        }
        public void Remove(int id) { if (items.RemoveAll(p => p.ID == id) == 0) throw new COMException("No figure prefix with ID " + id); Changed = true; }
        /// <summary>The prefix a figure of this name takes: the longest prefix name the figure name starts with (case-insensitive); null when none.</summary>
        public AeccSurveyFigurePrefix GetMatchedFigurePrefix(string figureName) =>
            items.Where(p => p.Name.Length > 0 && figureName.StartsWith(p.Name, StringComparison.OrdinalIgnoreCase)).OrderByDescending(p => p.Name.Length).FirstOrDefault();
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();

        internal static AeccSurveyFigurePrefixDatabase Load(string file)
        {
            var root = XDocument.Load(file).Root;
            var d = new AeccSurveyFigurePrefixDatabase((string)root.Attribute("Name") ?? Path.GetFileNameWithoutExtension(file));
            foreach (var e in root.Elements("Prefix"))
                d.items.Add(new AeccSurveyFigurePrefix(d, d.nextId++)
                {
                    Name = (string)e.Attribute("Name"), IsBreakline = (bool)e.Attribute("IsBreakline"), IsLotLine = (bool)e.Attribute("IsLotLine"),
                    Layer = (string)e.Attribute("Layer"), Style = (string)e.Attribute("Style"), Site = (string)e.Attribute("Site")
                });
            return d;
        }
        internal void Write(string file)
        {
            new XDocument(new XElement("FigurePrefixDatabase", new XAttribute("Name", Name),
                items.Select(p => new XElement("Prefix", new XAttribute("Name", p.Name), new XAttribute("IsBreakline", p.IsBreakline), new XAttribute("IsLotLine", p.IsLotLine),
                    new XAttribute("Layer", p.Layer), new XAttribute("Style", p.Style), new XAttribute("Site", p.Site))))).Save(file);
            Changed = false;
        }
    }

    /// <summary>One figure prefix; Save records it in its database (written with the survey document).</summary>
    public partial class AeccSurveyFigurePrefix
    {
        readonly AeccSurveyFigurePrefixDatabase owner;
        internal AeccSurveyFigurePrefix(AeccSurveyFigurePrefixDatabase owner, int id) { this.owner = owner; ID = id; }
        public int ID { get; }
        public string Name { get; set; } = "";
        public bool IsBreakline { get; set; }
        public bool IsLotLine { get; set; }
        public string Layer { get; set; } = "0";
        public string Style { get; set; } = "Standard";
        public string Site { get; set; } = "Survey Site";
        public void Save() { owner.Changed = true; }
    }
}

namespace Autodesk.AutoCAD.Interop
{
    public partial class AcadDocument
    {
        public Autodesk.AutoCAD.Interop.Common.AcadDatabase Database => Autodesk.AutoCAD.Interop.Common.AcadDatabase.For(Document.Database);
    }
}
