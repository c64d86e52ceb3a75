// Stand-in for the host's API: the host's command processor. NETLOAD of plug-ins (IExtensionApplication.Initialize,
// CommandMethod and LispFunction registration), the command line input, command and LISP execution, and the few
// host commands the plug-ins send (SAVE, SAVEAS, REGEN, NETLOAD ...). The runner AcadHost.exe and tests use it.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>The command line input: items sent by the program come first, then the lines of the input source.</summary>
    public static class HostInput
    {
        static readonly LinkedList<string> pending = new LinkedList<string>();
        static BlockingCollection<string> source;
        static bool ended;
        public static bool Ended => ended && pending.Count == 0;

        /// <summary>Reads the input source's lines on a background thread (standard input or a script file).</summary>
        public static void Attach(TextReader reader)
        {
            source = new BlockingCollection<string>();
            ended = false;
            new Thread(() => { string l; while ((l = reader.ReadLine()) != null) source.Add(l); source.CompleteAdding(); }) { IsBackground = true }.Start();
        }

        /// <summary>Adds lines to the input (tests and scripts).</summary>
        public static void Enqueue(params string[] lines) { lock (pending) foreach (var l in lines) pending.AddLast(l); }
        public static void Clear() { lock (pending) pending.Clear(); }
        internal static void PushFront(IEnumerable<string> items)
        {
            lock (pending) foreach (var i in items.Reverse()) pending.AddFirst(i);
        }

        /// <summary>Text as typed on the command line: a space or newline ends an item; a LISP expression is one item.</summary>
        public static void SendString(string text)
        {
            var items = new List<string>(); var cur = new StringBuilder(); int depth = 0; bool quoted = false;
            foreach (var ch in text ?? "")
            {
                if (ch == '"' && depth > 0) quoted = !quoted;
                if (ch == '(' && !quoted) depth++;
                if (ch == ')' && !quoted) depth--;
                if ((ch == ' ' || ch == '\n' || ch == '\r') && depth == 0) { if (ch != '\r') { items.Add(cur.ToString()); cur.Clear(); } continue; }
                cur.Append(ch);
                if (depth == 0 && ch == ')') { items.Add(cur.ToString()); cur.Clear(); }
            }
            if (cur.Length > 0) items.Add(cur.ToString());
            Enqueue(items.ToArray());
        }

        /// <summary>The next item without waiting; false when none is ready. A null line means the input has ended.</summary>
        public static bool TryRead(out string line)
        {
            lock (pending) if (pending.Count > 0) { line = pending.First.Value; pending.RemoveFirst(); return true; }
            line = null;
            if (source == null || ended) { ended = true; return true; }
            if (source.TryTake(out line)) return true;
            if (source.IsCompleted) { ended = true; line = null; return true; }
            return false;
        }

        /// <summary>The next item, keeping the windows alive while it waits; null when the input has ended.</summary>
        public static string ReadLine()
        {
            while (true)
            {
                if (TryRead(out var line)) return line;
                HostRunner.DoEvents();
                Thread.Sleep(10);
            }
        }
    }

    public static class HostRunner
    {
        static readonly Dictionary<string, (MethodInfo method, CommandFlags flags)> commands = new Dictionary<string, (MethodInfo, CommandFlags)>(StringComparer.OrdinalIgnoreCase);
        static readonly Dictionary<string, MethodInfo> lisp = new Dictionary<string, MethodInfo>(StringComparer.OrdinalIgnoreCase);
        static readonly Dictionary<Type, object> instances = new Dictionary<Type, object>();
        static readonly List<IExtensionApplication> apps = new List<IExtensionApplication>();
        public static readonly List<Assembly> Loaded = new List<Assembly>();
        /// <summary>Host commands built into the stand-in; each reads its own arguments from the input.</summary>
        public static readonly Dictionary<string, Action> BuiltIns = new Dictionary<string, Action>(StringComparer.OrdinalIgnoreCase);
        public static bool QuitRequested { get; private set; }
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        static HostRunner()
        {
            // SAVE here writes straight to the document's current name without asking, the same as
            // QSAVE; the host's SAVE prompts for a file name.
            BuiltIns["SAVE"] = BuiltIns["QSAVE"] = () => { var d = Doc; d.Database.SaveAs(d.Name, DwgVersion.Current); Console.WriteLine("Saved " + d.Name); };
            // Only a path is read and the file is always written as DwgVersion.Current, while the
            // host's command-line SAVEAS first asks for a file format.
            BuiltIns["SAVEAS"] = () => { var p = HostInput.ReadLine(); if (string.IsNullOrEmpty(p)) return; Doc.Database.SaveAs(p, DwgVersion.Current); Doc.Name = p; Console.WriteLine("Saved " + p); };
            BuiltIns["NETLOAD"] = () => { var p = HostInput.ReadLine(); if (!string.IsNullOrEmpty(p)) NetLoad(p); };
            // These commands only print a message here; the host actually regenerates or redraws
            // the display.
            BuiltIns["REGEN"] = BuiltIns["REGENALL"] = BuiltIns["REDRAW"] = () => Console.WriteLine("Regenerating model.");
            // QUIT and EXIT only set the flag that stops the main loop, with no question about
            // unsaved changes as the host asks.
            BuiltIns["QUIT"] = BuiltIns["EXIT"] = () => QuitRequested = true;
        }

        static Document Doc => Application.DocumentManager.MdiActiveDocument;

        /// <summary>Opens the drawing file (or a new empty drawing when it does not exist yet, named so SAVE writes it).</summary>
        public static Document OpenDrawing(string path)
        {
            if (!string.IsNullOrEmpty(path) && File.Exists(path)) return Application.DocumentManager.Open(path);
            var d = Application.DocumentManager.Add(null);
            if (!string.IsNullOrEmpty(path)) d.Name = path;
            return d;
        }

        /// <summary>NETLOAD: loads the assembly, creates its IExtensionApplication classes and calls Initialize, registers its commands and LISP functions.</summary>
        public static Assembly NetLoad(string path)
        {
            var full = Path.GetFullPath(path);
            var dir = Path.GetDirectoryName(full);
            if (!HostApplicationServices.SupportPaths.Contains(dir)) HostApplicationServices.SupportPaths.Add(dir);
            AppDomain.CurrentDomain.AssemblyResolve -= Resolve;
            AppDomain.CurrentDomain.AssemblyResolve += Resolve;
            var asm = Assembly.LoadFrom(full);
            if (Loaded.Contains(asm)) return asm;
            Loaded.Add(asm);
            Type[] types;
            try { types = asm.GetTypes(); } catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
            var appTypes = asm.GetCustomAttributes(typeof(ExtensionApplicationAttribute), false).Cast<ExtensionApplicationAttribute>().Select(a => a.Type).ToList();
            if (appTypes.Count == 0) appTypes = types.Where(t => typeof(IExtensionApplication).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract).ToList();
            foreach (var t in types)
                foreach (var m in t.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static | BindingFlags.DeclaredOnly))
                {
                    // Only the attribute's global name is registered; a localized name the
                    // attribute can carry is not looked up, so the host's local command names do
                    // not work here.
                    foreach (CommandMethodAttribute a in m.GetCustomAttributes(typeof(CommandMethodAttribute), false)) commands[a.GlobalName] = (m, a.Flags);
                    foreach (LispFunctionAttribute a in m.GetCustomAttributes(typeof(LispFunctionAttribute), false)) lisp[a.GlobalName] = m;
                }
            foreach (var t in appTypes)
            {
                try
                {
                    var app = (IExtensionApplication)Instance(t);
                    apps.Add(app);
                    app.Initialize();
                }
                catch (System.Exception e) { Console.WriteLine("\nError initializing " + t.FullName + ": " + (e.InnerException ?? e).Message); }
            }
            return asm;
        }

        static Assembly Resolve(object sender, ResolveEventArgs args)
        {
            var name = new AssemblyName(args.Name).Name;
            var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
            if (loaded != null) return loaded;
            foreach (var d in HostApplicationServices.SupportPaths)
            {
                var p = Path.Combine(d, name + ".dll");
                if (File.Exists(p)) return Assembly.LoadFrom(p);
            }
            return null;
        }

        /// <summary>
        /// One instance per class is kept for the whole run and shared by every document, while the
        /// host creates a separate instance of a command class for each document.
        /// </summary>
        static object Instance(Type t)
        {
            if (!instances.TryGetValue(t, out var o)) instances[t] = o = Activator.CreateInstance(t, true);
            return o;
        }

        public static IEnumerable<string> CommandNames => commands.Keys;
        public static bool IsCommand(string name) => commands.ContainsKey(name.TrimStart('_', '.', '-', '+')) || BuiltIns.ContainsKey(name.TrimStart('_', '.', '-', '+'));

        /// <summary>Runs one command-line item: a command name, or a LISP expression "(name args)".</summary>
        public static void Execute(string line)
        {
            line = (line ?? "").Trim();
            if (line == "") return;
            Console.WriteLine("Command: " + line);
            if (line.StartsWith("("))
            {
                try { Console.WriteLine(Lisp.Print(Lisp.Eval(Lisp.Parse(line)))); }
                catch (System.Exception e) { Console.WriteLine("; error: " + (e is TargetInvocationException && e.InnerException != null ? e.InnerException : e).Message); }
                return;
            }
            // Stripping the prefixes makes "-NAME" run the same method as "NAME"; in the host a
            // hyphen prefix names a separate command-line variant that must be registered under
            // its own name.
            var name = line.TrimStart('_', '.', '-', '+');
            if (commands.TryGetValue(name, out var c)) { RunCommand(name, c.method, c.flags); return; }
            if (BuiltIns.TryGetValue(name, out var b))
            {
                try { b(); } catch (System.Exception e) { Console.WriteLine("; error: " + e.Message); }
                return;
            }
            Console.WriteLine("Unknown command \"" + name.ToUpperInvariant() + "\".  Press F1 for help.");
        }

        static void RunCommand(string name, MethodInfo m, CommandFlags flags)
        {
            var doc = Doc;
            if (doc != null) { doc.CommandInProgress = name.ToUpperInvariant(); doc.RaiseCommandWillStart(name.ToUpperInvariant()); }
            try
            {
                m.Invoke(m.IsStatic ? null : Instance(m.DeclaringType), new object[m.GetParameters().Length]);
            }
            catch (TargetInvocationException e)
            {
                var x = e.InnerException ?? e;
                Console.WriteLine("\nUnhandled exception in command " + name + ": " + x.GetType().FullName + ": " + x.Message);
                Console.Error.WriteLine(x);
            }
            finally
            {
                if ((flags & CommandFlags.UsePickSet) == 0 && (flags & CommandFlags.Redraw) == 0) Editor.impliedSelection.Clear();
                if (doc != null) { doc.CommandInProgress = ""; doc.RaiseCommandEnded(name.ToUpperInvariant()); }
            }
        }

        /// <summary>Calls a registered LISP function with the argument list.</summary>
        public static object CallLisp(string name, ResultBuffer args)
        {
            if (!lisp.TryGetValue(name, out var m)) throw new InvalidOperationException("no function definition: " + name.ToUpperInvariant());
            return m.Invoke(m.IsStatic ? null : Instance(m.DeclaringType), m.GetParameters().Length == 0 ? new object[0] : new object[] { args });
        }

        /// <summary>The main loop: runs input items while keeping the windows alive; ends when the input has ended and no window is open.</summary>
        public static void Run(TextReader input)
        {
            HostInput.Attach(input);
            while (!QuitRequested)
            {
                if (HostInput.TryRead(out var line))
                {
                    if (line != null) { Execute(line); continue; }
                    if (!AnyWindowOpen()) break;
                }
                DoEvents();
                Application.RaiseIdle();
                Thread.Sleep(15);
            }
        }

        /// <summary>Whether windows can open: on Mono only with an X display.</summary>
        public static bool HasDisplay => Type.GetType("Mono.Runtime") == null || !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"));
        internal static void DoEvents() { if (HasDisplay) System.Windows.Forms.Application.DoEvents(); }

        public static bool AnyWindowOpen()
        {
            if (!HasDisplay) return false;
            foreach (System.Windows.Forms.Form f in System.Windows.Forms.Application.OpenForms) if (f.Visible) return true;
            return false;
        }

        /// <summary>Calls Terminate on the loaded plug-ins, as the host does when it closes.</summary>
        public static void Terminate()
        {
            Application.RaiseQuit();
            foreach (var a in apps) { try { a.Terminate(); } catch (System.Exception e) { Console.WriteLine("Error in Terminate: " + e.Message); } }
            apps.Clear();
        }

        /// <summary>A small LISP reader for the command line: (function args), strings, numbers, T, nil, nested calls.</summary>
        static class Lisp
        {
            public static object Parse(string s) { int i = 0; return Read(s, ref i); }
            static object Read(string s, ref int i)
            {
                while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
                if (i >= s.Length) return null;
                if (s[i] == '(')
                {
                    i++; var list = new List<object>();
                    while (true)
                    {
                        while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
                        if (i >= s.Length || s[i] == ')') { i++; return list; }
                        list.Add(Read(s, ref i));
                    }
                }
                if (s[i] == '"')
                {
                    var sb = new StringBuilder(); i++;
                    while (i < s.Length && s[i] != '"') { if (s[i] == '\\' && i + 1 < s.Length) i++; sb.Append(s[i++]); }
                    i++; return sb.ToString();
                }
                int st = i; while (i < s.Length && !char.IsWhiteSpace(s[i]) && s[i] != '(' && s[i] != ')') i++;
                var tok = s.Substring(st, i - st);
                if (int.TryParse(tok, NumberStyles.Integer, Inv, out var n)) return n;
                if (double.TryParse(tok, NumberStyles.Float, Inv, out var d)) return d;
                return new Symbol(tok);
            }
            public class Symbol { public string Name; public Symbol(string n) { Name = n; } }

            public static object Eval(object x)
            {
                // A symbol other than T or nil evaluates to its own name as a string, whereas in
                // AutoLISP an unbound symbol evaluates to nil.
                if (x is Symbol sym) return sym.Name.Equals("T", StringComparison.OrdinalIgnoreCase) ? (object)true : sym.Name.Equals("nil", StringComparison.OrdinalIgnoreCase) ? null : sym.Name;
                if (!(x is List<object> l) || l.Count == 0) return x;
                var f = (l[0] as Symbol)?.Name ?? "";
                var args = l.Skip(1).Select(Eval).ToList();
                switch (f.ToLowerInvariant())
                {
                    // Only handent, command and princ are built in, and every other name must be a
                    // registered LispFunction. Here handent returns its argument unchanged, while
                    // the host's handent turns a handle string into an entity name.
                    case "handent": return args[0];
                    case "command":
                        HostInput.PushFront(args.Skip(1).Select(a => a == null ? "" : Editor.ToInput(a)));
                        Execute(args[0] as string);
                        return null;
                    case "princ": Console.Write(args.Count > 0 ? args[0] : ""); return args.Count > 0 ? args[0] : null;
                }
                var rb = new ResultBuffer();
                foreach (var a in args)
                    switch (a)
                    {
                        case null: rb.Add(new TypedValue((int)LispDataType.Nil)); break;
                        case bool b: rb.Add(new TypedValue((int)LispDataType.T_atom)); break;
                        case int i: rb.Add(new TypedValue(i >= short.MinValue && i <= short.MaxValue ? (int)LispDataType.Int16 : (int)LispDataType.Int32, i >= short.MinValue && i <= short.MaxValue ? (object)(short)i : i)); break;
                        case double d: rb.Add(new TypedValue((int)LispDataType.Double, d)); break;
                        default: rb.Add(new TypedValue((int)LispDataType.Text, a.ToString())); break;
                    }
                return CallLisp(f, args.Count == 0 ? null : rb);
            }

            public static string Print(object o)
            {
                switch (o)
                {
                    case null: return "nil";
                    case bool b: return b ? "T" : "nil";
                    case string s: return "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
                    case double d: return d.ToString("0.0#####", Inv);
                    case ResultBuffer rb: return PrintList(rb.AsArray());
                    case TypedValue tv: return PrintList(new[] { tv });
                    case IFormattable f: return f.ToString(null, Inv);
                    default: return o.ToString();
                }
            }
            static string PrintList(TypedValue[] items)
            {
                var sb = new StringBuilder(); int last = 0;   // where the last atom starts: a dotted pair's dot goes before it
                int depth = 0, tops = 0;                      // items at the top level: several make a list
                foreach (var tv in items)
                {
                    var t = (LispDataType)tv.TypeCode;
                    if (depth == 0 && t != LispDataType.ListEnd && t != LispDataType.DottedPair) tops++;
                    switch (t)
                    {
                        case LispDataType.ListBegin: depth++; sb.Append("("); continue;
                        case LispDataType.ListEnd: depth--; if (sb.Length > 0 && sb[sb.Length - 1] == ' ') sb.Length--; sb.Append(") "); continue;
                        case LispDataType.DottedPair: depth--; if (sb.Length > 0 && sb[sb.Length - 1] == ' ') sb.Length--; sb.Insert(last, ". ").Append(") "); continue;
                        case LispDataType.T_atom: last = sb.Length; sb.Append("T "); continue;
                        case LispDataType.Nil: last = sb.Length; sb.Append("nil "); continue;
                    }
                    last = sb.Length;
                    sb.Append(Print(tv.Value)).Append(' ');
                }
                var r = sb.ToString().TrimEnd();
                return tops == 1 && (LispDataType)items[0].TypeCode == LispDataType.ListBegin ? r : "(" + r + ")";
            }
        }
    }
}
