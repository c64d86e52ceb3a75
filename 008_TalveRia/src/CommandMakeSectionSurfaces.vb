' Provides a Lisp function that reports the module as loaded and two commands for creating section
' surfaces. BCCreateSectionSurfaces only opens the CreateXSsurfaces dialog. The older command-line
' version does its steps in order: it gets the editor, asks the user to pick an alignment through
' the COM utility, asks for an optional name prefix and checks its characters, then creates the
' MakeSectionSurfaces operation through the editor's operation manager and runs it. Afterwards it
' rebuilds the editor's surfaces whose names contain the section-based suffix.
Imports Autodesk.Aec.PropertyData.Interop
Imports Autodesk.Aec.PropertyData.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Public Module CommandMakeSectionSurfaces
    ''' <summary>
    ''' Only return true so that BricsCAD can load the command manager to run a section surface editor command.
    ''' </summary>
    ''' <param name="rbArgs"></param>
    ''' <returns>always true!</returns>
    <LispFunction("TalveRiaIsLoaded")> _
    Public Function TalveRiaIsLoaded(rbArgs As ResultBuffer) As Object
        ' The argument buffer is ignored; callers only need a true result to know the command set
        ' is loaded.
        Return True
    End Function
    <CommandMethod("BCCreateSectionSurfaces")> _
    Public Sub MakeSectionSurfacesUI()
        If Main.CanContinueWithOneAutoCADRunning.Equals(False) Then Exit Sub
        Dim make_ss As CreateXSsurfaces = New CreateXSsurfaces
        AcadApp.ShowModelessDialog(make_ss)
    End Sub
    <CommandMethod("BCCreateSectionSurfacesOld")> _
    Public Sub MakeSectionSurfaces()
        If Main.CanContinueWithOneAutoCADRunning.Equals(False) Then Exit Sub
        ' Any exception below that is not caught inside ends the command with an error message.
        Try
            'Get the section surface editor to perform the operation on.
            Dim se As Editor = Main.GetSectionSurfaceEditor(CommandId.MakeSectionSurfaces)
            If se Is Nothing Then Exit Sub
            Dim bc_alignment As AeccAlignment
            Dim acad_alignment As Object = Nothing
            Dim sub_entity As Object = Nothing
            Try
                ' GetEntity throws when the user cancels or picks nothing, so any exception here
                ' is reported as no selection.
                CType(se.Document.Utility, Autodesk.AutoCAD.Interop.IAcadUtility).GetEntity(acad_alignment, sub_entity, "Select an alignment: ")
            Catch ex As System.Exception
                Dim msg As String = "No alignment selected."
                Main.ShowMessageOKError(msg, Nothing)
                Exit Sub
            End Try
            If TypeOf acad_alignment Is AeccAlignment Then
                bc_alignment = CType(acad_alignment, AeccAlignment)
            Else
                Dim msg As String = "The selected object is not an alignment. Please select an alignment."
                Main.ShowMessageOKError(msg, Nothing)
                Exit Sub
            End If
            Dim str_prefix As String = String.Empty
            Try
                ' The first argument of 1 lets the prefix contain spaces; pressing Escape throws,
                ' and the command ends without a message.
                str_prefix = CType(se.Document.Utility, Autodesk.AutoCAD.Interop.IAcadUtility).GetString(1, vbLf & "Enter a prefix to all the names of newly created section surfaces (optional): ")
            Catch ex As System.Exception
                Exit Sub
            End Try
            ' An empty prefix passes because IndexOfAny returns -1; for example, "A/B" gives index
            ' 1 and is rejected.
            If str_prefix.IndexOfAny("<>/\"":;=|,*?`".ToCharArray) >= 0 Then
                Dim msg As String = "The following characters are not valid in section surface names: <>/\"":;=|,*?`"
                Main.ShowMessageOKError(msg, Nothing)
                Exit Sub
            End If

            Dim op_ss As OperationMakeSectionSurfaces = CType(se.OperationManager.CreateOperation(OperationId.MakeSectionSurfaces), OperationMakeSectionSurfaces)
            ' If Initialize returns False the operation is not performed, but the rebuild loop
            ' below still runs.
            If op_ss.Initialize(Nothing, bc_alignment, str_prefix, "-Section Based", Nothing, Nothing, Nothing, "", "") Then se.OperationManager.PerformOperation(op_ss)
            ' The match ignores case, so "P1-Section Based" becomes "p1-section based" and is
            ' rebuilt. Any surface already named with this text is also rebuilt, not only the new
            ' ones.
            For Each surf As AeccSurface In se.Surfaces
                If surf.Name.ToLower.Contains("-section based") Then surf.Rebuild()
            Next
        Catch ex As System.Exception
            Main.ShowMessageOKError("Creating section surfaces failed: " & ex.Message, Nothing)
        End Try
    End Sub
End Module
