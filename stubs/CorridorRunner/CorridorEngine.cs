// Stand-in for the Civil 3D host: the corridor engine's part, no more. It loads a subassembly library, creates a
// subassembly by class name, asks it for its logical names and parameters, fills a CorridorState from a drawing's
// alignment and surfaces and from given parameter and target values, and has it draw in Layout and Design mode.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;

namespace CorridorRunner
{
    /// <summary>What the engine hands a subassembly besides its defaults: values and targets by name.</summary>
    public class CorridorInput
    {
        public Dictionary<string, string> Longs = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public Dictionary<string, string> Doubles = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public Dictionary<string, string> Strings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Logical name -> surface name in the drawing.</summary>
        public Dictionary<string, string> Surfaces = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Logical name -> offset, or "station:offset;station:offset".</summary>
        public Dictionary<string, string> OffsetTargets = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Logical name -> elevation, or "station:elevation;station:elevation".</summary>
        public Dictionary<string, string> ElevationTargets = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Marked point name -> "x,y,z" in the drawing.</summary>
        public Dictionary<string, string> MarkedPoints = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    }

    public class CorridorEngine
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        public System.Reflection.Assembly Library { get; private set; }
        public Database Drawing { get; private set; }
        public ObjectId AlignmentId { get; set; }
        public double RegionStart { get; set; }
        public double RegionEnd { get; set; }
        public CorridorInput Input { get; } = new CorridorInput();

        public CorridorEngine(System.Reflection.Assembly library)
        {
            Library = library;
            // The host always has a working drawing; without a drawing file it is an empty one.
            if (HostApplicationServices.WorkingDatabase == null) HostApplicationServices.WorkingDatabase = new Database(true, true);
        }
        public static CorridorEngine Load(string libraryPath) => new CorridorEngine(System.Reflection.Assembly.LoadFrom(libraryPath));

        /// <summary>Reads the drawing, makes it the working database and takes its alignment (the named one, or the first).</summary>
        public void OpenDrawing(string path, string alignmentName = null)
        {
            var db = new Database(false, true);
            db.ReadDwgFile(path, System.IO.FileShare.Read, true, "");
            UseDrawing(db, alignmentName);
        }

        public void UseDrawing(Database db, string alignmentName = null)
        {
            Drawing = db;
            HostApplicationServices.WorkingDatabase = db;
            var alignment = db.AllObjects.OfType<Alignment>().FirstOrDefault(a => alignmentName == null || a.Name == alignmentName)
                ?? throw new ArgumentException("No alignment " + alignmentName + " in the drawing.");
            AlignmentId = alignment.ObjectId;
            RegionStart = alignment.StartingStation;
            RegionEnd = alignment.EndingStation;
        }

        public ObjectId SurfaceId(string name) =>
            Drawing?.AllObjects.OfType<TinSurface>().FirstOrDefault(s => s.Name == name)?.ObjectId ?? throw new ArgumentException("No surface " + name + " in the drawing.");

        public SATemplate Create(string className)
        {
            var type = Library.GetTypes().FirstOrDefault(t => t.Name == className || t.FullName == className)
                ?? throw new ArgumentException("No subassembly " + className + " in " + Library.GetName().Name);
            return (SATemplate)Activator.CreateInstance(type);
        }

        public CorridorState LogicalNames(SATemplate sa) { var cs = new CorridorState(); sa.GetLogicalNames(cs); return cs; }
        public CorridorState InputParameters(SATemplate sa) { var cs = new CorridorState(); sa.GetInputParameters(cs); return cs; }
        public CorridorState OutputParameters(SATemplate sa) { var cs = new CorridorState(); sa.GetOutputParameters(cs); return cs; }

        /// <summary>Layout: no alignment, the origin at 0,0.</summary>
        public CorridorState DrawLayout(SATemplate sa) => Draw(sa, NewState(CorridorMode.Layout, 0, 0, 0));

        /// <summary>Design at a station of the drawing's alignment, the origin at the given offset and elevation.</summary>
        public CorridorState DrawDesign(SATemplate sa, double station, double offset, double elevation) =>
            Draw(sa, NewState(CorridorMode.Design, station, offset, elevation));

        public CorridorState NewState(CorridorMode mode, double station, double offset, double elevation)
        {
            return new CorridorState
            {
                Mode = mode, CurrentStation = station, CurrentOffset = offset, CurrentElevation = elevation,
                CurrentRegionStartStation = RegionStart, CurrentRegionEndStation = RegionEnd,
                CurrentAlignmentId = mode == CorridorMode.Layout ? ObjectId.Null : AlignmentId
            };
        }

        /// <summary>Fills the state with the subassembly's defaults, the given values and targets, and has it draw.</summary>
        public CorridorState Draw(SATemplate sa, CorridorState cs)
        {
            sa.GetInputParameters(cs);
            sa.GetOutputParameters(cs);
            foreach (var kv in Input.Longs) cs.ParamsLong.Add(kv.Key, int.Parse(kv.Value, Inv));
            foreach (var kv in Input.Doubles) cs.ParamsDouble.Add(kv.Key, double.Parse(kv.Value, Inv));
            foreach (var kv in Input.Strings) cs.ParamsString.Add(kv.Key, kv.Value);
            if (cs.Mode != CorridorMode.Layout)
            {
                foreach (var kv in Input.Surfaces) cs.ParamsSurface.Add(kv.Key, SurfaceId(kv.Value));
                foreach (var kv in Input.OffsetTargets)
                {
                    var t = new WidthOffsetTarget { Name = kv.Key };
                    foreach (var (s, v) in Table(kv.Value)) { t.Stations.Add(s); t.Offsets.Add(v); }
                    cs.ParamsOffsetTarget.Add(kv.Key, t);
                }
                foreach (var kv in Input.ElevationTargets)
                {
                    var t = new SlopeElevationTarget { Name = kv.Key };
                    foreach (var (s, v) in Table(kv.Value)) { t.Stations.Add(s); t.Elevations.Add(v); }
                    cs.ParamsElevationTarget.Add(kv.Key, t);
                }
                foreach (var kv in Input.MarkedPoints)
                {
                    var p = kv.Value.Split(',').Select(x => double.Parse(x, Inv)).ToArray();
                    cs.ParamsPoint.Add(kv.Key, p[0], p[1], p.Length > 2 ? p[2] : 0);
                }
            }
            sa.Draw(cs);
            return cs;
        }

        /// <summary>"5" is a single value; "0:5;100:7" is a table of station:value pairs.</summary>
        static IEnumerable<(double, double)> Table(string spec)
        {
            foreach (var part in spec.Split(';'))
            {
                var kv = part.Split(':');
                if (kv.Length == 1) yield return (0.0, double.Parse(kv[0], Inv));
                else yield return (double.Parse(kv[0], Inv), double.Parse(kv[1], Inv));
            }
        }

        static string F(double v) => v.ToString("0.000", Inv);

        /// <summary>Names and values of a parameter listing, one per line.</summary>
        public static string DescribeParameters(CorridorState cs)
        {
            var sb = new StringBuilder();
            foreach (var p in cs.ParamsLong) sb.AppendLine("  long   " + p.Name + " = " + p.Value);
            foreach (var p in cs.ParamsDouble) sb.AppendLine("  double " + p.Name + " = " + p.Value.ToString(Inv) + (p.Access != ParamAccessType.Input ? "  (" + p.Access + ", " + p.TypeInfo + ")" : ""));
            foreach (var p in cs.ParamsString) sb.AppendLine("  string " + p.Name + " = " + p.Value);
            return sb.ToString();
        }

        /// <summary>The points (offset, elevation relative to the origin, absolute in brackets), links, shapes and messages drawn.</summary>
        public static string DescribeDrawing(CorridorState cs)
        {
            var sb = new StringBuilder();
            sb.AppendLine("points:");
            foreach (var p in cs.Points)
                sb.AppendLine($"  P{p.Index,-3} offset {F(p.Offset),9} elevation {F(p.Elevation),9}  (abs {F(p.Offset + cs.CurrentOffset)}, {F(p.Elevation + cs.CurrentElevation)})" +
                              (p.IsHidden ? " hidden" : "") + (p.Codes.Count > 0 ? "  codes " + p.Codes : ""));
            sb.AppendLine("links:");
            foreach (var l in cs.Links)
                sb.AppendLine($"  L{l.Index,-3} " + string.Join("-", l.Points.Select(p => "P" + p.Index)) + (l.Codes.Count > 0 ? "  codes " + l.Codes : ""));
            sb.AppendLine("shapes:");
            foreach (var s in cs.Shapes)
                sb.AppendLine($"  S{s.Index,-3} " + string.Join(",", s.Links.Select(l => "L" + l.Index)) + (s.Codes.Count > 0 ? "  codes " + s.Codes : ""));
            foreach (var e in cs.Errors) sb.AppendLine("recorded: " + e);
            return sb.ToString();
        }

        /// <summary>The output parameters (access Output or ReadOnly) and their values after a draw.</summary>
        public static string DescribeOutputs(CorridorState cs)
        {
            var sb = new StringBuilder();
            foreach (var p in cs.ParamsDouble.Where(p => p.Access != ParamAccessType.Input))
                sb.AppendLine("  output " + p.Name + " = " + p.Value.ToString("0.####", Inv));
            return sb.ToString();
        }
    }
}
