// Stand-in for the host's API: the COM face AcadDatabase (Autodesk.AutoCAD.Interop.Common), a view over a managed Database.
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Interop.Common
{
    public partial class AcadDatabase
    {
        static readonly ConditionalWeakTable<Database, AcadDatabase> map = new ConditionalWeakTable<Database, AcadDatabase>();
        public static AcadDatabase For(Database db) { return db == null ? null : map.GetValue(db, x => new AcadDatabase(x)); }
        internal Database Database { get; private set; }
        AcadDatabase(Database db) { Database = db; }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        /// <summary>The database's COM face.</summary>
        public object AcadDatabase { get { return Autodesk.AutoCAD.Interop.Common.AcadDatabase.For(this); } }
    }
}
