// Stand-in for the host's API: the Sheet Set Manager (ACSMCOMPONENTS20Lib). A sheet set is kept in a plain XML file of
// the stand-in's own: <SheetSet Name=".."><Property Name=".." Flags="1" Value=".."/><Sheet Name=".." Number=".."/>
// <Subset Name=".."> sheets and subsets </Subset></SheetSet>. The host's OPENSHEETSET opens one; unlocking with commit
// writes it back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Autodesk.AutoCAD.Runtime;

namespace ACSMCOMPONENTS20Lib
{
    public enum AcSmLockStatus { AcSmLockStatus_UnLocked = 0, AcSmLockStatus_Locked_Local = 1, AcSmLockStatus_Locked_Remote = 2, AcSmLockStatus_Locked_ReadOnly = 4, AcSmLockStatus_Locked_NotConnected = 8, AcSmLockStatus_Locked_AccessDenied = 16 }
    public enum PropertyFlags { EMPTY = 0, CUSTOM_SHEETSET_PROP = 1, CUSTOM_SHEET_PROP = 2, IS_CHILD = 4 }

    public partial interface IAcSmComponent
    {
        string GetTypeName();
        string GetName();
        IAcSmCustomPropertyBag GetCustomPropertyBag();
    }
    public partial interface IAcSmEnumComponent { IAcSmComponent Next(); void Reset(); }
    public partial interface IAcSmEnumDatabase { IAcSmDatabase Next(); void Reset(); }
    public partial interface IAcSmEnumProperty { void Next(out string propName, out AcSmCustomPropertyValue value); void Reset(); }
    public partial interface IAcSmCustomPropertyBag
    {
        AcSmCustomPropertyValue GetProperty(string name);
        void SetProperty(string name, AcSmCustomPropertyValue value);
        IAcSmEnumProperty GetPropertyEnumerator();
    }
    public partial interface IAcSmDatabase
    {
        AcSmSheetSet GetSheetSet();
        AcSmLockStatus GetLockStatus();
        void LockDb(object db);
        void UnlockDb(object db, bool commit);
        void GetLockOwnerInfo(out string userName, out string machineName);
        string GetFileName();
    }

    public partial class AcSmCustomPropertyValue
    {
        object value; int flags;
        /// <summary>
        /// The owner is ignored in this stub; the real call initializes the value as a new object
        /// owned by it.
        /// </summary>
        public void InitNew(object owner) { }
        public int GetFlags() => flags;
        public void SetFlags(int value) { flags = value; }
        public object GetValue() => value;
        public void SetValue(object v) { value = v; }
    }

    public partial class AcSmCustomPropertyBag : IAcSmCustomPropertyBag
    {
        internal readonly List<KeyValuePair<string, AcSmCustomPropertyValue>> items = new List<KeyValuePair<string, AcSmCustomPropertyValue>>();
        internal AcSmDatabase db;
        public AcSmCustomPropertyValue GetProperty(string name) => items.FirstOrDefault(p => p.Key == name).Value;
        public void SetProperty(string name, AcSmCustomPropertyValue value)
        {
            db?.CheckLocked();
            int i = items.FindIndex(p => p.Key == name);
            if (i >= 0) items[i] = new KeyValuePair<string, AcSmCustomPropertyValue>(name, value); else items.Add(new KeyValuePair<string, AcSmCustomPropertyValue>(name, value));
        }
        public IAcSmEnumProperty GetPropertyEnumerator() => new PropertyEnum(items.ToList());
        class PropertyEnum : IAcSmEnumProperty
        {
            readonly List<KeyValuePair<string, AcSmCustomPropertyValue>> l; int i;
            public PropertyEnum(List<KeyValuePair<string, AcSmCustomPropertyValue>> l) { this.l = l; }
            /// <summary>The next property; an empty name and no value after the last.</summary>
            public void Next(out string propName, out AcSmCustomPropertyValue value)
            {
                if (i < l.Count) { propName = l[i].Key; value = l[i].Value; i++; } else { propName = ""; value = null; }
            }
            public void Reset() { i = 0; }
        }
    }

    public abstract partial class AcSmComponent : IAcSmComponent
    {
        internal AcSmDatabase db;
        internal string name = "";
        internal readonly AcSmCustomPropertyBag bag = new AcSmCustomPropertyBag();
        public abstract string GetTypeName();
        public string GetName() => name;
        public void SetName(string value) { db?.CheckLocked(); name = value; }
        public IAcSmCustomPropertyBag GetCustomPropertyBag() => bag;
    }

    public partial class AcSmSheet : AcSmComponent
    {
        internal string number = "";
        public override string GetTypeName() => "AcSmSheet";
        public string GetNumber() => number;
        public void SetNumber(string value) { db?.CheckLocked(); number = value; }
    }

    /// <summary>A subset (and, as the sheet set, the root): sheets and subsets in order.</summary>
    public partial class AcSmSubset : AcSmComponent
    {
        internal readonly List<AcSmComponent> children = new List<AcSmComponent>();
        public override string GetTypeName() => "AcSmSubset";
        public IAcSmEnumComponent GetSheetEnumerator() => new ComponentEnum(children.ToList());
        class ComponentEnum : IAcSmEnumComponent
        {
            readonly List<AcSmComponent> l; int i;
            public ComponentEnum(List<AcSmComponent> l) { this.l = l; }
            public IAcSmComponent Next() => i < l.Count ? l[i++] : null;
            public void Reset() { i = 0; }
        }
    }

    public partial class AcSmSheetSet : AcSmSubset
    {
        public override string GetTypeName() => "AcSmSheetSet";
    }

    /// <summary>An open sheet set file.</summary>
    public partial class AcSmDatabase : IAcSmDatabase
    {
        readonly string file;
        readonly AcSmSheetSet sheetSet = new AcSmSheetSet();
        AcSmLockStatus status;
        internal AcSmDatabase(string file)
        {
            this.file = Path.GetFullPath(file);
            Read(XDocument.Load(file).Root, sheetSet);
        }
        void Read(XElement e, AcSmSubset into)
        {
            into.db = this; into.bag.db = this; into.name = (string)e.Attribute("Name") ?? "";
            foreach (var c in e.Elements())
            {
                if (c.Name == "Property")
                {
                    var v = new AcSmCustomPropertyValue(); v.SetFlags((int?)c.Attribute("Flags") ?? 1); v.SetValue((string)c.Attribute("Value") ?? "");
                    into.bag.items.Add(new KeyValuePair<string, AcSmCustomPropertyValue>((string)c.Attribute("Name"), v));
                }
                else if (c.Name == "Sheet")
                    into.children.Add(new AcSmSheet { db = this, name = (string)c.Attribute("Name") ?? "", number = (string)c.Attribute("Number") ?? "" });
                else if (c.Name == "Subset") { var s = new AcSmSubset(); Read(c, s); into.children.Add(s); }
            }
        }
        static XElement Write(AcSmSubset s, string tag) => new XElement(tag, new XAttribute("Name", s.name),
            s.bag.items.Select(p => new XElement("Property", new XAttribute("Name", p.Key), new XAttribute("Flags", p.Value.GetFlags()), new XAttribute("Value", Convert.ToString(p.Value.GetValue(), System.Globalization.CultureInfo.InvariantCulture) ?? ""))),
            s.children.Select(c => c is AcSmSubset sub ? Write(sub, "Subset") : new XElement("Sheet", new XAttribute("Name", c.name), new XAttribute("Number", ((AcSmSheet)c).number))));
        internal void CheckLocked() { if (status != AcSmLockStatus.AcSmLockStatus_Locked_Local) throw new System.Runtime.InteropServices.COMException("The sheet set database is not locked."); }
        public AcSmSheetSet GetSheetSet() => sheetSet;
        public AcSmLockStatus GetLockStatus() => status;
        /// <summary>
        /// Always locks locally here, ignoring the argument and the file's state; in the Sheet Set
        /// Manager the lock can be refused, for example for a read-only file or one locked by
        /// another user.
        /// </summary>
        public void LockDb(object db) { status = AcSmLockStatus.AcSmLockStatus_Locked_Local; }
        /// <summary>Unlocks; with commit the sheet set is written to its file.</summary>
        public void UnlockDb(object db, bool commit)
        {
            if (commit && status == AcSmLockStatus.AcSmLockStatus_Locked_Local) new XDocument(Write(sheetSet, "SheetSet")).Save(file);
            status = AcSmLockStatus.AcSmLockStatus_UnLocked;
        }
        /// <summary>
        /// Reports the current user and machine whatever the lock state; the real call names
        /// whoever holds the lock.
        /// </summary>
        public void GetLockOwnerInfo(out string userName, out string machineName) { userName = Environment.UserName; machineName = Environment.MachineName; }
        public string GetFileName() => file;
    }

    /// <summary>The Sheet Set Manager: the sheet sets open in the session.</summary>
    public partial class AcSmSheetSetMgr
    {
        internal static readonly List<AcSmDatabase> open = new List<AcSmDatabase>();
        public IAcSmEnumDatabase GetDatabaseEnumerator() => new DbEnum(open.ToList());
        public AcSmDatabase OpenDatabase(string fileName, bool failIfAlreadyOpen)
        {
            var full = Path.GetFullPath(fileName);
            var db = open.FirstOrDefault(d => string.Equals(d.GetFileName(), full, StringComparison.OrdinalIgnoreCase));
            if (db != null) { if (failIfAlreadyOpen) throw new System.Runtime.InteropServices.COMException("The sheet set is already open."); return db; }
            db = new AcSmDatabase(full); open.Add(db); return db;
        }
        public void Close(IAcSmDatabase db) { open.Remove((AcSmDatabase)db); }
        public void CloseAll() { open.Clear(); }
        class DbEnum : IAcSmEnumDatabase
        {
            readonly List<AcSmDatabase> l; int i;
            public DbEnum(List<AcSmDatabase> l) { this.l = l; }
            public IAcSmDatabase Next() => i < l.Count ? l[i++] : null;
            public void Reset() { i = 0; }
        }

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            // the host's OPENSHEETSET: opens a sheet set file in the Sheet Set Manager
            HostRunner.BuiltIns["OPENSHEETSET"] = () =>
            {
                Console.Write("Sheet set file: ");
                var p = HostInput.ReadLine(); Console.WriteLine(p);
                if (string.IsNullOrEmpty(p)) return;
                if (!File.Exists(p)) { Console.WriteLine("Sheet set file not found: " + p); return; }
                new AcSmSheetSetMgr().OpenDatabase(p, false);
                Console.WriteLine("Sheet set opened: " + p);
            };
        }
    }
}
