// Stand-in for the host's API: AutoCAD's PLINE command (a lightweight polyline through the points typed in the current UCS, ended by Enter).
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Runtime
{
    internal static class DrawHostCommands
    {
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register() => HostRunner.BuiltIns["PLINE"] = Pline;

        static void Pline()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            var ucs = doc.Editor.CurrentUserCoordinateSystem;
            var pl = new Polyline();
            PromptPointResult r;
            // Only points are taken here: no Arc, Width, Close or Undo options as AutoCAD's PLINE
            // offers, and any non-OK result ends input.
            while ((r = doc.Editor.GetPoint(new PromptPointOptions(pl.NumberOfVertices == 0 ? "Specify start point: " : "Specify next point: ") { AllowNone = true })).Status == PromptStatus.OK)
            {
                var p = r.Value.TransformBy(ucs);
                pl.AddVertexAt(pl.NumberOfVertices, new Point2d(p.X, p.Y), 0, 0, 0);
            }
            if (pl.NumberOfVertices < 2) return;
            using (var tr = doc.Database.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite);
                space.AppendEntity(pl);
                tr.AddNewlyCreatedDBObject(pl, true);
                tr.Commit();
            }
            Console.WriteLine("Polyline " + pl.Handle);
        }
    }
}
