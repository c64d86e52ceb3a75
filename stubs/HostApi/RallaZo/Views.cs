// Stand-in for the host's API: views and viewports (model space has no viewport entities; paper-space viewports are Viewport entities).
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Viewport : Entity
    {
        public int Number { get; set; }
    }

    public partial class ViewTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
    }

    public partial class Database
    {
        private bool _tileMode = true;

        /// <summary>True while model space is shown in tiled viewports.</summary>
        public bool TileMode { get { return _tileMode; } set { _tileMode = value; } }

        /// <summary>The Viewport entities of the drawing (system viewports are those numbered 1).</summary>
        public ObjectIdCollection GetViewports(bool includeSystem)
        {
            ObjectIdCollection ids = new ObjectIdCollection();
            foreach (DBObject o in objects.Values)
            {
                Viewport vp = o as Viewport;
                if (vp != null && !vp.IsErased && (includeSystem || vp.Number != 1))
                    ids.Add(vp.ObjectId);
            }
            return ids;
        }
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public partial class Editor
    {
        private ViewTableRecord _currentView;

        /// <summary>The active viewport entity; null in model space (tiled), where no Viewport entity stands for it.</summary>
        public ObjectId ActiveViewportId { get { return ObjectId.Null; } }

        public void SetCurrentView(ViewTableRecord view) { _currentView = view; }
    }
}
