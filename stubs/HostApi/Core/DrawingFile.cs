// Stand-in for the host's API: the drawing file. A drawing is a plain XML file of the stand-in's own: every object
// of the database with its class, handle and instance fields, written and read by reflection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Xml.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public static class DrawingFile
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static void Write(Database db, string path)
        {
            var root = new XElement("Drawing",
                new XAttribute("nextHandle", db.nextHandle),
                new XAttribute("blockTable", db.BlockTableId.h), new XAttribute("layerTable", db.LayerTableId.h),
                new XAttribute("linetypeTable", db.LinetypeTableId.h), new XAttribute("regAppTable", db.RegAppTableId.h),
                new XAttribute("textStyleTable", db.TextStyleTableId.h), new XAttribute("namedObjects", db.NamedObjectsDictionaryId.h),
                new XAttribute("clayer", db.Clayer.h));
            foreach (var o in db.objects.Values.Where(o => !o.IsErased).OrderBy(o => o.handle))
            {
                root.Add(new XElement("Object", new XAttribute("class", o.GetType().FullName), Snapshot(o).Elements()));
            }
            new XDocument(root).Save(path);
        }

        public static void Read(Database db, string path)
        {
            var root = XDocument.Load(path).Root;
            db.objects.Clear();
            foreach (var e in root.Elements("Object"))
            {
                var t = FindType((string)e.Attribute("class"));
                var o = (DBObject)New(t);
                o.db = db;
                Restore(o, e);
                db.objects[o.handle] = o;
            }
            db.nextHandle = Math.Max((long?)root.Attribute("nextHandle") ?? 1, db.objects.Keys.DefaultIfEmpty(0).Max() + 1);
            ObjectId Id(string a) => new ObjectId(db, (long?)root.Attribute(a) ?? 0);
            db.BlockTableId = Id("blockTable"); db.LayerTableId = Id("layerTable"); db.LinetypeTableId = Id("linetypeTable");
            db.RegAppTableId = Id("regAppTable"); db.TextStyleTableId = Id("textStyleTable"); db.NamedObjectsDictionaryId = Id("namedObjects");
            db.Clayer = Id("clayer");
            db.Filename = path;
        }

        /// <summary>The object's fields as an element (also the transaction's record of an object before a change).</summary>
        public static XElement Snapshot(DBObject o)
        {
            var e = new XElement("Fields");
            WriteFields(e, o, o.db);
            return e;
        }

        public static void Restore(DBObject o, XElement e) => ReadFields(e, o, o.db);

        /// <summary>A copy of an object, not in any database.</summary>
        public static DBObject Copy(DBObject o)
        {
            var c = (DBObject)New(o.GetType());
            ReadFields(Snapshot(o), c, o.db);
            c.db = null; c.handle = 0; c.ownerId = ObjectId.Null; c.extensionDictionary = ObjectId.Null;
            return c;
        }

        /// <summary>Every ObjectId held in the object's fields.</summary>
        internal static IEnumerable<ObjectId> IdsIn(DBObject o)
        {
            var db = o.db;
            return Snapshot(o).Descendants().Where(x => (string)x.Attribute("id") == "1" && x.Value != "" && x.Value != "0")
                .Select(x => new ObjectId(db, long.Parse(x.Value, Inv)));
        }

        static readonly Dictionary<string, Type> types = new Dictionary<string, Type>();
        static Type FindType(string name)
        {
            lock (types)
            {
                if (types.TryGetValue(name, out var t)) return t;
                t = Type.GetType(name) ?? AppDomain.CurrentDomain.GetAssemblies().Select(a => a.GetType(name)).FirstOrDefault(x => x != null)
                    ?? throw new InvalidOperationException("unknown class in drawing: " + name);
                return types[name] = t;
            }
        }

        static object New(Type t)
        {
            var c = t.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null);
            return c != null ? c.Invoke(null) : FormatterServices.GetUninitializedObject(t);
        }

        static IEnumerable<(string name, FieldInfo f)> Fields(Type t)
        {
            var seen = new HashSet<string>();
            for (var x = t; x != null && x != typeof(object) && x != typeof(Autodesk.AutoCAD.Runtime.RXObject) && x != typeof(Autodesk.AutoCAD.Runtime.DisposableWrapper); x = x.BaseType)
                foreach (var f in x.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                {
                    if (f.IsNotSerialized || typeof(Delegate).IsAssignableFrom(f.FieldType) || f.IsInitOnly && f.FieldType.IsClass && !IsCollection(f.FieldType)) continue;
                    string n = f.Name.StartsWith("<") ? f.Name.Substring(1, f.Name.IndexOf('>') - 1) : f.Name;
                    if (!seen.Add(n)) n = x.Name + "." + n;
                    yield return (n, f);
                }
        }

        static bool IsCollection(Type t) => t.IsArray || typeof(IList).IsAssignableFrom(t) || typeof(IDictionary).IsAssignableFrom(t);

        static bool Simple(Type t) => t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime)
            || t == typeof(ObjectId) || t == typeof(Handle) || t == typeof(Point2d) || t == typeof(Point3d) || t == typeof(Vector2d) || t == typeof(Vector3d);

        static void WriteFields(XElement e, object o, Database db)
        {
            foreach (var (name, f) in Fields(o.GetType()))
            {
                var v = f.GetValue(o);
                if (v == null) continue;
                var c = WriteValue(new XElement("f", new XAttribute("n", name)), f.FieldType, v, db);
                if (c != null) e.Add(c);
            }
        }

        static XElement WriteValue(XElement e, Type declared, object v, Database db)
        {
            var t = v.GetType();
            if (t != declared) e.Add(new XAttribute("t", t.FullName));
            if (Simple(t)) { if (t == typeof(ObjectId)) e.Add(new XAttribute("id", "1")); e.Value = Text(v); return e; }
            if (v is DBObject || v is Delegate || t.IsPointer || t == typeof(IntPtr)) return null;
            if (v is IDictionary d)
            {
                var vt = t.IsGenericType ? t.GetGenericArguments()[1] : typeof(object);
                foreach (DictionaryEntry kv in d)
                {
                    var c = kv.Value == null ? null : WriteValue(new XElement("e", new XAttribute("k", Text(kv.Key))), vt, kv.Value, db);
                    if (c != null) e.Add(c);
                }
                return e;
            }
            if (v is IList l)
            {
                var it = t.IsArray ? t.GetElementType() : t.IsGenericType ? t.GetGenericArguments()[0] : typeof(object);
                foreach (var x in l)
                {
                    var c = x == null ? new XElement("i", new XAttribute("null", "1")) : WriteValue(new XElement("i"), it, x, db);
                    if (c != null) e.Add(c);
                }
                return e;
            }
            if (t.Namespace != null && (t.Namespace.StartsWith("System") || t.Namespace.StartsWith("Microsoft"))) return null;
            WriteFields(e, v, db);
            return e;
        }

        static string Text(object v)
        {
            switch (v)
            {
                // ObjectIds and Handles go into the file as the decimal number of the handle
                // value. The host differs: its Handle.ToString and DXF files give handles in
                // hexadecimal.
                case ObjectId i: return i.h.ToString(Inv);
                case Handle h: return h.Value.ToString(Inv);
                case Point2d p: return F(p.X) + "," + F(p.Y);
                case Point3d p: return F(p.X) + "," + F(p.Y) + "," + F(p.Z);
                case Vector2d p: return F(p.X) + "," + F(p.Y);
                case Vector3d p: return F(p.X) + "," + F(p.Y) + "," + F(p.Z);
                case double d: return F(d);
                case float f: return f.ToString("R", Inv);
                case DateTime dt: return dt.ToString("o", Inv);
                case IFormattable x: return x.ToString(null, Inv);
                default: return v.ToString();
            }
        }
        static string F(double d) => d.ToString("R", Inv);

        static void ReadFields(XElement e, object o, Database db)
        {
            var map = Fields(o.GetType()).ToDictionary(x => x.name, x => x.f);
            var present = new HashSet<string>();
            foreach (var c in e.Elements("f"))
            {
                var n = (string)c.Attribute("n");
                if (!map.TryGetValue(n, out var f)) continue;
                present.Add(n);
                f.SetValue(o, ReadValue(c, f.FieldType, db));
            }
            // a field that was null when the snapshot was taken is null again
            foreach (var kv in map) if (!present.Contains(kv.Key) && !kv.Value.FieldType.IsValueType && !kv.Value.IsInitOnly) kv.Value.SetValue(o, null);
        }

        static object ReadValue(XElement e, Type declared, Database db)
        {
            if ((string)e.Attribute("null") == "1") return null;
            var tn = (string)e.Attribute("t");
            var t = tn != null ? FindType(tn) : declared;
            if (Simple(t)) return Parse(e.Value, t, db);
            if (t.IsArray)
            {
                var it = t.GetElementType(); var items = e.Elements("i").ToList();
                var a = Array.CreateInstance(it, items.Count);
                for (int i = 0; i < items.Count; i++) a.SetValue(ReadValue(items[i], it, db), i);
                return a;
            }
            var o = New(t);
            if (o is IDictionary d)
            {
                var kt = t.IsGenericType ? t.GetGenericArguments()[0] : typeof(string); var vt = t.IsGenericType ? t.GetGenericArguments()[1] : typeof(object);
                foreach (var c in e.Elements("e")) d[Parse((string)c.Attribute("k"), kt, db)] = ReadValue(c, vt, db);
                return o;
            }
            if (o is IList l)
            {
                var it = t.IsGenericType ? t.GetGenericArguments()[0] : typeof(object);
                foreach (var c in e.Elements("i")) l.Add(ReadValue(c, it, db));
                return o;
            }
            ReadFields(e, o, db);
            return o;
        }

        static object Parse(string s, Type t, Database db)
        {
            double[] N() => s.Split(',').Select(x => double.Parse(x, Inv)).ToArray();
            if (t == typeof(string)) return s;
            if (t == typeof(ObjectId)) return new ObjectId(db, long.Parse(s, Inv));
            if (t == typeof(Handle)) return new Handle(long.Parse(s, Inv));
            if (t == typeof(Point2d)) { var n = N(); return new Point2d(n[0], n[1]); }
            if (t == typeof(Point3d)) { var n = N(); return new Point3d(n[0], n[1], n[2]); }
            if (t == typeof(Vector2d)) { var n = N(); return new Vector2d(n[0], n[1]); }
            if (t == typeof(Vector3d)) { var n = N(); return new Vector3d(n[0], n[1], n[2]); }
            if (t.IsEnum) return Enum.Parse(t, s);
            if (t == typeof(DateTime)) return DateTime.Parse(s, Inv, DateTimeStyles.RoundtripKind);
            return System.Convert.ChangeType(s, t, Inv);
        }
    }
}
