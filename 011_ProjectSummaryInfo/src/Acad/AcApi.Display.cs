using System;
using System.Collections.Generic;

using autocad            = Autodesk.AutoCAD;
using colors             = Autodesk.AutoCAD.Colors;
using drawingfoundation  = Autodesk.AutoCAD.DatabaseServices;
using drawinginterface   = Autodesk.AutoCAD.GraphicsInterface;
using drawinggeometry    = Autodesk.AutoCAD.Geometry;

namespace Acad
{
    public sealed partial class AcApi
    {
        #region Functions

        public static int[] getViewportNumbers()
        {
            if(pDb.TileMode) return new int[0];

            IList<int> list = new List<int>();
            using (drawingfoundation.Transaction transaction = pDb.TransactionManager.StartTransaction() ) {
                drawingfoundation.Viewport viewport = transaction.GetObject(pEditor.ActiveViewportId, drawingfoundation.OpenMode.ForRead) as drawingfoundation.Viewport;
                if (viewport != null && viewport.Number == 1) {
                    list.Add(1);
                } else {
                    foreach (drawingfoundation.ObjectId id in pDb.GetViewports(includeSystem: false)) {
                        viewport = (drawingfoundation.Viewport)transaction.GetObject(id, drawingfoundation.OpenMode.ForRead);
                        list.Add(viewport.Number);
                    }
                }
                transaction.Commit();
            }
            int[] vpNumbers;
            vpNumbers = new int[list.Count];
            list.CopyTo(vpNumbers, 0);
            return vpNumbers;
        }

        public static void drawTransientGraphic(drawingfoundation.Entity entity, System.Drawing.Color color)
        {
            drawinggeometry.IntegerCollection integers = new drawinggeometry.IntegerCollection();
            entity.Color = colors.Color.FromColor(System.Drawing.Color.Red);
            entity.LineWeight = drawingfoundation.LineWeight.LineWeight050;
            pCtm.AddTransient(entity, drawinginterface.TransientDrawingMode.DirectShortTerm, 0, integers);
        }
        public static void eraseTransientGraphic(drawingfoundation.Entity entity)
        {
            drawinggeometry.IntegerCollection integers = new drawinggeometry.IntegerCollection();
            pCtm.EraseTransient(entity, integers);
        }

        public static void drawTransientGraphics(List<drawinginterface.Drawable> drawables, System.Drawing.Color color, uint lineWeight)
        {
            drawinggeometry.IntegerCollection integers = new drawinggeometry.IntegerCollection();
            foreach (drawinginterface.Drawable drawable in drawables) {
                pCtm.AddTransient(drawable, drawinginterface.TransientDrawingMode.DirectShortTerm, 0, integers);
            }
        }
        public static void clearTransientGraphics(List<drawinginterface.Drawable> drawables)
        {
            pCtm.EraseTransients(drawinginterface.TransientDrawingMode.DirectShortTerm, 0, new drawinggeometry.IntegerCollection());

            foreach (drawinginterface.Drawable drawable in drawables) {
                drawable.Dispose();
            }
        }

        public static void zoomToEntity(drawingfoundation.Entity entity)
        {
            using (drawingfoundation.Transaction trans = pTm.StartTransaction()) {
                drawingfoundation.Extents3d ext = new drawingfoundation.Extents3d();
                ext = entity.GeometricExtents;
                drawinggeometry.Point2d p1 = new drawinggeometry.Point2d(ext.MinPoint.X, ext.MinPoint.Y);
                drawinggeometry.Point2d p2 = new drawinggeometry.Point2d(ext.MaxPoint.X, ext.MaxPoint.Y);
                drawingfoundation.ViewTableRecord view = new drawingfoundation.ViewTableRecord();
                view.CenterPoint = p1 + ((p2 - p1) / 2.0);
                view.Height = p2.Y - p1.Y;
                view.Width = p2.X - p1.X;
                pEd.SetCurrentView(view);
            }
        }
            #endregion
    }
}
