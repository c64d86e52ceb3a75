// Stand-in for the Civil 3D host: the corridor example's command line (see CorridorEngine).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.Civil.Runtime;

namespace CorridorRunner
{
    public static class Program
    {
        const string Usage =
@"CorridorRunner <Subassembly>[,<Next>...] [options]
  --library PATH            VelreRio.dll (default: next to this program, else 006_VelreRio/src/bin/Debug)
  --drawing FILE            drawing (the stand-in's XML) with the alignment and surfaces
  --alignment NAME          baseline alignment (default: the first)
  --stations S1,S2,...      Design stations (default: none, Layout only)
  --origin OFFSET,ELEV      origin of the first subassembly (default 0,0)
  --region START,END        corridor region (default: the alignment's stations)
  --long N=V --double N=V --string N=V   parameter values
  --surface LOGICAL=NAME    surface target
  --offset LOGICAL=V|S:V;S:V   offset target   --elevation LOGICAL=V|S:V;S:V   elevation target
  --point NAME=X,Y,Z        marked point
  --attach INDEX|CODE       where the next subassembly attaches: a point of the one before
  --users1 TEXT             the USERS1 system variable";

        public static int Main(string[] args)
        {
            if (args.Length == 0) { Console.WriteLine(Usage); return 1; }
            var inv = CultureInfo.InvariantCulture;
            string library = null, drawing = null, alignment = null, attach = null;
            var stations = new List<double>();
            double originOffset = 0, originElevation = 0;
            double[] region = null;
            var names = args[0].Split(',');
            var input = new CorridorInput();
            for (int i = 1; i < args.Length; i++)
            {
                string a = args[i], v = i + 1 < args.Length ? args[i + 1] : "";
                (string, string) Pair() { int k = v.IndexOf('='); return (v.Substring(0, k), v.Substring(k + 1)); }
                switch (a)
                {
                    case "--library": library = v; break;
                    case "--drawing": drawing = v; break;
                    case "--alignment": alignment = v; break;
                    case "--stations": stations.AddRange(v.Split(',').Select(x => double.Parse(x, inv))); break;
                    case "--origin": { var p = v.Split(','); originOffset = double.Parse(p[0], inv); originElevation = double.Parse(p[1], inv); } break;
                    case "--region": region = v.Split(',').Select(x => double.Parse(x, inv)).ToArray(); break;
                    case "--long": { var (n, x) = Pair(); input.Longs[n] = x; } break;
                    case "--double": { var (n, x) = Pair(); input.Doubles[n] = x; } break;
                    case "--string": { var (n, x) = Pair(); input.Strings[n] = x; } break;
                    case "--surface": { var (n, x) = Pair(); input.Surfaces[n] = x; } break;
                    case "--offset": { var (n, x) = Pair(); input.OffsetTargets[n] = x; } break;
                    case "--elevation": { var (n, x) = Pair(); input.ElevationTargets[n] = x; } break;
                    case "--point": { var (n, x) = Pair(); input.MarkedPoints[n] = x; } break;
                    case "--attach": attach = v; break;
                    case "--users1": Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("USERS1", v); break;
                    default: Console.WriteLine("unknown option " + a); Console.WriteLine(Usage); return 1;
                }
                i++;
            }
            library = library ?? FindLibrary();
            var engine = CorridorEngine.Load(library);
            foreach (var f in typeof(CorridorInput).GetFields())
                foreach (var kv in (Dictionary<string, string>)f.GetValue(input))
                    ((Dictionary<string, string>)f.GetValue(engine.Input))[kv.Key] = kv.Value;
            if (drawing != null) engine.OpenDrawing(drawing, alignment);
            if (region != null) { engine.RegionStart = region[0]; engine.RegionEnd = region[1]; }

            var subassemblies = names.Select(engine.Create).ToList();
            foreach (var (sa, name) in subassemblies.Zip(names, (s, n) => (s, n)))
            {
                Console.WriteLine("=== " + name);
                Console.WriteLine("logical names:"); Console.Write(CorridorEngine.DescribeParameters(engine.LogicalNames(sa)));
                Console.WriteLine("input parameters:"); Console.Write(CorridorEngine.DescribeParameters(engine.InputParameters(sa)));
                Console.WriteLine("output parameters:"); Console.Write(CorridorEngine.DescribeParameters(engine.OutputParameters(sa)));
            }
            Run(engine, subassemblies, names, attach, CorridorMode.Layout, 0, 0, 0);
            foreach (var station in stations)
                Run(engine, subassemblies, names, attach, CorridorMode.Design, station, originOffset, originElevation);
            return 0;
        }

        static void Run(CorridorEngine engine, List<SATemplate> subassemblies, string[] names, string attach,
                        CorridorMode mode, double station, double offset, double elevation)
        {
            for (int k = 0; k < subassemblies.Count; k++)
            {
                Console.WriteLine($"=== {names[k]} {mode} station {station.ToString("0.000", CultureInfo.InvariantCulture)} origin {offset.ToString("0.000", CultureInfo.InvariantCulture)}, {elevation.ToString("0.000", CultureInfo.InvariantCulture)}");
                var cs = engine.Draw(subassemblies[k], engine.NewState(mode, station, offset, elevation));
                Console.Write(CorridorEngine.DescribeDrawing(cs));
                Console.Write(CorridorEngine.DescribeOutputs(cs));
                if (k + 1 < subassemblies.Count && attach != null && cs.Points.Count > 0)
                {
                    var p = int.TryParse(attach, out int index) ? cs.Points[index] : cs.Points.First(q => q.Codes.Contains(attach));
                    offset += p.Offset; elevation += p.Elevation;
                }
            }
        }

        static string FindLibrary()
        {
            var here = AppDomain.CurrentDomain.BaseDirectory;
            foreach (var p in new[] { Path.Combine(here, "VelreRio.dll"), Path.Combine(here, "../../../../006_VelreRio/src/bin/Debug/VelreRio.dll") })
                if (File.Exists(p)) return Path.GetFullPath(p);
            throw new FileNotFoundException("VelreRio.dll not found; give --library.");
        }
    }
}
