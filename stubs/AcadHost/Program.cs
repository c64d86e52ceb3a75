// The host runner, a stand-in for the Civil 3D host program: opens a drawing (the stand-in's XML file, or a new empty
// drawing), NETLOADs every built plug-in of the repository (or the ones given with --load), then reads the command
// line from standard input or a script file (--script) and runs it while the plug-ins' windows stay alive.
//   AcadHost.exe [drawing.xml] [--script file] [--load plugin.dll ...]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.Runtime;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        // The host is no managed program: the plug-ins run where there is no entry assembly (My.Application.Info
        // then describes the plug-in itself), so the runner works in a second application domain.
        var domain = AppDomain.CreateDomain("Host", null, AppDomain.CurrentDomain.SetupInformation);
        domain.SetData("args", args);
        domain.DoCallBack(Run);
        return 0;
    }

    static void Run()
    {
        var args = (string[])AppDomain.CurrentDomain.GetData("args");
        string drawing = null, script = null;
        var plugins = new List<string>();
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--script" && i + 1 < args.Length) script = args[++i];
            else if (args[i] == "--load" && i + 1 < args.Length) plugins.Add(args[++i]);
            else drawing = args[i];
        }
        if (HostRunner.HasDisplay) System.Windows.Forms.Application.EnableVisualStyles();
        var doc = HostRunner.OpenDrawing(drawing);
        Console.WriteLine("Drawing: " + doc.Name);
        if (plugins.Count == 0) plugins = BuiltPlugins();
        // a plug-in that uses another's classes finds it in that one's folder, whatever the loading order
        foreach (var p in plugins) Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.SupportPaths.Add(Path.GetDirectoryName(Path.GetFullPath(p)));
        foreach (var p in plugins)
        {
            try { HostRunner.NetLoad(p); Console.WriteLine("NETLOAD " + Path.GetFileName(p)); }
            catch (System.Exception e) { Console.WriteLine("NETLOAD " + Path.GetFileName(p) + " failed: " + e.Message); }
        }
        if (script == null) HostRunner.Run(Console.In);
        else using (var input = new StreamReader(script)) HostRunner.Run(input);
        HostRunner.Terminate();
    }

    /// <summary>The main assembly of every project of the repository's parts (0*/src/*.*proj) that is built.</summary>
    static List<string> BuiltPlugins()
    {
        var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
        while (dir != null && !File.Exists(Path.Combine(dir.FullName, "Program.sln"))) dir = dir.Parent;
        var list = new List<string>();
        if (dir == null) return list;
        foreach (var part in dir.GetDirectories("0*").OrderBy(d => d.Name))
        {
            var src = Path.Combine(part.FullName, "src");
            if (!Directory.Exists(src)) continue;
            foreach (var proj in Directory.GetFiles(src, "*.*proj"))
            {
                var m = Regex.Match(File.ReadAllText(proj), "<AssemblyName>([^<]+)</AssemblyName>");
                var name = m.Success ? m.Groups[1].Value : Path.GetFileNameWithoutExtension(proj);
                var dll = Path.Combine(src, "bin", "Debug", name + ".dll");
                if (File.Exists(dll)) list.Add(dll);
            }
        }
        return list;
    }
}
