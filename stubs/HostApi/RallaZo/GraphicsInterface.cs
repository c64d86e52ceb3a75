// Stand-in for the host's API: transient graphics (the manager keeps the drawables that are shown; nothing is rendered).
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Geometry
{
    public partial class IntegerCollection : List<int> { }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum TransientDrawingMode { DirectShortTerm = 0, Highlight = 1, DirectTopmost = 2, Main = 3, Contrast = 4 }

    public abstract partial class Drawable : RXObject { }

    public partial class TransientManager
    {
        private static readonly TransientManager _current = new TransientManager();
        private readonly List<KeyValuePair<RXObject, TransientDrawingMode>> _transients = new List<KeyValuePair<RXObject, TransientDrawingMode>>();

        public static TransientManager CurrentTransientManager { get { return _current; } }

        public bool AddTransient(RXObject drawable, TransientDrawingMode mode, int subDrawingMode, IntegerCollection viewportNumbers)
        {
            // This only records the drawable and its mode, and ignores the sub-mode and viewports;
            // AutoCAD draws the transient in the listed viewports, but nothing is drawn here.
            _transients.Add(new KeyValuePair<RXObject, TransientDrawingMode>(drawable, mode));
            return true;
        }

        public bool EraseTransient(RXObject drawable, IntegerCollection viewportNumbers)
        {
            return _transients.RemoveAll(t => ReferenceEquals(t.Key, drawable)) > 0;
        }

        public bool EraseTransients(TransientDrawingMode mode, int subDrawingMode, IntegerCollection viewportNumbers)
        {
            return _transients.RemoveAll(t => t.Value == mode) > 0;
        }
    }
}
