/*
 * Static shortcuts to the active AutoCAD drawing's document, database, transaction manager and
 * editor, plus the current transient graphics manager. Each getter looks up the active document
 * again on every call instead of caching it, so results follow whichever drawing is active at that
 * moment. Every value has a long name and a short alias that return the same thing.
 */
using autocad = Autodesk.AutoCAD;
using application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Acad
{
    public sealed partial class AcApi
    {
        public static autocad.ApplicationServices    .Document        pDocument    { get { return application.DocumentManager.MdiActiveDocument;    } }
        public static autocad.ApplicationServices    .Document        pDoc         { get { return application.DocumentManager.MdiActiveDocument;    } }
        /// <summary>
        /// Reads Database straight off the active document, so it throws a NullReferenceException
        /// when no drawing is open, whereas pDocument just returns null.
        /// </summary>
        public static autocad.DatabaseServices       .Database        pDatabase    { get { return application.DocumentManager.MdiActiveDocument.Database;  } }
        public static autocad.DatabaseServices       .Database        pDb          { get { return application.DocumentManager.MdiActiveDocument.Database; } }
        /// <summary>
        /// Goes through pDatabase, so it has the same active-document lookup and the same failure
        /// when no drawing is open.
        /// </summary>
        public static autocad.DatabaseServices       .TransactionManager    pTransactionManager    { get { return pDatabase.TransactionManager; } }
        public static autocad.DatabaseServices       .TransactionManager    pTm                    { get { return pDatabase.TransactionManager; } }
        public static autocad.EditorInput            .Editor          pEditor      { get { return application.DocumentManager.MdiActiveDocument.Editor;    } }
        public static autocad.EditorInput            .Editor          pEd          { get { return application.DocumentManager.MdiActiveDocument.Editor;    } }
        /// <summary>
        /// Does not depend on the active document and is fetched from AutoCAD's static accessor on
        /// each call.
        /// </summary>
        public static autocad.GraphicsInterface      .TransientManager pCurrentTransientManager { get { return autocad.GraphicsInterface.TransientManager.CurrentTransientManager; } }
        public static autocad.GraphicsInterface      .TransientManager pCtm                     { get { return autocad.GraphicsInterface.TransientManager.CurrentTransientManager; } }
    }
}
