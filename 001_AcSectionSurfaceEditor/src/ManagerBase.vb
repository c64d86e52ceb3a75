' Holds the Editor passed at construction in a protected field for derived manager classes to use.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Public Class ManagerBase
	Protected m_editor As Editor = Nothing

       Public Sub New(ByVal sectionSurfaceEditor As Editor)
           m_editor = sectionSurfaceEditor
       End Sub
   End Class
