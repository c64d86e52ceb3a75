// Stand-in for the host's API: the COM faces Autodesk.AutoCAD.Interop AcadApplication and AcadDocument, views over
// the managed application and documents. GetInterfaceObject hands out objects registered by ProgId.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Interop
{
    public partial class AcadApplication
    {
        public static AcadApplication Instance { get; } = new AcadApplication();
        /// <summary>ProgId (case-insensitive, version suffix allowed) -> the object handed out; filled by the stand-in's parts.</summary>
        public static readonly Dictionary<string, Func<AcadApplication, object>> InterfaceObjects = new Dictionary<string, Func<AcadApplication, object>>(StringComparer.OrdinalIgnoreCase);
        public AcadDocument ActiveDocument => AcadDocument.For(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument);
        public string Version => "24.3s (LMS Tech)";
        public string Name => "AutoCAD";
        public string FullName => System.Reflection.Assembly.GetEntryAssembly()?.Location ?? "acad.exe";
        public string Path => System.IO.Path.GetDirectoryName(FullName);
        public bool Visible { get; set; } = true;
        public AcadApplication Application => this;
        /// <summary>
        /// AutoCAD starts the COM server registered for the ProgId, but this stub looks the ProgId
        /// up in InterfaceObjects. It then retries with trailing dotted parts dropped while two
        /// remain, so "A.B.13.6" tries "A.B.13" and then "A.B".
        /// </summary>
        public object GetInterfaceObject(string progId)
        {
            if (InterfaceObjects.TryGetValue(progId, out var f)) return f(this);
            // "AeccXUiLand.AeccApplication.13.6" -> "AeccXUiLand.AeccApplication"
            var parts = progId.Split('.');
            for (int n = parts.Length - 1; n >= 2; n--)
                if (InterfaceObjects.TryGetValue(string.Join(".", parts, 0, n), out f)) return f(this);
            throw new System.Runtime.InteropServices.COMException("Problem in loading application " + progId);
        }
        /// <summary>
        /// These bodies are empty in this stub, while in AutoCAD they zoom the view, refresh the
        /// display and quit.
        /// </summary>
        public void ZoomExtents() { }
        public void ZoomAll() { }
        public void Update() { }
        public void Quit() { }
    }

    public partial class AcadDocument
    {
        static readonly ConditionalWeakTable<Document, AcadDocument> map = new ConditionalWeakTable<Document, AcadDocument>();
        public static AcadDocument For(Document d) => d == null ? null : map.GetValue(d, x => new AcadDocument(x));
        internal Document Document { get; }
        AcadDocument(Document d) { Document = d; }
        public string Name => System.IO.Path.GetFileName(Document.Name);
        public string FullName => System.IO.Path.GetFullPath(Document.Name);
        public string Path => System.IO.Path.GetDirectoryName(FullName);
        public AcadApplication Application => AcadApplication.Instance;
        public bool Saved => true;
        public void SendCommand(string command) => HostInput.SendString(command);
        public void Save() => Document.Database.SaveAs(Document.Name, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current);
        public void SaveAs(string fullFileName) { Document.Database.SaveAs(fullFileName, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current); Document.Name = fullFileName; }
        public void Regen(int whichViewports) { }
        public object GetVariable(string name) => ApplicationServices.Application.GetSystemVariable(name);
        public void SetVariable(string name, object value) => ApplicationServices.Application.SetSystemVariable(name, value);
    }
}
