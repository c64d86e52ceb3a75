// Stand-in for the host's API: Civil 3D style objects and style collections (a style collection is a list of style ObjectIds).
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public abstract partial class StyleBase : DBObject
    {
        public string Name { get; set; }
    }

    public abstract partial class StyleCollectionBase
    {
        /// <summary>
        /// Nothing in this stub adds to the list, so Count stays 0 and no index is valid, unlike
        /// Civil 3D, where each style collection holds the drawing's styles.
        /// </summary>
        protected readonly List<ObjectId> _ids = new List<ObjectId>();
        public int Count { get { return _ids.Count; } }
        public ObjectId this[int index] { get { return _ids[index]; } }
    }

    public partial class SurfaceStyleCollection : StyleCollectionBase { }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    /// <summary>The drawing's style collections.</summary>
    public partial class StylesRoot
    {
        private readonly SurfaceStyleCollection _surfaceStyles = new SurfaceStyleCollection();
        public SurfaceStyleCollection SurfaceStyles { get { return _surfaceStyles; } }
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        private Autodesk.Civil.DatabaseServices.Styles.StylesRoot _styles;
        public Autodesk.Civil.DatabaseServices.Styles.StylesRoot Styles { get { return _styles ?? (_styles = new Autodesk.Civil.DatabaseServices.Styles.StylesRoot()); } }
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public partial class SurfaceGridStyle { }

    public partial class SurfaceStyle : StyleBase
    {
        private readonly SurfaceGridStyle _gridStyle = new SurfaceGridStyle();
        public SurfaceGridStyle GridStyle { get { return _gridStyle; } }
    }
}
