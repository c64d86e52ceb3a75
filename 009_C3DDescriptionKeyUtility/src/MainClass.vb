' Registers a load hook that prints a loaded message to the active drawing's command line, and a
' PDKSCU command that opens the input form as a modeless dialog.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Public Class MainClass
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Try
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            ' No drawing may be open when the plugin loads, so the message is skipped in that
            ' case.
            If doc IsNot Nothing Then
                Dim ed As Editor = doc.Editor
                ed.WriteMessage(vbLf & "C3D Description Key Utility plugin loaded.")
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Error loading C3D Description Key Utility plugin:" & vbLf & vbLf & ex.Message, MsgBoxStyle.Exclamation, "C3D Description Key Utility - NETLOAD Error")
        End Try
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

    <CommandMethod("PDKSCU")>
        Public Sub Civil3D_DescriptionKeyUtility()
            Dim frm As New InputForm()
            ' Modeless, so the user can keep working in the drawing while the form stays open.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frm)
        End Sub

End Class
