// Stand-in for the host's API: the survey databases of the survey working folder, each a plain XML file
// <WorkingFolder>/<name>/Survey.xml (<SurveyDatabase><Figure ID Name Description Handle><Point X Y Z/></Figure>
// <Point Number ID/></SurveyDatabase>), their points and user-defined properties (COM faces), and the host commands
// OPENSURVEYDATABASE (Toolspace's "Open for edit") and UPDATESVFIGUREFROMDWG.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AECC.Interop.Survey
{
    public partial class AeccSurveyProjects
    {
        /// <summary>The survey databases found in the working folder.</summary>
        public AeccSurveyProjects()
        {
            var folder = Autodesk.AECC.Interop.UiSurvey.AeccSurveyApplication.WorkingFolder;
            if (!Directory.Exists(folder)) return;
            foreach (var d in Directory.GetDirectories(folder).OrderBy(x => x, StringComparer.OrdinalIgnoreCase))
                if (File.Exists(Path.Combine(d, "Survey.xml"))) items.Add(AeccSurveyProject.Load(Path.Combine(d, "Survey.xml")));
        }
        public AeccSurveyProject Item(object index) => index is string s ? items.First(p => p.Name == s) : items[Convert.ToInt32(index)];
    }

    public partial class AeccSurveyProject
    {
        internal string file;
        internal readonly List<int> pointNumbers = new List<int>();
        internal static AeccSurveyProject Load(string file)
        {
            var root = XDocument.Load(file).Root;
            var p = new AeccSurveyProject { file = file, Name = (string)root.Attribute("Name") ?? Path.GetFileName(Path.GetDirectoryName(file)) };
            foreach (var f in root.Elements("Figure"))
                p.Figures.Add(new AeccSurveyFigure
                {
                    ID = (int)f.Attribute("ID"), Name = (string)f.Attribute("Name") ?? "", Description = (string)f.Attribute("Description") ?? "",
                    DrawingHandle = long.Parse((string)f.Attribute("Handle") ?? "0", System.Globalization.NumberStyles.HexNumber),
                    Points = f.Elements("Point").Select(e => new Point3d((double)e.Attribute("X"), (double)e.Attribute("Y"), (double)e.Attribute("Z"))).ToList()
                });
            foreach (var e in root.Elements("Point")) p.pointNumbers.Add((int)e.Attribute("Number"));
            return p;
        }
        /// <summary>Writes the survey database back to its file.</summary>
        public void Save()
        {
            new XDocument(new XElement("SurveyDatabase", new XAttribute("Name", Name),
                Figures.Select(f => new XElement("Figure", new XAttribute("ID", f.ID), new XAttribute("Name", f.Name), new XAttribute("Description", f.Description ?? ""),
                    new XAttribute("Handle", f.DrawingHandle.ToString("X")),
                    f.Points.Select(q => new XElement("Point", new XAttribute("X", q.X), new XAttribute("Y", q.Y), new XAttribute("Z", q.Z))))),
                pointNumbers.Select(n => new XElement("Point", new XAttribute("Number", n))))).Save(file);
        }
        public int[] GetPointNumbers() => pointNumbers.ToArray();
        public AeccSurveyPoint GetPointByNumber(int number) => pointNumbers.Contains(number) ? new AeccSurveyPoint { ID = number, Number = number } : throw new System.Runtime.InteropServices.COMException("No survey point " + number);
    }

    public partial class AeccSurveyFigure
    {
        public string Description { get; set; } = "";
        public List<Point3d> Points { get; set; } = new List<Point3d>();
    }

    public partial class AeccSurveyPoint
    {
        public int ID { get; set; }
        public int Number { get; set; }
    }

    public partial class AeccSurveyDatabase
    {
        public Autodesk.AECC.Interop.Land.AeccUserDefinedPropertyClassifications PointUserDefinedPropertyClassifications { get; } = new Autodesk.AECC.Interop.Land.AeccUserDefinedPropertyClassifications();
    }

    /// <summary>The host commands over survey databases.</summary>
    internal static class SurveyCommands
    {
        static Autodesk.AECC.Interop.UiSurvey.AeccSurveyDocument SurveyDoc => Autodesk.AECC.Interop.UiSurvey.AeccSurveyDocument.For(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument);

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            HostRunner.BuiltIns["OPENSURVEYDATABASE"] = () =>
            {
                Console.Write("Survey database name: ");
                var name = HostInput.ReadLine(); Console.WriteLine(name);
                var p = SurveyDoc.Projects.OfType<AeccSurveyProject>().FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (p == null) { Console.WriteLine("Survey database not found: " + name); return; }
                foreach (AeccSurveyProject o in SurveyDoc.Projects) o.Close();
                p.Open();
                Console.WriteLine("Survey database open for edit: " + p.Name);
            };
            HostRunner.BuiltIns["UPDATESVFIGUREFROMDWG"] = UpdateFigureFromDrawing;
        }

        /// <summary>Writes a drawing figure's name, description and points to its figure in the open survey database.</summary>
        static void UpdateFigureFromDrawing()
        {
            Console.Write("Select figure: ");
            var reply = HostInput.ReadLine(); Console.WriteLine(reply);
            var db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database;
            if (!long.TryParse(reply ?? "", System.Globalization.NumberStyles.HexNumber, null, out var h) || !db.TryGetObjectId(new Handle(h), out var id)
                || !(id.Open(OpenMode.ForRead) is Autodesk.Civil.DatabaseServices.SurveyFigure fig)) { Console.WriteLine("Not a survey figure."); return; }
            var project = SurveyDoc.CurrentProject;
            if (project == null) { Console.WriteLine("Warning: no survey database is open for edit; figure " + fig.Name + " not updated."); return; }
            var f = project.Figures.FirstOrDefault(x => x.DrawingHandle == h);
            if (f == null) { Console.WriteLine("Warning: figure " + fig.Name + " is not in survey database " + project.Name + "."); return; }
            f.Name = fig.Name; f.Description = fig.Description; f.Points = fig.GetPoints().ToList();
            project.Save();
            Console.WriteLine("Figure " + fig.Name + " updated in survey database " + project.Name + ".");
        }
    }
}

namespace Autodesk.AECC.Interop.Land
{
    public enum AeccUDPPropertyFieldType { aeccUDPPropertyFieldTypeDouble = 0, aeccUDPPropertyFieldTypeInteger = 1, aeccUDPPropertyFieldTypeString = 2 }

    public partial class AeccUserDefinedProperty
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public AeccUDPPropertyFieldType FieldType { get; set; }
    }

    public partial class AeccUserDefinedProperties : IEnumerable
    {
        readonly List<AeccUserDefinedProperty> items = new List<AeccUserDefinedProperty>();
        public int Count => items.Count;
        /// <summary>
        /// This stub keeps only the name, description and field type and ignores the default,
        /// bounds and enumeration arguments, which the real call stores on the new property as its
        /// default value and limits.
        /// </summary>
        public AeccUserDefinedProperty Add(string name, string description, AeccUDPPropertyFieldType fieldType, bool useDefault, bool useLowerBound, object lowerBound, bool lowerInclusive, bool useUpperBound, object upperBound, bool upperInclusive, object defaultValue, object enumValues)
        {
            var p = new AeccUserDefinedProperty { Name = name, Description = description, FieldType = fieldType };
            items.Add(p); return p;
        }
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }

    public partial class AeccUserDefinedPropertyClassification
    {
        public string Name { get; set; } = "";
        public AeccUserDefinedProperties UserDefinedProperties { get; } = new AeccUserDefinedProperties();
    }

    public partial class AeccUserDefinedPropertyClassifications : IEnumerable
    {
        readonly List<AeccUserDefinedPropertyClassification> items = new List<AeccUserDefinedPropertyClassification>();
        public int Count => items.Count;
        public AeccUserDefinedPropertyClassification Add(string name) { var c = new AeccUserDefinedPropertyClassification { Name = name }; items.Add(c); return c; }
        public AeccUserDefinedPropertyClassification Item(object index) => index is string s ? items.First(c => c.Name == s) : items[Convert.ToInt32(index)];
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }

    /// <summary>The COM face of a COGO point.</summary>
    public partial class AeccPoint
    {
        internal ObjectId id;
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        public long ObjectID => id.OldId;
        public void Update() { }
        /// <summary>
        /// Values live only in this object's dictionary, keyed by property name, so they never
        /// reach the drawing and are lost when a new AeccPoints is built; the real API stores them
        /// on the COGO point itself.
        /// </summary>
        public void SetUserDefinedPropertyValue(AeccUserDefinedProperty property, object value) { values[property.Name] = value; }
        public object GetUserDefinedPropertyValue(AeccUserDefinedProperty property) => values.TryGetValue(property.Name, out var v) ? v : null;
    }

    public partial class AeccPoints : IEnumerable
    {
        readonly List<AeccPoint> items;
        internal AeccPoints(Database db) { items = db.AllObjects.OfType<Autodesk.Civil.DatabaseServices.CogoPoint>().Select(p => new AeccPoint { id = p.ObjectId }).ToList(); }
        public int Count => items.Count;
        public AeccPoint Item(object index) => items[Convert.ToInt32(index)];
        public IEnumerator GetEnumerator() => items.ToList().GetEnumerator();
    }
}
