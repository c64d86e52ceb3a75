' Shows a form for choosing a survey database and a set of Civil 3D COGO points, then opens the
' chosen points for write in one transaction and reports how many were processed. The user picks
' points in one of four ways: a manual pick, every COGO point in the drawing, or one of two
' database point lists. Each radio handler fills either ssPoints or lstPoints, and btnRestore
' checks whichever one the checked option needs. sCurrentSDB is the database drawn in bold in the
' combo box. The Activated handler reloads the list whenever the active database name no longer
' matches it. IsBusy, set by SetBusy and cleared by SetNotBusy, disables the form during longer
' work and stops close clicks while busy.
Imports Document = Autodesk.AutoCAD.ApplicationServices.Document
Imports DocumentLock = Autodesk.AutoCAD.ApplicationServices.DocumentLock
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices

Namespace PribeNia_Civil_3D_Utilities_2015
Public Class PointRotation

    Dim cc As New COM_Code

    ''' <summary>
    ''' Name of the database currently treated as open; it is set on Activated and by cmdSetSDB, and
    ''' the DrawItem handler draws the matching combo entry in bold.
    ''' </summary>
    Dim sCurrentSDB As String = ""
    Dim sOriginalSDB As String = ""
    ''' <summary>
    ''' Drawing selection built by btnSelect or rbDrawingAll_CheckedChanged; both reset it to
    ''' Nothing first so an old selection is never reused.
    ''' </summary>
    Dim ssPoints As SelectionSet = Nothing
    ''' <summary>
    ''' Database point list filled when either database radio button is checked; btnRestore needs it
    ''' to hold at least one entry for those options.
    ''' </summary>
    Dim lstPoints As List(Of Integer)
    Dim dwgPoints As List(Of Long)

    Dim IsBusy As Boolean = False

    ''' <summary>
    ''' Unchecking fires each radio's CheckedChanged handler, which puts the caption back to its Tag
    ''' text; turning off rbDrawingAll also clears ssPoints.
    ''' </summary>
    Private Sub ClearRadioButtons()

        rbDatabaseAll.Checked = False
        rbDrawingAll.Checked = False
        rbDwgDBAll.Checked = False
        rbSelect.Checked = False

    End Sub

    ''' <summary>
    ''' Does nothing if already busy, so nested calls don't run twice. btnClose and btnHelp stay
    ''' enabled, so the user can still close the form.
    ''' </summary>
    Private Sub SetBusy()

        If IsBusy = True Then
            Exit Sub
        End If

        IsBusy = True
        Me.Cursor = Cursors.WaitCursor

        ' Lets the wait cursor paint before the controls are disabled.
        Application.DoEvents()
        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is Button Then
                If ctrl.Name = "btnClose" Or ctrl.Name = "btnHelp" Then
                Else
                    ctrl.Enabled = False
                End If
            Else
                ctrl.Enabled = False
            End If

        Next
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Re-enables every control except btnClose and btnHelp, which SetBusy never disabled.
    ''' </summary>
    Private Sub SetNotBusy()

        If IsBusy = False Then
            Exit Sub
        End If

        For Each ctrl As Control In Me.Controls
            If ctrl.Name = "btnClose" Or ctrl.Name = "btnHelp" Then
            Else
                ctrl.Enabled = True
            End If
        Next
        Application.DoEvents()
        Me.Cursor = Cursors.Default
        Application.DoEvents()
        IsBusy = False

    End Sub

    ''' <summary>
    ''' Rebuilds the combo list and picks an entry in this order: sCurrentSDB if set, else the entry
    ''' shown before, else the first item. Example: if sCurrentSDB is "A" and the box showed "B",
    ''' the new selection is "A". If sCurrentSDB is empty and "B" is no longer listed, index 0 is
    ''' used.
    ''' </summary>
    Private Sub UpdateSurveyDatabaseList()

        Dim sOldSelection As String
        Dim sList As String
        Dim sChoices() As String
        Dim iCount As Integer

        sOldSelection = sCurrentSDB
        If cbDBList.SelectedIndex >= 0 Then
            sOldSelection = cbDBList.Text
        End If

        sList = cc.ListSurveyDatabases(sCurrentSDB)
        cbDBList.Items.Clear()
        Application.DoEvents()

        ' An empty result leaves the list empty with SelectedIndex -1, so cmdSetSDB returns
        ' without doing anything.
        If sList = "" Then
            Exit Sub
        End If

        If sOldSelection = "" Then
            sOldSelection = sCurrentSDB
        End If

        If sCurrentSDB <> "" And sCurrentSDB <> sOldSelection Then
            sOldSelection = sCurrentSDB
        End If

        ' Items are added exactly as split, with no trimming. Contains and IndexOf below compare
        ' whole strings, so " B" does not match "B".
        sChoices = Split(sList, ",")
        For iCount = LBound(sChoices) To UBound(sChoices)
            cbDBList.Items.Add(sChoices(iCount))
            Application.DoEvents()
        Next

        If cbDBList.Items.Count = 0 Then
            ' Nothing to select
        Else
            If sOldSelection.Length = 0 Then
                cbDBList.SelectedIndex = 0
            Else
                If cbDBList.Items.Contains(sOldSelection) Then
                    cbDBList.SelectedIndex = cbDBList.Items.IndexOf(sOldSelection)
                Else
                    cbDBList.SelectedIndex = 0
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only because Load sets OwnerDrawFixed. An Index of -1 means there is no item to draw,
    ''' so nothing is painted.
    ''' </summary>
    Private Sub cbDBList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbDBList.DrawItem

        If e.Index = -1 Then Exit Sub

        Dim cbox As ComboBox = CType(sender, ComboBox)
        ' A new font is built for each item and disposed after drawing, so the font in e.Font is
        ' never changed.
        Using brush As New SolidBrush(e.ForeColor)

            Dim myfont As Font = e.Font

            If cbox.Items.Item(e.Index).ToString = sCurrentSDB Then
                myfont = New Font(myfont, FontStyle.Bold)
            Else
                myfont = New Font(myfont, FontStyle.Regular)
            End If
            e.DrawBackground()
            e.Graphics.DrawString(cbox.Items.Item(e.Index), myfont, brush, e.Bounds)
            myfont.Dispose()
            e.DrawFocusRectangle()
        End Using

    End Sub

    ''' <summary>
    ''' Ignores the click while busy. Otherwise it stays busy until the form closes, so
    ''' FormClosing's own SetBusy does nothing.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        If IsBusy = True Then
            Exit Sub
        End If

        SetBusy()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs each time the form gets focus. The list is rebuilt only when the active database name
    ''' differs from sCurrentSDB, so a database switched outside the form shows up here.
    ''' </summary>
    Private Sub PointRotation_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Dim sDB As String = cc.ActiveSurveyDatabase

        If sDB <> sCurrentSDB Then
            sOriginalSDB = sDB
            sCurrentSDB = sDB
            SetBusy()
            UpdateSurveyDatabaseList()
            ClearRadioButtons()
            SetNotBusy()
        End If

    End Sub

    Private Sub PointRotation_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        SetBusy()
        cc.UnLoadCOMObjects(False)

    End Sub

    Private Sub PointRotation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' We could load up in a state where there is no drawing open

        If cc.LoadCOMObjects = False Then
            Me.Close()
        End If

        ' Each Tag keeps the original caption, so handlers can rebuild "Caption (n)" without
        ' counts piling up, e.g. "Select" and then "Select (5)" rather than "Select (3) (5)".
        rbDatabaseAll.Tag = rbDatabaseAll.Text
        rbDrawingAll.Tag = rbDrawingAll.Text
        rbSelect.Tag = rbSelect.Text
        rbDwgDBAll.Tag = rbDwgDBAll.Text

        cbDBList.DrawMode = DrawMode.OwnerDrawFixed

        UpdateSurveyDatabaseList()
        sOriginalSDB = sCurrentSDB

    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click


        SetBusy()
        UpdateSurveyDatabaseList()
        ClearRadioButtons()
        SetNotBusy()

    End Sub

    ''' <summary>
    ''' After the database is opened, Refresh redraws the list so the bold entry moves to the new
    ''' sCurrentSDB.
    ''' </summary>
    Private Sub cmdSetSDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetSDB.Click

        If cbDBList.SelectedIndex < 0 Then
            Exit Sub
        End If

        SetBusy()

        ' Requires a selected item. With an empty list SelectedIndex is -1 and the handler returns above.
        sCurrentSDB = cbDBList.Items.Item(cbDBList.SelectedIndex).ToString
        cc.OpenSurveyDatabase(sCurrentSDB)
        Application.DoEvents()

        cbDBList.Refresh()
        Application.DoEvents()

        ClearRadioButtons()
        SetNotBusy()

    End Sub

    ''' <summary>
    ''' Checking rbSelect runs its handler, which shows "(0)" because ssPoints was just cleared. If
    ''' the pick is cancelled, the caption stays at "(0)".
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click

        ssPoints = Nothing

        Dim acDoc As Document = AcadApp.DocumentManager.MdiActiveDocument
        Dim acDocEd As Editor = acDoc.Editor

        If rbSelect.Checked = False Then
            rbSelect.Checked = True
        End If
        Application.DoEvents()

        ' Create a TypedValue array to define the filter criteria
        Dim acTypValAr(0) As TypedValue
        ' The DXF start-name filter limits selection to COGO point entities.
        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "AECC_COGO_POINT"), 0)
        Dim acSelFtr As New SelectionFilter(acTypValAr)

        ' The form is hidden so the user can pick in the drawing, and it is shown again whatever
        ' the result.
        Me.Hide()
        Application.DoEvents()

        ' Request for objects to be selected in the drawing area
        Dim acSSPrompt As PromptSelectionResult

        acSSPrompt = acDocEd.GetSelection(acSelFtr)
        Application.DoEvents()

        Me.Show()
        Application.DoEvents()

        ' If the prompt status is not OK, nothing was selected
        If acSSPrompt.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        ssPoints = acSSPrompt.Value
        ' Example: Tag "Select" with 5 points picked gives "Select (5)".
        rbSelect.Text = rbSelect.Tag & " " & "(" & ssPoints.Count.ToString & ")"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs on both check and uncheck. ssPoints is cleared first, so switching to another option
    ''' drops the drawing-wide set.
    ''' </summary>
    Private Sub rbDrawingAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbDrawingAll.CheckedChanged

        ssPoints = Nothing

        rbDrawingAll.Text = rbDrawingAll.Tag
        Application.DoEvents()

        If rbDrawingAll.Checked = False Then
            Exit Sub
        End If

        rbDrawingAll.Text = rbDrawingAll.Tag & " " & "(0)"
        Application.DoEvents()

        Dim acDoc As Document = AcadApp.DocumentManager.MdiActiveDocument
        Dim acDocEd As Editor = acDoc.Editor

        ' Create a TypedValue array to define the filter criteria
        Dim acTypValAr(0) As TypedValue
        acTypValAr.SetValue(New TypedValue(DxfCode.Start, "AECC_COGO_POINT"), 0)
        Dim acSelFtr As New SelectionFilter(acTypValAr)

        ' Request for objects to be selected in the drawing area
        Dim acSSPrompt As PromptSelectionResult

        ' Takes every COGO point in the drawing with no prompt. If there are none, the status is
        ' not OK, ssPoints stays Nothing and the caption stays "(0)".
        acSSPrompt = acDocEd.SelectAll(acSelFtr)

        If acSSPrompt.Status = PromptStatus.OK Then
            ssPoints = acSSPrompt.Value
        Else
            Exit Sub
        End If

        Dim tr As Transaction
        Dim cogoPt As CogoPoint

        Dim acDocument As Document = AcadApp.DocumentManager.MdiActiveDocument

        ' The lock is taken before the transaction, and Finally releases both, so an error while
        ' opening a point still ends the transaction and frees the document.
        Dim lock As DocumentLock = acDocument.LockDocument
        tr = acDocument.Database.TransactionManager.StartTransaction

        Try
            If rbDrawingAll.Checked Or rbSelect.Checked = True Then
                For Each sel As SelectedObject In ssPoints
                    cogoPt = tr.GetObject(sel.ObjectId, OpenMode.ForWrite)
                    Dim bIsSurveyPoint As Boolean = cogoPt.IsSurveyPoint
                Next
            End If

            tr.Commit()
        Finally
            If Not tr Is Nothing Then tr.Dispose()
            lock.Dispose()
        End Try

        rbDrawingAll.Text = rbDrawingAll.Tag & " " & "(" & ssPoints.Count.ToString & ")"
        Application.DoEvents()

    End Sub

    Private Sub rbSelect_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSelect.CheckedChanged

        If rbSelect.Checked = True Then
            If ssPoints Is Nothing Then
                rbSelect.Text = rbSelect.Tag & " " & "(0)"
            Else
                rbSelect.Text = rbSelect.Tag & " " & "(" & ssPoints.Count.ToString & ")"
            End If
        Else
            rbSelect.Text = rbSelect.Tag
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shares its logic with rbDwgDBAll_CheckedChanged; the only difference is the False flag
    ''' passed to ListSurveyDBPoints. The count comes from the returned list.
    ''' </summary>
    Private Sub rbDatabaseAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbDatabaseAll.CheckedChanged

        rbDatabaseAll.Text = rbDatabaseAll.Tag
        Application.DoEvents()

        If rbDatabaseAll.Checked = False Then
            Exit Sub
        End If

        SetBusy()

        lstPoints = cc.ListSurveyDBPoints(False, dwgPoints)

        rbDatabaseAll.Text = rbDatabaseAll.Tag & " " & "(" & lstPoints.Count.ToString & ")"
        Application.DoEvents()

        SetNotBusy()

    End Sub

    Private Sub rbDwgDBAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbDwgDBAll.CheckedChanged

        rbDwgDBAll.Text = rbDwgDBAll.Tag
        Application.DoEvents()

        If rbDwgDBAll.Checked = False Then
            Exit Sub
        End If

        SetBusy()

        lstPoints = cc.ListSurveyDBPoints(True, dwgPoints)

        rbDwgDBAll.Text = rbDwgDBAll.Tag & " " & "(" & lstPoints.Count.ToString & ")"
        Application.DoEvents()

        SetNotBusy()

    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click

        If IsBusy = True Then
            Exit Sub
        End If

    End Sub

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click

        Dim bSelection As Boolean = False
        Dim bAll As Boolean = False

        bSelection = (ssPoints IsNot Nothing) AndAlso (ssPoints.Count > 0)
        bAll = (lstPoints IsNot Nothing) AndAlso (lstPoints.Count > 0)

        If rbDrawingAll.Checked Or rbSelect.Checked Then
            If bSelection = False Then
                MsgBox("No points are selected in the drawing", vbInformation, "Cannot Continue")
                Exit Sub
            End If
        Else
            If bAll = False Then
                MsgBox("No database points are inserted into the drawing", vbInformation, "Cannot Continue")
                Exit Sub
            End If
        End If

        Dim tr As Transaction
        Dim iCount As Integer
        Dim cogoPt As CogoPoint

        Dim acDocument As Document = AcadApp.DocumentManager.MdiActiveDocument

        iCount = 0

        If rbDrawingAll.Checked Or rbSelect.Checked Or (rbDatabaseAll.Checked And bAll) Or (rbDwgDBAll.Checked And bAll) Then
            Dim lock As DocumentLock = acDocument.LockDocument
            tr = acDocument.Database.TransactionManager.StartTransaction

            Try
                If rbDrawingAll.Checked Or rbSelect.Checked Then
                    ' Only the drawing and selection options open points here, so iCount equals
                    ' ssPoints.Count. For the database options the loop is skipped and the message
                    ' reports 0.
                    For Each sel As SelectedObject In ssPoints
                        cogoPt = tr.GetObject(sel.ObjectId, OpenMode.ForWrite)
                        iCount += 1
                    Next
                End If

                tr.Commit()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
                lock.Dispose()
            End Try

            Application.DoEvents()
            MsgBox("Updated " & iCount.ToString & " figure descriptions", vbInformation, "Complete")
        End If

    End Sub

    ''' <summary>
    ''' Upper-cases the name, removes non-letters from the end, then from the start, then cuts at
    ''' the first non-letter after the first character. Example: "pt12-ab3" becomes "PT12-AB" and
    ''' then "PT". An input such as "123" ends up empty and returns "***".
    ''' </summary>
    Private Function StripNumbers(ByVal sName As String) As String

        Dim sTest As String
        Dim iCount As Integer

        ' The string is reversed so the same loop that strips from the front can also strip from
        ' the end.
        sTest = StrReverse(sName.ToUpper)
        ' Remove trailing numbers
        Do While (sTest.Length > 0 AndAlso Char.IsLetter(sTest(0)).Equals(False))
            sTest = sTest.Substring(1)
        Loop
        sTest = StrReverse(sTest)
        ' Remove leading numbers
        Do While (sTest.Length > 0 AndAlso Char.IsLetter(sTest(0)).Equals(False))
            sTest = sTest.Substring(1)
        Loop

        ' Remove trailing characters
        For iCount = 1 To sTest.Length - 1
            If Char.IsLetter(sTest(iCount)).Equals(False) Then
                sTest = sTest.Substring(0, iCount)
                Exit For
            End If
        Next

        If sTest = "" Then
            ' Just incase there is no text (Unlikely)
            sTest = "***"
        End If

        StripNumbers = sTest

    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

    End Sub
End Class
End Namespace
