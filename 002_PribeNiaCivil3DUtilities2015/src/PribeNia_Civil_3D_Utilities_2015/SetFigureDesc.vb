' Gathers Civil 3D survey figures, either every one in the drawing or those picked on screen, and
' sets each figure's description to the first run of letters in its name. The selection handlers
' store their result in ssFigures, and the write step reads that shared field. The radio-button
' captions show the current count, rebuilt from the original captions saved in Tag at load. The
' write button wraps WriteDescriptions in error reporting. WriteDescriptions locks the document,
' updates every figure in one transaction, commits, and then leaves the figures selected.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DataShortcuts
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Settings

Namespace PribeNia_Civil_3D_Utilities_2015
Public Class SetFigureDesc
    ''' <summary>
    ''' Current set of figures. Nothing means no usable selection; each new selection attempt clears
    ''' it first so a failed attempt leaves no stale set behind.
    ''' </summary>
    Dim ssFigures As SelectionSet = Nothing
    Dim lstFigures As List(Of Integer)
    Dim dwgFigures As List(Of ObjectId)
    ''' <summary>
    ''' Guards SetBusy and SetNotBusy so each runs only on a state change, and makes btnClose and
    ''' btnHelp ignore clicks while set.
    ''' </summary>
    Dim IsBusy As Boolean = False

    ''' <summary>
    ''' Shows the wait cursor and disables controls. DoEvents before and after lets the cursor and
    ''' the disabled state repaint at once.
    ''' </summary>
    Private Sub SetBusy()
        If IsBusy = True Then Exit Sub

        IsBusy = True
        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        Dim ctl As Control
        For Each ctl In Me.Controls
            If TypeOf ctl Is Button Then
                ' Only Buttons with these names stay enabled. A non-button control with one of
                ' these names falls to the outer Else and is disabled.
                If ctl.Name = "btnClose" Or ctl.Name = "btnHelp" Or ctl.Name = "cbCode" Then
                Else
                    ctl.Enabled = False
                End If
            Else
                ctl.Enabled = False
            End If
        Next
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Re-enables every control except those with the three names, whatever their type. Controls
    ''' with those names are left as they are.
    ''' </summary>
    Private Sub SetNotBusy()

        If IsBusy = False Then Exit Sub

        Dim ctl As Control
        For Each ctl In Me.Controls
            If ctl.Name = "btnClose" Or ctl.Name = "btnHelp" Or ctl.Name = "cbCode" Then
            Else
                ctl.Enabled = True
            End If
        Next

        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = Cursors.Default
        System.Windows.Forms.Application.DoEvents()
        ' Cleared last so the guard still holds while the cursor is being restored.
        IsBusy = False

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        If IsBusy = True Then Exit Sub
        ' Marks the form busy before closing, so a second click during Close is ignored.
        Call SetBusy()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps the designer captions in Tag so count suffixes can be rebuilt without stacking. For
    ''' example, a caption of "Select" becomes "Select (12)", never "Select (12) (12)".
    ''' </summary>
    Private Sub FigureDesc_Load(sender As Object, e As EventArgs) Handles Me.Load
        rbDrawingAll.Tag = rbDrawingAll.Text
        rbSelect.Tag = rbSelect.Text
    End Sub

    ''' <summary>
    ''' Prompts the user to pick objects in the drawing, filtered by DXF start type to survey
    ''' figures only, and stores the result for the write step.
    ''' </summary>
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Dim sFilter() As TypedValue
        Dim res As PromptSelectionResult
        ' Cleared before prompting, so a cancelled or empty pick leaves ssFigures as Nothing and
        ' the write step refuses to run.
        ssFigures = Nothing
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        If rbSelect.Checked = False Then
            rbSelect.Checked = True
        End If
        System.Windows.Forms.Application.DoEvents()

        ReDim sFilter(0)
        sFilter.SetValue(New TypedValue(DxfCode.Start, "AECC_SVFIGURE"), 0)
        Dim ssFilter As SelectionFilter = New SelectionFilter(sFilter)

        ' The form is hidden while the editor prompts for objects and shown again whatever the
        ' prompt returns.
        Call Me.Hide()
        System.Windows.Forms.Application.DoEvents()

        res = ed.GetSelection(ssFilter)

        System.Windows.Forms.Application.DoEvents()
        Call Me.Show()
        System.Windows.Forms.Application.DoEvents()

        ' Cancel, or a pick with no matching figures, shows a count of 0.
        If res.Status <> PromptStatus.OK Then
            rbSelect.Text = rbSelect.Tag & " (0)"
            Exit Sub
        End If

        ssFigures = res.Value

        rbSelect.Text = rbSelect.Tag & " (" & ssFigures.Count.ToString & ")"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs on both check and uncheck. It always clears ssFigures and resets the caption, and only
    ''' when checked does it collect every figure with the same filter used for picking.
    ''' </summary>
    Private Sub rbDrawingAll_CheckedChanged(sender As Object, e As EventArgs) Handles rbDrawingAll.CheckedChanged
        ssFigures = Nothing
        rbDrawingAll.Text = rbDrawingAll.Tag
        System.Windows.Forms.Application.DoEvents()

        If rbDrawingAll.Checked = False Then Exit Sub
        rbDrawingAll.Text = rbDrawingAll.Tag & " (0)"
        System.Windows.Forms.Application.DoEvents()

        Dim res As PromptSelectionResult
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim sFilter() As TypedValue
        ReDim sFilter(0)
        sFilter.SetValue(New TypedValue(DxfCode.Start, "AECC_SVFIGURE"), 0)
        Dim ssFilter As SelectionFilter = New SelectionFilter(sFilter)
        res = ed.SelectAll(ssFilter)

        ' With no figures in the drawing the status is not OK, so the caption keeps "(0)" and
        ' ssFigures stays Nothing.
        If res.Status <> PromptStatus.OK Then Exit Sub

        ssFigures = res.Value
        rbDrawingAll.Text = rbDrawingAll.Tag & " (" & ssFigures.Count.ToString & ")"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shows the size of whatever set is held now, or 0 if none. The plain caption returns when
    ''' unchecked.
    ''' </summary>
    Private Sub rbSelect_CheckedChanged(sender As Object, e As EventArgs) Handles rbSelect.CheckedChanged

        If rbSelect.Checked = True Then
            If ssFigures Is Nothing Then
                rbSelect.Text = rbSelect.Tag & " (0)"
            Else
                rbSelect.Text = rbSelect.Tag & " (" & ssFigures.Count.ToString & ")"
            End If
        Else
            rbSelect.Text = rbSelect.Tag
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        If IsBusy Then Return

    End Sub


    ''' <summary>
    ''' The inner Catch reports details from GetErrorDetails at levels 0, -1 and -2. The outer Catch
    ''' covers a failure while building that report.
    ''' </summary>
    Private Sub btnWriteDescription_Click(sender As Object, e As EventArgs) Handles btnWriteDescription.Click

        Try
            Try
                Call WriteDescriptions()
            Catch ex As System.Exception
                Dim sDetail(2) As String : sDetail(0) = "" : sDetail(1) = "" : sDetail(2) = ""
                sDetail(0) = GetErrorDetails(ex, 0)
                sDetail(1) = GetErrorDetails(ex, -1)
                sDetail(2) = GetErrorDetails(ex, -2)
                MsgBox("WriteDescriptions Error" & vbLf &
                       vbLf & "Details 1: " & sDetail(0) &
                       vbLf & "Details 2: " & sDetail(1) &
                       vbLf & "Details 3: " & sDetail(2) &
                       vbLf & vbLf & "Message: " & ex.Message)
            End Try
        Catch ex As System.Exception
            MsgBox("WriteDescriptions Unknown Error")
        End Try
    End Sub

    ''' <summary>
    ''' Requires a non-empty ssFigures whenever either radio button is checked. If neither is
    ''' checked, nothing is written and no message appears.
    ''' </summary>
    Private Sub WriteDescriptions()

        Dim IsSDValid As Boolean = False
        Dim bvalid As Boolean = False

        IsSDValid = False
        bvalid = False

        If Not ssFigures Is Nothing Then
            If ssFigures.Count > 0 Then bvalid = True
        End If

        If Not lstFigures Is Nothing Then
            If lstFigures.Count > 0 Then IsSDValid = True
        End If

        If rbDrawingAll.Checked Or rbSelect.Checked Then
            If bvalid = False Then
                MsgBox("No figures are selected in the drawing", vbInformation, "Cannot Continue")
                Exit Sub
            End If
        End If

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim i As Integer = 0

        If rbDrawingAll.Checked Or rbSelect.Checked Then
            ' A lock is taken because this runs from a form event rather than from a command.
            Using docT As DocumentLock = doc.LockDocument
            Using TR As Transaction = doc.Database.TransactionManager.StartTransaction
                If rbDrawingAll.Checked Or rbSelect.Checked Then
                    For Each itm As SelectedObject In ssFigures
                        Dim fig As SurveyFigure
                        ' The selection filter admits only survey figure entities, so the cast is
                        ' expected to hold. Any exception leaves the transaction disposed without
                        ' Commit, so no figure is changed, and the caller reports the error.
                        fig = TR.GetObject(itm.ObjectId, OpenMode.ForWrite)
                        fig.Description = StripNumbers(fig.Name)
                        ' i counts the figures written and feeds the completion message.
                        i += 1
                    Next
                End If

                TR.Commit()
            End Using
            End Using
            ' Re-selects the updated figures as the implied selection, so the database update
            ' command named in the message can act on them.
            doc.Editor.SetImpliedSelection(ssFigures)
            System.Windows.Forms.Application.DoEvents()
            MsgBox("Updated " & i.ToString & " figure descriptions. Those figures are selected and you may use the BCUPDATEFIGURESINSDB command to write those descriptions back to the survey database.", MsgBoxStyle.Information, "Complete")
        End If

    End Sub

    ''' <summary>
    ''' Same flow as WriteDescriptions. Inside the same transaction it also issues
    ''' UPDATESVFIGUREFROMDWG through Editor.Command for each selected object, and it does not
    ''' reselect the figures afterwards.
    ''' </summary>
    Private Sub WriteDescriptions2()

        Dim IsSDValid As Boolean = False
        Dim bvalid As Boolean = False

        IsSDValid = False
        bvalid = False

        If Not ssFigures Is Nothing Then
            If ssFigures.Count > 0 Then bvalid = True
        End If

        If Not lstFigures Is Nothing Then
            If lstFigures.Count > 0 Then IsSDValid = True
        End If

        If rbDrawingAll.Checked Or rbSelect.Checked Then
            If bvalid = False Then
                MsgBox("No figures are selected in the drawing", vbInformation, "Cannot Continue")
                Exit Sub
            End If
        End If

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim i As Integer = 0

        If rbDrawingAll.Checked Or rbSelect.Checked Then
            Using docT As DocumentLock = doc.LockDocument
            Using TR As Transaction = doc.Database.TransactionManager.StartTransaction
                If rbDrawingAll.Checked Or rbSelect.Checked Then
                    For Each itm As SelectedObject In ssFigures
                        Dim fig As SurveyFigure
                        fig = TR.GetObject(itm.ObjectId, OpenMode.ForWrite)
                        fig.Description = StripNumbers(fig.Name)
                        i += 1
                    Next
                End If

                For Each itm As SelectedObject In ssFigures
                    doc.Editor.Command("UPDATESVFIGUREFROMDWG", itm)
                Next

                TR.Commit()
            End Using
            End Using
            System.Windows.Forms.Application.DoEvents()
            MsgBox("Updated " & i.ToString & " figure descriptions", MsgBoxStyle.Information, "Complete")
        End If

    End Sub

    ''' <summary>
    ''' Returns the first run of letters, upper-cased. For example, "12ep-3a" becomes "12EP-3A",
    ''' which reversed is "A3-PE21". Stripping non-letters from the reversed start removes nothing,
    ''' since "A" is a letter. Reversing back and stripping leading non-letters gives "EP-3A", and
    ''' cutting at the '-' at index 2 gives "EP".
    ''' </summary>
    Private Function StripNumbers(sName As String) As String

        Dim i As Integer
        Dim sTemp As String

        sTemp = StrReverse(sName.ToUpper)
        ' Working on the reversed string trims trailing non-letters using the same leading-strip
        ' loop.
        Do While sTemp.Length > 0 AndAlso (Char.IsLetter(sTemp.Chars(0)) = False)
            sTemp = sTemp.Substring(1)
        Loop
        sTemp = StrReverse(sTemp)

        Do While sTemp.Length > 0 AndAlso (Char.IsLetter(sTemp.Chars(0)) = False)
            sTemp = sTemp.Substring(1)
        Loop

        ' Starts at index 1 because index 0 is already known to be a letter, or the string is
        ' empty.
        For i = 1 To sTemp.Length - 1 Step 1
            If Char.IsLetter(sTemp.Chars(i)) = False Then
                sTemp = sTemp.Substring(0, i)
                Exit For
            End If
        Next

        ' A name with no letters, such as "123", ends empty and gets "***" as its description.
        If sTemp = "" Then sTemp = "***"
        Return sTemp

    End Function

End Class
End Namespace
