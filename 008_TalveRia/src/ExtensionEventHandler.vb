' Registers with AutoCAD as an extension application whose load and unload hooks do nothing.
Imports Autodesk.AutoCAD.Runtime

Public Class ExtensionEventHandler
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Return
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Return
    End Sub
End Class
