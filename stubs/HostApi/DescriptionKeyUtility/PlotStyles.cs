// Stand-in for the host's API: the drawing's plot style name dictionary (named objects dictionary entry
// ACAD_PLOTSTYLENAME, made on first use with its "Normal" entry).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public ObjectId PlotStyleNameDictionaryId
        {
            get
            {
                var nod = (DBDictionary)objects[NamedObjectsDictionaryId.h];
                if (nod.Contains("ACAD_PLOTSTYLENAME")) return nod.GetAt("ACAD_PLOTSTYLENAME");
                var d = new DictionaryWithDefaultDictionary();
                var id = nod.SetAt("ACAD_PLOTSTYLENAME", d);
                d.DefaultId = d.SetAt("Normal", new Xrecord());
                return id;
            }
        }
    }
}
