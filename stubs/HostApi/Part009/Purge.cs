// Stand-in for the host's API: for Database.Purge, a symbol table's list of its own records does not count as a
// reference that keeps a record (a table owns its records; only other objects' references keep one in use).
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class SymbolTable
    {
        internal override IEnumerable<ObjectId> ReferencedIds() => base.ReferencedIds().Where(i => !records.Contains(i));
    }
}
