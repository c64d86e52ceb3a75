/*
 * Display helpers for the host drawing editor on the static AcApi class: they read the viewport
 * numbers of the current layout, add and remove transient graphics, and set the view to an
 * entity's extents. The methods keep no state of their own and work through the class's static
 * members pDb, pEditor, pEd, pTm and pCtm. Transients added here use DirectShortTerm mode with
 * subdrawing mode 0, which is what clearTransientGraphics erases; eraseTransientGraphic removes a
 * single entity that was added earlier.
 */
using System;
using System.Collections.Generic;

using autocad            = Autodesk.AutoCAD;
using colors             = Autodesk.AutoCAD.Colors;
using databaseservices   = Autodesk.AutoCAD.DatabaseServices;
using graphicsinterface  = Autodesk.AutoCAD.GraphicsInterface;
using geometry           = Autodesk.AutoCAD.Geometry;

namespace Acad
{
    public sealed partial class AcApi
    {
        #region Functions

        public static int[] getViewportNumbers()
        {
            // When pDb.TileMode is true, an empty array is returned without opening a transaction.
            if(pDb.TileMode) return new int[0];

            IList<int> list = new List<int>();
            using (databaseservices.Transaction transaction = pDb.TransactionManager.StartTransaction() ) {
                // This is a cast with as: if the active viewport object is not a Viewport,
                // viewport is null and the loop branch runs.
                databaseservices.Viewport viewport = transaction.GetObject(pEditor.ActiveViewportId, databaseservices.OpenMode.ForRead) as databaseservices.Viewport;
                // An active viewport numbered 1 yields just {1}. Otherwise the numbers of all
                // viewports from GetViewports(includeSystem: false) are listed in the order they
                // are returned.
                if (viewport != null && viewport.Number == 1) {
                    list.Add(1);
                } else {
                    foreach (databaseservices.ObjectId id in pDb.GetViewports(includeSystem: false)) {
                        viewport = (databaseservices.Viewport)transaction.GetObject(id, databaseservices.OpenMode.ForRead);
                        list.Add(viewport.Number);
                    }
                }
                // The objects were only read; committing ends the transaction normally instead of
                // aborting it on dispose.
                transaction.Commit();
            }
            int[] vpNumbers;
            // The list is copied to an array of exactly its count.
            vpNumbers = new int[list.Count];
            list.CopyTo(vpNumbers, 0);
            return vpNumbers;
        }

        public static void drawTransientGraphic(databaseservices.Entity entity, System.Drawing.Color color)
        {
            geometry.IntegerCollection integers = new geometry.IntegerCollection();
            // The entity itself is changed: it becomes red with lineweight 0.50 mm before pCtm
            // draws it.
            entity.Color = colors.Color.FromColor(System.Drawing.Color.Red);
            entity.LineWeight = databaseservices.LineWeight.LineWeight050;
            // An empty IntegerCollection is passed as the viewport list.
            pCtm.AddTransient(entity, graphicsinterface.TransientDrawingMode.DirectShortTerm, 0, integers);
        }
        public static void eraseTransientGraphic(databaseservices.Entity entity)
        {
            geometry.IntegerCollection integers = new geometry.IntegerCollection();
            // The entity must be the same object that was passed when it was drawn; the viewport
            // list is again empty.
            pCtm.EraseTransient(entity, integers);
        }

        public static void drawTransientGraphics(List<graphicsinterface.Drawable> drawables, System.Drawing.Color color, uint lineWeight)
        {
            geometry.IntegerCollection integers = new geometry.IntegerCollection();
            foreach (graphicsinterface.Drawable drawable in drawables) {
                // Each drawable is added unchanged, with the same mode and subdrawing mode 0 as in
                // drawTransientGraphic.
                pCtm.AddTransient(drawable, graphicsinterface.TransientDrawingMode.DirectShortTerm, 0, integers);
            }
        }
        public static void clearTransientGraphics(List<graphicsinterface.Drawable> drawables)
        {
            // One call erases every DirectShortTerm transient at subdrawing mode 0, including ones
            // not in the list. The drawables are disposed only after that, so the list must not be
            // drawn again.
            pCtm.EraseTransients(graphicsinterface.TransientDrawingMode.DirectShortTerm, 0, new geometry.IntegerCollection());

            foreach (graphicsinterface.Drawable drawable in drawables) {
                drawable.Dispose();
            }
        }

        public static void zoomToEntity(databaseservices.Entity entity)
        {
            using (databaseservices.Transaction trans = pTm.StartTransaction()) {
                databaseservices.Extents3d ext = new databaseservices.Extents3d();
                // Only X and Y of the extents are used. For min (0,0,0) and max (10,4,0) this
                // gives centre (5,2), width 10 and height 4.
                ext = entity.GeometricExtents;
                geometry.Point2d p1 = new geometry.Point2d(ext.MinPoint.X, ext.MinPoint.Y);
                geometry.Point2d p2 = new geometry.Point2d(ext.MaxPoint.X, ext.MaxPoint.Y);
                databaseservices.ViewTableRecord view = new databaseservices.ViewTableRecord();
                view.CenterPoint = p1 + ((p2 - p1) / 2.0);
                view.Height = p2.Y - p1.Y;
                view.Width = p2.X - p1.X;
                // The computed view is applied through SetCurrentView on pEd.
                pEd.SetCurrentView(view);
            }
        }
            #endregion
    }
}
