Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' AutoCAD calls Initialize on load and Terminate on unload; both are empty.
''' </summary>
Public Class AcSectionSurfaceEditorApplication
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ' Nothing to do here.
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        ' Nothing to do here.
    End Sub

End Class
