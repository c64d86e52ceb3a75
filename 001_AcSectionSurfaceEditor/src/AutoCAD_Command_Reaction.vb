' Two AutoCAD commands drive the section-surface tools: one shows the editor's form as a modeless
' dialog, and the other makes section surfaces for a picked alignment. The second prompts for an
' alignment and a name prefix, runs the make-section-surfaces operation through the editor's
' operation manager, and then rebuilds the matching surfaces. Both get the Editor from
' GetSectionSurfaceEditor with their own CommandId and stop quietly when it returns Nothing. An
' exception that reaches the outer Catch is shown in a message box titled with Editor.Name instead
' of reaching AutoCAD.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand

Public Module CommandLaunchSectionSurfaceEditor
    <Autodesk.AutoCAD.Runtime.CommandMethod("AcLaunchSectionSurfaceEditor")> _
    Public Sub LaunchSectionSurfaceEditor()
        ' This call sits before the Try, so an exception from it is not caught by the handler
        ' below.
        SetSectionViewDisplayOrder()
        Try
            Dim sse As Editor = GetSectionSurfaceEditor(CommandId.LaunchSectionSurfaceEditor)
            If sse IsNot Nothing Then
                ' ShowModelessDialog returns at once, so the command ends while the form stays
                ' open.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(sse.EditForm)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, Editor.Name, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
End Module

Public Module CommandMakeSectionSurfaces
    <Autodesk.AutoCAD.Runtime.CommandMethod("AcCreateSectionSurfaces")> _
    Public Sub MakeSectionSurfaces()
        Try
            Dim sse As Editor = GetSectionSurfaceEditor(CommandId.MakeSectionSurfaces)
            If sse Is Nothing Then
                Exit Sub
            End If

            Dim objAlign As AeccAlignment
            Dim objData As Object = Nothing
            Dim objType As Object = Nothing
            Try
                ' GetEntity fills objData and objType by reference, and any exception from the
                ' pick, such as a cancel, is reported as no alignment selected.
                sse.CivilDocument.Utility.GetEntity(objData, objType, "Select an alignment: ")
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("No alignment selected.", Editor.Name, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End Try

            ' Picking any other kind of entity ends the command here, so objAlign is only ever set
            ' from an AeccAlignment.
            If TypeOf objData Is AeccAlignment = False Then
                System.Windows.Forms.MessageBox.Show("The selected object is not an alignment. Please select an alignment.", Editor.Name, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            objAlign = CType(objData, AeccAlignment)

            ' Get the prefix for the surface name
            Dim prefix As String = String.Empty
            Try
                prefix = sse.CivilDocument.Utility.GetString(1, vbLf & "Enter a prefix to all the names of newly created section surfaces (optional): ")
            Catch ex As Exception
                ' A cancelled prompt ends the command with no message, unlike the alignment pick.
                Return
            End Try
            ' An empty prefix has no characters, so IndexOfAny returns -1 and it passes; a prefix
            ' holding any one reserved character is rejected.
            If prefix.IndexOfAny(ManagerSurface.SSE_SURFACE_NAME_RESERVED_CHARACTERS.ToCharArray()) >= 0 Then
                System.Windows.Forms.MessageBox.Show("The following characters are not valid in section surface names: " & ManagerSurface.SSE_SURFACE_NAME_RESERVED_CHARACTERS, Editor.Name, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Do the operation
            Dim mss As OperationMakeSectionSurfaces = CType(sse.OperationManager.CreateOperation(OperationId.MakeSectionSurfaces), OperationMakeSectionSurfaces)
            ' PerformOperation runs only when Initialize returns True, but either way control goes
            ' on to the rebuild loop.
            If mss.Initialize(objAlign, prefix) Then
                sse.OperationManager.PerformOperation(mss)
            End If

            ' Rebuild all section surfaces
            For Each surface As AeccSurface In sse.Surfaces
                ' The match ignores case and can fall anywhere in the name, so "Road-Section
                ' Based" and "x-SECTION BASED y" both match, and surfaces that existed before this
                ' run are rebuilt too.
                If surface.Name.ToLower.Contains("-section based") Then
                    surface.Rebuild()
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, Editor.Name, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
End Module
