// Stand-in for the host's API: Autodesk.AutoCAD.EditorInput - the command line. Prompts print their message and take
// the next input line: a handle or "x,y" picks an entity, "x,y[,z]" is a point, text, a keyword, an empty line is
// Enter, "*Cancel*" cancels. Selection sets and filters work over the drawing's model space.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus { None = 5000, Modeless = 5027, Other = 5028, OK = 5100, Keyword = -5005, Cancel = -5002, Error = -5001 }

    public partial class Keyword
    {
        public string GlobalName { get; set; }
        public string LocalName { get; set; }
        public string DisplayName { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
    }

    public partial class KeywordCollection : IEnumerable
    {
        readonly List<Keyword> list = new List<Keyword>();
        public string Default { get; set; }
        public int Count => list.Count;
        public Keyword this[int i] => list[i];
        public void Add(string globalName) => Add(globalName, globalName, globalName, true, true);
        public void Add(string globalName, string localName) => Add(globalName, localName, localName, true, true);
        public void Add(string globalName, string localName, string displayName) => Add(globalName, localName, displayName, true, true);
        public void Add(string globalName, string localName, string displayName, bool visible, bool enabled)
            => list.Add(new Keyword { GlobalName = globalName, LocalName = localName, DisplayName = displayName, Visible = visible, Enabled = enabled });
        public void Clear() => list.Clear();
        public IEnumerator GetEnumerator() => list.GetEnumerator();
        /// <summary>
        /// The argument is ignored in this stub, and keywords whose Visible is false are still
        /// listed, whereas AutoCAD leaves hidden keywords out of the displayed list.
        /// </summary>
        public string GetDisplayString(bool showNoDefault) => list.Count == 0 ? "" : " [" + string.Join("/", list.Select(k => k.DisplayName)) + "]";
        /// <summary>The global name of the keyword the reply stands for (whole name or a leading part), else null.</summary>
        internal string Match(string reply)
        {
            if (string.IsNullOrEmpty(reply)) return null;
            reply = reply.TrimStart('_');
            var k = list.FirstOrDefault(x => string.Equals(x.LocalName, reply, StringComparison.OrdinalIgnoreCase) || string.Equals(x.GlobalName, reply, StringComparison.OrdinalIgnoreCase))
                ?? list.FirstOrDefault(x => x.LocalName.StartsWith(reply, StringComparison.OrdinalIgnoreCase));
            return k?.GlobalName;
        }
    }

    public abstract partial class PromptOptions
    {
        public string Message { get; set; } = "";
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        public bool IsReadOnly => false;
        protected PromptOptions(string message) { Message = message; }
        public void SetMessageAndKeywords(string messageAndKeywords, string globalKeywords)
        {
            var m = Regex.Match(messageAndKeywords ?? "", @"\[([^\]]*)\]");
            Message = messageAndKeywords;
            AppendKeywordsToMessage = false;
            var locals = m.Success ? m.Groups[1].Value.Split('/') : new string[0];
            var globals = (globalKeywords ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < globals.Length; i++) Keywords.Add(globals[i], i < locals.Length ? locals[i] : globals[i]);
        }
        internal string Text => Message + (AppendKeywordsToMessage ? Keywords.GetDisplayString(true) : "");
    }

    public partial class PromptEntityOptions : PromptOptions
    {
        internal readonly List<(Type type, bool exact)> allowed = new List<(Type, bool)>();
        internal string reject = "";
        public bool AllowNone { get; set; }
        /// <summary>
        /// GetEntity never reads this in this stub, so entities on locked layers are accepted
        /// whatever its value, unlike AutoCAD, which rejects them while it is false.
        /// </summary>
        public bool AllowObjectOnLockedLayer { get; set; }
        public PromptEntityOptions(string message) : base(message) { }
        public PromptEntityOptions(string messageAndKeywords, string globalKeywords) : base("") { SetMessageAndKeywords(messageAndKeywords, globalKeywords); }
        public void SetRejectMessage(string message) { reject = message; }
        public void AddAllowedClass(Type type, bool exactMatch) { allowed.Add((type, exactMatch)); }
        public void RemoveAllowedClass(Type type) { allowed.RemoveAll(a => a.type == type); }
        internal bool Allows(DBObject o) => allowed.Count == 0 || allowed.Any(a => a.exact ? o.GetType() == a.type : a.type.IsInstanceOfType(o));
    }

    public partial class PromptNestedEntityOptions : PromptEntityOptions
    {
        public PromptNestedEntityOptions(string message) : base(message) { }
    }

    public partial class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }
        public PromptPointOptions(string messageAndKeywords, string globalKeywords) : base("") { SetMessageAndKeywords(messageAndKeywords, globalKeywords); }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }
        public bool LimitsChecked { get; set; }
    }

    public partial class PromptCornerOptions : PromptPointOptions
    {
        public PromptCornerOptions(string message, Point3d basePoint) : base(message) { BasePoint = basePoint; }
    }

    public partial class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; } = "";
        public bool UseDefaultValue { get; set; }
    }

    public partial class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string message) : base(message) { }
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base("") { SetMessageAndKeywords(messageAndKeywords, globalKeywords); }
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }
    }

    public partial class PromptNumericalOptions : PromptOptions
    {
        public PromptNumericalOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowZero { get; set; } = true;
        public bool AllowNegative { get; set; } = true;
        public bool AllowArbitraryInput { get; set; }
        public bool UseDefaultValue { get; set; }
    }

    public partial class PromptDoubleOptions : PromptNumericalOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
        public double DefaultValue { get; set; }
    }
    public partial class PromptDistanceOptions : PromptDoubleOptions
    {
        public PromptDistanceOptions(string message) : base(message) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
        public bool Only2d { get; set; }
    }
    public partial class PromptAngleOptions : PromptDoubleOptions
    {
        public PromptAngleOptions(string message) : base(message) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
    }
    public partial class PromptIntegerOptions : PromptNumericalOptions
    {
        public PromptIntegerOptions(string message) : base(message) { }
        public int DefaultValue { get; set; }
        public int LowerLimit { get; set; } = int.MinValue;
        public int UpperLimit { get; set; } = int.MaxValue;
    }

    public partial class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; } = "Select objects: ";
        public string MessageForRemoval { get; set; } = "Remove objects: ";
        public bool SingleOnly { get; set; }
        public bool SinglePickInSpace { get; set; }
        public bool AllowDuplicates { get; set; }
        public bool RejectObjectsFromNonCurrentSpace { get; set; }
        public bool RejectObjectsOnLockedLayers { get; set; }
        public bool RejectPaperspaceViewport { get; set; }
        public bool SelectEverythingInAperture { get; set; }
        public bool AllowSubSelections { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        /// <summary>
        /// keywordList is ignored in this stub, so each keyword's local and display names are its
        /// global name, whereas AutoCAD takes the local names from keywordList.
        /// </summary>
        public void SetKeywords(string keywordList, string globalKeywords) { foreach (var k in (globalKeywords ?? "").Split(' ')) if (k != "") Keywords.Add(k); }
        public event SelectionTextInputEventHandler KeywordInput;
        internal SelectionTextInputEventArgs RaiseKeyword(string k) { if (KeywordInput == null) return null; var a = new SelectionTextInputEventArgs(k); KeywordInput(this, a); return a; }
    }
    public delegate void SelectionTextInputEventHandler(object sender, SelectionTextInputEventArgs e);
    public partial class SelectionTextInputEventArgs : EventArgs
    {
        public string Input { get; }
        public SelectionTextInputEventArgs(string input) { Input = input; }
        public void AddObjects(ObjectId[] ids) { Added.AddRange(ids); }
        internal List<ObjectId> Added { get; } = new List<ObjectId>();
    }

    public partial class PromptResult
    {
        public PromptStatus Status { get; internal set; }
        public string StringResult { get; internal set; } = "";
        internal PromptResult(PromptStatus s, string text) { Status = s; StringResult = text ?? ""; }
        public override string ToString() => "(" + Status + "," + StringResult + ")";
    }
    public partial class PromptEntityResult : PromptResult
    {
        public ObjectId ObjectId { get; internal set; }
        public Point3d PickedPoint { get; internal set; }
        internal PromptEntityResult(PromptStatus s, string text) : base(s, text) { }
    }
    public partial class PromptNestedEntityResult : PromptEntityResult
    {
        internal PromptNestedEntityResult(PromptStatus s, string text) : base(s, text) { }
        /// <summary>
        /// Always an empty array and an identity transform in this stub, because GetNestedEntity
        /// only picks top-level entities of the current space; in AutoCAD these give the block
        /// references that contain the picked entity and the transform through them.
        /// </summary>
        public ObjectId[] GetContainers() => new ObjectId[0];
        public Matrix3d Transform => Matrix3d.Identity;
    }
    public partial class PromptPointResult : PromptResult
    {
        public Point3d Value { get; internal set; }
        internal PromptPointResult(PromptStatus s, string text) : base(s, text) { }
    }
    public partial class PromptDoubleResult : PromptResult
    {
        public double Value { get; internal set; }
        internal PromptDoubleResult(PromptStatus s, string text) : base(s, text) { }
    }
    public partial class PromptIntegerResult : PromptResult
    {
        public int Value { get; internal set; }
        internal PromptIntegerResult(PromptStatus s, string text) : base(s, text) { }
    }
    public partial class PromptSelectionResult
    {
        public PromptStatus Status { get; }
        public SelectionSet Value { get; }
        internal PromptSelectionResult(PromptStatus s, SelectionSet v) { Status = s; Value = v; }
    }

    public enum SelectionMethod { Unavailable = -1, NonGraphical = 0, PickPoint = 1, Window = 2, Crossing = 3, Fence = 4, SubEntity = 5 }

    public partial class SelectedObject
    {
        public ObjectId ObjectId { get; }
        /// <summary>
        /// Always PickPoint in this stub, even for entities gathered by ALL, a window or a keyword
        /// handler, whereas AutoCAD reports how each object was actually selected.
        /// </summary>
        public SelectionMethod SelectionMethod => SelectionMethod.PickPoint;
        public SelectedObject(ObjectId id) { ObjectId = id; }
    }

    public partial class SelectionSet : IEnumerable
    {
        readonly List<ObjectId> ids;
        internal SelectionSet(IEnumerable<ObjectId> ids) { this.ids = ids.Distinct().ToList(); }
        public static SelectionSet FromObjectIds(ObjectId[] ids) => new SelectionSet(ids);
        public int Count => ids.Count;
        public SelectedObject this[int i] => new SelectedObject(ids[i]);
        public ObjectId[] GetObjectIds() => ids.ToArray();
        public IEnumerator GetEnumerator() => ids.Select(i => new SelectedObject(i)).ToList().GetEnumerator();
    }

    public partial class SelectionFilter
    {
        readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] value) { values = value ?? new TypedValue[0]; }
        public TypedValue[] GetFilter() => values;

        /// <summary>Whether the entity passes the filter: DXF name (0), layer (8) and other plain codes, with -4 &lt;OR/&lt;AND/&lt;NOT groups.</summary>
        internal bool Matches(DBObject o)
        {
            int i = 0;
            return Group(o, ref i, "AND", null);
        }
        bool Group(DBObject o, ref int i, string op, string close)
        {
            var results = new List<bool>();
            while (i < values.Length)
            {
                var tv = values[i++];
                if (tv.TypeCode == (short)DxfCode.Operator)
                {
                    var s = (tv.Value as string ?? "").Trim().ToUpperInvariant();
                    if (s.StartsWith("<")) results.Add(Group(o, ref i, s.Substring(1), s.Substring(1) + ">"));
                    else break; // the closing operator of this group
                }
                else results.Add(Test(o, tv));
            }
            switch (op)
            {
                case "OR": return results.Any(r => r);
                case "NOT": return !results.All(r => r);
                case "XOR": return results.Count(r => r) == 1;
                default: return results.All(r => r);
            }
        }
        static bool Test(DBObject o, TypedValue tv)
        {
            // Only codes 0, 8, 62 and 2 are tested in this stub; every other code, including 410
            // for the layout, always passes, whereas AutoCAD filters on them too.
            switch (tv.TypeCode)
            {
                case 0: return Wild.Match(o.GetRXClass().DxfName, tv.Value as string);
                case 8: return o is Entity e && Wild.Match(e.Layer, tv.Value as string);
                case 62: return o is Entity c && c.ColorIndex == Convert.ToInt32(tv.Value);
                case 410: return true;
                case 2: return o is BlockReference b && Wild.Match(b.Name, tv.Value as string);
                default: return true;
            }
        }
    }

    /// <summary>Wildcard match as the host's command line does it: comma alternatives, * and ?, no case.</summary>
    public static class Wild
    {
        public static bool Match(string text, string pattern)
        {
            if (pattern == null) return true;
            foreach (var alt in pattern.Split(','))
            {
                var rx = "^" + Regex.Escape(alt.Trim()).Replace("\\*", ".*").Replace("\\?", ".").Replace("\\#", "[0-9]").Replace("@", "[A-Za-z]") + "$";
                bool neg = alt.StartsWith("~");
                if (neg) rx = "^" + rx.Substring(2);
                if (Regex.IsMatch(text ?? "", rx, RegexOptions.IgnoreCase) != neg) return true;
            }
            return false;
        }
    }

    /// <summary>The command line of a document.</summary>
    public partial class Editor
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        /// <summary>
        /// Static in this stub, so one implied selection is shared by every Editor and every
        /// document, whereas AutoCAD keeps a pickfirst set for each document.
        /// </summary>
        internal static List<ObjectId> impliedSelection = new List<ObjectId>();
        public Document Document { get; }
        internal Editor(Document d) { Document = d; }
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;
        /// <summary>
        /// Fixed values in this stub (quiescent, never dragging), whereas in AutoCAD they change
        /// while a command or a drag is in progress.
        /// </summary>
        public bool IsQuiescent => true;
        public bool IsDragging => false;
        public bool UseCommandLineInterface => true;

        public void WriteMessage(string message) => Console.Write(message);
        public void WriteMessage(string format, params object[] args) => Console.Write(args == null || args.Length == 0 ? format : string.Format(format, args));
        /// <summary>Regenerates the drawing as the host's REGEN command does.</summary>
        public void Regen() => HostRunner.BuiltIns["REGEN"]();
        /// <summary>
        /// These do nothing in this stub, whereas AutoCAD refreshes the display or copies viewport
        /// settings between the screen and the database.
        /// </summary>
        public void UpdateScreen() { }
        public void UpdateTiledViewportsFromDatabase() { }
        public void UpdateTiledViewportsInDatabase() { }

        Database Db => Document.Database;
        static string Ask(string prompt)
        {
            Console.Write(prompt);
            var s = HostInput.ReadLine();
            Console.WriteLine(s == null ? "*Cancel*" : s);
            return s;
        }
        static bool Cancelled(string s) => s == null || s.Trim().Equals("*Cancel*", StringComparison.OrdinalIgnoreCase);

        public static bool TryParsePoint(string s, out Point3d p)
        {
            p = Point3d.Origin;
            var parts = (s ?? "").Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var n = new double[3];
            for (int i = 0; i < parts.Length; i++) if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, Inv, out n[i])) return false;
            p = new Point3d(n[0], n[1], n[2]);
            return true;
        }

        /// <summary>The entity a reply stands for: a handle (hex) or the entity nearest to "x,y" (within 1 unit).</summary>
        internal ObjectId Pick(string reply, out Point3d picked)
        {
            picked = Point3d.Origin;
            if (TryParsePoint(reply, out var p))
            {
                picked = p;
                ObjectId best = ObjectId.Null; double bd = 1.0;
                foreach (var e in ModelSpaceEntities())
                {
                    double d = Distance(e, p);
                    if (d <= bd) { bd = d; best = e.ObjectId; }
                }
                return best;
            }
            if (long.TryParse(reply.Trim(), NumberStyles.HexNumber, Inv, out var h) && Db.objects.TryGetValue(h, out var o) && !o.IsErased && o is Entity en)
            {
                picked = en.Outline().DefaultIfEmpty(Point3d.Origin).First();
                return o.ObjectId;
            }
            return ObjectId.Null;
        }

        static double Distance(Entity e, Point3d p)
        {
            var pts = e.Outline().ToList();
            if (pts.Count == 0) return double.MaxValue;
            var q = new Point2d(p.X, p.Y);
            double best = pts.Min(x => new Point2d(x.X, x.Y).GetDistanceTo(q));
            for (int i = 0; i + 1 < pts.Count; i++)
                best = Math.Min(best, new LineSegment2d(new Point2d(pts[i].X, pts[i].Y), new Point2d(pts[i + 1].X, pts[i + 1].Y)).GetDistanceTo(q));
            return best;
        }

        internal IEnumerable<Entity> ModelSpaceEntities()
        {
            var ms = (BlockTableRecord)Db.objects[Db.CurrentSpaceId.h];
            foreach (ObjectId id in ms) if (Db.objects[id.h] is Entity e) yield return e;
        }

        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            while (true)
            {
                var s = Ask(options.Text);
                if (Cancelled(s)) return new PromptEntityResult(PromptStatus.Cancel, "");
                if (s.Trim() == "") return new PromptEntityResult(options.AllowNone ? PromptStatus.None : PromptStatus.Error, "");
                var k = options.Keywords.Match(s.Trim());
                if (k != null && !TryParsePoint(s, out _)) return new PromptEntityResult(PromptStatus.Keyword, k);
                var id = Pick(s, out var picked);
                if (id.IsNull) { WriteMessage("\nNothing selected.\n"); continue; }
                if (!options.Allows(Db.objects[id.h])) { WriteMessage(options.reject); continue; }
                return new PromptEntityResult(PromptStatus.OK, "") { ObjectId = id, PickedPoint = picked };
            }
        }
        public PromptNestedEntityResult GetNestedEntity(PromptNestedEntityOptions options)
        {
            var r = GetEntity(options);
            return new PromptNestedEntityResult(r.Status, r.StringResult) { ObjectId = r.ObjectId, PickedPoint = r.PickedPoint };
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                var s = Ask(options.Text);
                if (Cancelled(s)) return new PromptPointResult(PromptStatus.Cancel, "");
                if (s.Trim() == "") return new PromptPointResult(options.AllowNone ? PromptStatus.None : PromptStatus.Error, "");
                if (TryParsePoint(s, out var p)) return new PromptPointResult(PromptStatus.OK, "") { Value = p };
                var k = options.Keywords.Match(s.Trim());
                if (k != null) return new PromptPointResult(PromptStatus.Keyword, k);
                if (options.AllowArbitraryInput) return new PromptPointResult(PromptStatus.Keyword, s);
                WriteMessage("\nPoint or option keyword required.\n");
            }
        }
        public PromptPointResult GetCorner(PromptCornerOptions options) => GetPoint(options);

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions options)
        {
            var s = Ask(options.Text);
            if (Cancelled(s)) return new PromptResult(PromptStatus.Cancel, "");
            if (s == "" && options.UseDefaultValue) s = options.DefaultValue;
            if (!options.AllowSpaces && s.Contains(" ")) s = s.Substring(0, s.IndexOf(' '));
            return new PromptResult(PromptStatus.OK, s);
        }

        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            var o = new PromptKeywordOptions(message); foreach (var k in globalKeywords) o.Keywords.Add(k);
            return GetKeywords(o);
        }
        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                var s = Ask(options.Text);
                if (Cancelled(s)) return new PromptResult(PromptStatus.Cancel, "");
                if (s.Trim() == "")
                {
                    if (options.Keywords.Default != null) return new PromptResult(PromptStatus.OK, options.Keywords.Default);
                    if (options.AllowNone) return new PromptResult(PromptStatus.None, "");
                    continue;
                }
                var k = options.Keywords.Match(s.Trim());
                if (k != null) return new PromptResult(PromptStatus.OK, k);
                if (options.AllowArbitraryInput) return new PromptResult(PromptStatus.OK, s);
                WriteMessage("\nInvalid option keyword.\n");
            }
        }

        PromptDoubleResult Number(PromptDoubleOptions options)
        {
            while (true)
            {
                var s = Ask(options.Text);
                if (Cancelled(s)) return new PromptDoubleResult(PromptStatus.Cancel, "");
                if (s.Trim() == "")
                {
                    if (options.UseDefaultValue) return new PromptDoubleResult(PromptStatus.OK, "") { Value = options.DefaultValue };
                    if (options.AllowNone) return new PromptDoubleResult(PromptStatus.None, "");
                    continue;
                }
                if (double.TryParse(s.Trim(), NumberStyles.Float, Inv, out var d))
                {
                    if (d == 0 && !options.AllowZero) { WriteMessage("\nValue must be nonzero.\n"); continue; }
                    if (d < 0 && !options.AllowNegative) { WriteMessage("\nValue must be positive.\n"); continue; }
                    return new PromptDoubleResult(PromptStatus.OK, "") { Value = d };
                }
                var k = options.Keywords.Match(s.Trim());
                if (k != null) return new PromptDoubleResult(PromptStatus.Keyword, k);
                WriteMessage("\nRequires numeric value.\n");
            }
        }
        public PromptDoubleResult GetDouble(string message) => Number(new PromptDoubleOptions(message));
        public PromptDoubleResult GetDouble(PromptDoubleOptions options) => Number(options);
        /// <summary>
        /// Only a typed number is accepted in this stub: BasePoint, UseBasePoint and Only2d are
        /// ignored, whereas AutoCAD also lets the user pick points and returns the distance between
        /// them.
        /// </summary>
        public PromptDoubleResult GetDistance(string message) => Number(new PromptDistanceOptions(message));
        public PromptDoubleResult GetDistance(PromptDistanceOptions options) => Number(options);
        public PromptDoubleResult GetAngle(string message) => GetAngle(new PromptAngleOptions(message));
        public PromptDoubleResult GetAngle(PromptAngleOptions options)
        {
            var r = Number(options);
            if (r.Status == PromptStatus.OK) r.Value = r.Value * Math.PI / 180; // degrees typed, radians returned
            return r;
        }
        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));
        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            while (true)
            {
                var s = Ask(options.Text);
                if (Cancelled(s)) return new PromptIntegerResult(PromptStatus.Cancel, "");
                if (s.Trim() == "")
                {
                    if (options.UseDefaultValue) return new PromptIntegerResult(PromptStatus.OK, "") { Value = options.DefaultValue };
                    if (options.AllowNone) return new PromptIntegerResult(PromptStatus.None, "");
                    continue;
                }
                if (int.TryParse(s.Trim(), NumberStyles.Integer, Inv, out var n) && n >= options.LowerLimit && n <= options.UpperLimit)
                    return new PromptIntegerResult(PromptStatus.OK, "") { Value = n };
                var k = options.Keywords.Match(s.Trim());
                if (k != null) return new PromptIntegerResult(PromptStatus.Keyword, k);
                WriteMessage("\nRequires an integer value.\n");
            }
        }

        /// <summary>Selection: each input line is a handle, "x,y" (the entity there), "ALL", or a keyword; an empty line ends it.</summary>
        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions(), null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(new PromptSelectionOptions(), filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options) => GetSelection(options, null);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            var ids = new List<ObjectId>();
            while (true)
            {
                var s = Ask(options.MessageForAdding.Contains("[") ? options.MessageForAdding : options.MessageForAdding + options.Keywords.GetDisplayString(true));
                if (Cancelled(s)) return new PromptSelectionResult(PromptStatus.Cancel, null);
                s = s.Trim();
                if (s == "") break;
                foreach (var item in s.Split(new[] { ' ', ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (item.Equals("ALL", StringComparison.OrdinalIgnoreCase)) { ids.AddRange(ModelSpaceEntities().Where(e => filter == null || filter.Matches(e)).Select(e => e.ObjectId)); continue; }
                    var k = options.Keywords.Match(item);
                    if (k != null && !TryParsePoint(item, out _))
                    {
                        var added = options.RaiseKeyword(k);
                        if (added != null) ids.AddRange(added.Added);
                        continue;
                    }
                    var id = Pick(item, out _);
                    if (id.IsNull || (filter != null && !filter.Matches(Db.objects[id.h]))) continue;
                    ids.Add(id);
                }
                WriteMessage(ids.Count + " found\n");
                if (options.SingleOnly && ids.Count > 0) break;
            }
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }

        public PromptSelectionResult SelectAll() => SelectAll(null);
        public PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            var ids = ModelSpaceEntities().Where(e => filter == null || filter.Matches(e)).Select(e => e.ObjectId).ToList();
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
        PromptSelectionResult Window(Point3d a, Point3d b, SelectionFilter filter, bool crossing)
        {
            double x0 = Math.Min(a.X, b.X), x1 = Math.Max(a.X, b.X), y0 = Math.Min(a.Y, b.Y), y1 = Math.Max(a.Y, b.Y);
            bool In(Point3d p) => p.X >= x0 && p.X <= x1 && p.Y >= y0 && p.Y <= y1;
            var ids = ModelSpaceEntities().Where(e => (filter == null || filter.Matches(e)))
                .Where(e => { var pts = e.Outline().ToList(); return pts.Count > 0 && (crossing ? pts.Any(In) : pts.All(In)); }).Select(e => e.ObjectId).ToList();
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
        public PromptSelectionResult SelectWindow(Point3d a, Point3d b) => Window(a, b, null, false);
        public PromptSelectionResult SelectWindow(Point3d a, Point3d b, SelectionFilter filter) => Window(a, b, filter, false);
        public PromptSelectionResult SelectCrossingWindow(Point3d a, Point3d b) => Window(a, b, null, true);
        public PromptSelectionResult SelectCrossingWindow(Point3d a, Point3d b, SelectionFilter filter) => Window(a, b, filter, true);
        public PromptSelectionResult SelectImplied()
        {
            var ids = impliedSelection.Where(i => i.IsValid && !i.IsErased).ToList();
            return ids.Count == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }
        public void SetImpliedSelection(ObjectId[] ids) { impliedSelection = (ids ?? new ObjectId[0]).ToList(); }
        public void SetImpliedSelection(SelectionSet set) { impliedSelection = set == null ? new List<ObjectId>() : set.GetObjectIds().ToList(); }
        /// <summary>
        /// Gives the implied selection in this stub, whereas AutoCAD gives the previous selection
        /// set.
        /// </summary>
        public PromptSelectionResult SelectPrevious() => SelectImplied();

        /// <summary>Runs a command with its arguments as the following input items (strings, numbers, ObjectIds, points).</summary>
        public void Command(params object[] parameters)
        {
            if (parameters == null || parameters.Length == 0) return;
            HostInput.PushFront(parameters.Skip(1).Select(ToInput).ToList());
            HostRunner.Execute(ToInput(parameters[0]));
        }
        public System.Threading.Tasks.Task CommandAsync(params object[] parameters) { Command(parameters); return System.Threading.Tasks.Task.FromResult(0); }

        internal static string ToInput(object o)
        {
            switch (o)
            {
                case null: return "";
                case ObjectId id: return id.Handle.ToString();
                case Point3d p: return p.X.ToString("R", Inv) + "," + p.Y.ToString("R", Inv) + "," + p.Z.ToString("R", Inv);
                case Point2d p: return p.X.ToString("R", Inv) + "," + p.Y.ToString("R", Inv);
                case double d: return d.ToString("R", Inv);
                case IFormattable f: return f.ToString(null, Inv);
                default: return o.ToString();
            }
        }
    }
}
