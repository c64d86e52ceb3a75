' Lists the sample lines of one sample line group on a Civil 3D alignment, showing each line's
' station and left and right offsets, and copies the rows to the clipboard. On load, and on
' refresh, every alignment in the drawing is read, and those with groups are stored in a
' dictionary as their name mapped to their group names joined by "*". Choosing an alignment fills
' the group combo from that string. Choosing a group rescans the drawing for the matching
' alignment and group and rebuilds the list and two text buffers. The pick button adds an
' alignment chosen in the drawing by the same path.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.ApplicationServices


Namespace TorvoVex
Public Class ListSLGroups
    Dim cc As New COM_Code
    ''' <summary>
    ''' Set when the form starts closing, so a selection prompt that returns afterwards exits before
    ''' touching any controls.
    ''' </summary>
    Dim IAMCLOSING As Boolean = False
    Dim sTextTab As String = "" 'to capture text data and sent to clipboard
    Dim sTextComma As String = "" 'to capture text data and sent to clipboard
    Dim toolTip As New ToolTip
    ''' <summary>
    ''' Key is the alignment name and value is its group names joined by "*", for example groups "A"
    ''' and "B" give "A*B"; Add throws on a repeated name.
    ''' </summary>
    Dim AlignmentSLGroupNames As New Dictionary(Of String, String)
    Dim Alignments_Ids As New List(Of ObjectId)
    Dim Alignments_Names As New List(Of String)


    ''' <summary>
    ''' Picks one alignment in the drawing and adds it and its groups to the combo if it is not
    ''' already listed.
    ''' </summary>
    Private Sub btnAlign_Click(sender As Object, e As EventArgs) Handles btnAlign.Click
        '  get the alignment and its sample line groups from plan
        Static bButtonClick As Boolean
        ' The Static flag survives between clicks, so a second click while DoEvents or the prompt
        ' is pending is ignored.
        If bButtonClick = True Then Exit Sub
        bButtonClick = True 'prevent user to initiate if button is already in process
        gbAlignment.Enabled = False
        Me.Opacity = 0.75
        ' Lets the disabled, faded form repaint before focus moves to the drawing window.
        System.Windows.Forms.Application.DoEvents()


        Dim aTypedValue() As TypedValue = New TypedValue(0) {}
        ' The DXF start-name filter lets only alignment entities into the selection.
        aTypedValue.SetValue(New TypedValue(DxfCode.Start, "AECC_ALIGNMENT"), 0) ' filter to only alignments
        Dim selectionFilter As New SelectionFilter(aTypedValue)
        ' Ask the user to select an alignment
        '    options for the user prompt
        Dim promptOptions As New PromptSelectionOptions()
        ' SingleOnly ends the prompt after the first pick, so psr.Value(0) is the only item used.
        promptOptions.SingleOnly = True
        promptOptions.MessageForAdding = vbLf & "Select alignment: "

        Dim psr As PromptSelectionResult
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        doc.Window.Focus()
        psr = doc.Editor.GetSelection(promptOptions, selectionFilter)
        If IAMCLOSING Then Exit Sub

        ' On cancel or any other non-OK status the UI is restored and nothing is read.
        If psr.Status <> PromptStatus.OK Then
            bButtonClick = False
            gbAlignment.Enabled = True
            Me.Opacity = 1
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        Using lock As DocumentLock = doc.LockDocument()
            Using acaTrans As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim oAlignment As Alignment = DirectCast(acaTrans.GetObject(psr.Value(0).ObjectId, OpenMode.ForRead), Alignment)

                ' Names already in the combo are skipped, which also keeps the dictionary Add
                ' below from hitting a duplicate key.
                If cbAlign.Items.Contains(oAlignment.Name) = False Then
                    Dim sGroupNames As String = ""
                    For Each o As ObjectId In oAlignment.GetSampleLineGroupIds
                        Dim SLGroup As SampleLineGroup = DirectCast(o.GetObject(OpenMode.ForRead), SampleLineGroup)
                        sGroupNames &= If(sGroupNames.Equals(""), "", "*") & SLGroup.Name
                    Next

                    ' An alignment without groups is reported and not added, so every combo entry
                    ' has a non-empty group string.
                    If sGroupNames.Equals("") Then
                        MessageBox.Show("The selected alignment: " & oAlignment.Name & " contains no sample line groups", "Select Alignment", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        cbAlign.Items.Add(oAlignment.Name)
                        AlignmentSLGroupNames.Add(oAlignment.Name, sGroupNames)
                        ' Setting SelectedIndex raises cbAlign_SelectedIndexChanged, which fills
                        ' the group combo and in turn loads the station list.
                        cbAlign.SelectedIndex = cbAlign.FindStringExact(oAlignment.Name)
                    End If

                End If
                acaTrans.Dispose()
            End Using
        End Using


        gbAlignment.Enabled = True
        Me.Opacity = 1
        System.Windows.Forms.Application.DoEvents()
        bButtonClick = False
    End Sub


    Private Sub ListSLGroups_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        IAMCLOSING = True
        ' Passes False to UnLoadCOMObjects on cc as the form closes.
        cc.UnLoadCOMObjects(False)
    End Sub

    Private Sub ListSLGroups_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' If LoadCOMObjects on cc returns False the form is closed, though the rest of the load
        ' still runs first.
        If cc.LoadCOMObjects = False Then
            Me.Close()
        End If


        lvStations.Items.Clear()
        lvStations.Columns.Clear()
        ' The first column has zero width because ListViewItem.Text fills it; the visible data
        ' goes in the subitems added in GetStationData.
        lvStations.Columns.Add("", 0, HorizontalAlignment.Left)
        lvStations.Columns.Add("Station", 114, HorizontalAlignment.Right)
        lvStations.Columns.Add("Left Offset", 114, HorizontalAlignment.Right)
        lvStations.Columns.Add("Right Offset", 114, HorizontalAlignment.Right)
        lvStations.GridLines = True
        lvStations.BackColor = System.Drawing.Color.LightSkyBlue

        toolTip.ShowAlways = True
        toolTip.SetToolTip(btnRefresh, "Rescan alignments and sample line groups")
        toolTip.SetToolTip(btnAlign, "Pick alignment from drawing")
        ReloadAlignments()
    End Sub
    ''' <summary>
    ''' Clears all lists and rebuilds them from every alignment in the drawing, so picks made with
    ''' btnAlign are replaced by a full scan.
    ''' </summary>
    Private Sub ReloadAlignments()
        cbAlign.Items.Clear()
        AlignmentSLGroupNames.Clear()
        Alignments_Ids.Clear()
        Alignments_Names.Clear()
        Using lock As DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument
            Dim doc As CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
            Using acaTrans As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

                For Each ID As ObjectId In doc.GetAlignmentIds()
                    ' Any failure while reading one alignment, including a repeated name in the
                    ' dictionary, skips that alignment silently and the loop goes on.
                    Try
                        Dim oAlignment As Alignment = DirectCast(ID.GetObject(OpenMode.ForRead), Alignment)

                        Alignments_Ids.Add(ID)
                        Alignments_Names.Add(oAlignment.Name)

                        Dim sGroupNames As String = ""
                        For Each o As ObjectId In oAlignment.GetSampleLineGroupIds
                            Dim SLGroup As SampleLineGroup = DirectCast(o.GetObject(OpenMode.ForRead), SampleLineGroup)
                            ' Names are joined with "*" as separator, the same format
                            ' cbAlign_SelectedIndexChanged splits on.
                            sGroupNames &= If(sGroupNames.Equals(""), "", "*") & SLGroup.Name
                            Dim SLIds As ObjectIdCollection = SLGroup.GetSampleLineIds
                            For Each i As ObjectId In SLIds
                                Try
                                    Dim SL As SampleLine = DirectCast(i.GetObject(OpenMode.ForRead), SampleLine)
                                Catch
                                    Exit Try
                                End Try
                            Next
                            SLGroup.Dispose()
                        Next
                        ' Only alignments with at least one group reach the combo and the
                        ' dictionary, though both lists above hold every alignment read.
                        If sGroupNames.Equals("").Equals(False) Then
                            cbAlign.Items.Add(oAlignment.Name)
                            AlignmentSLGroupNames.Add(oAlignment.Name, sGroupNames)
                        End If
                        oAlignment.Dispose()
                    Catch

                    End Try
                Next
                acaTrans.Dispose()
            End Using
        End Using
        ' After Items.Clear the index is -1, so the first alignment is selected, which cascades
        ' into the group combo and the station list.
        If cbAlign.Items.Count > 0 AndAlso cbAlign.SelectedIndex = -1 Then
            cbAlign.SelectedIndex = 0
        ElseIf cbAlign.Items.Count = 0 Then
            cbGroups.Items.Clear()
            lvStations.Items.Clear()
            sTextTab = ""
            sTextComma = ""
        End If

    End Sub

    ''' <summary>
    ''' Finds the alignment and group by the text shown in the two combos and stops at the first
    ''' match of each.
    ''' </summary>
    Private Sub GetStationData()
        'Gets list of stations for currend alignment and group
        Dim dLOffset As Double, dROffset As Double, dStation As Double, oAlign As Alignment
        Dim bData As Boolean = False

        ' Both buffers are reset along with the list, so the clipboard always matches what is
        ' shown.
        lvStations.Items.Clear()
        sTextTab = "" 'reset the text string
        sTextComma = "" 'reset the text string
        Using lock As DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument
            Dim doc As CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument

            Using acaTrans As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

                For Each ID As ObjectId In doc.GetAlignmentIds()
                    Try
                        oAlign = DirectCast(ID.GetObject(OpenMode.ForRead), Alignment)
                        If oAlign.Name.Equals(cbAlign.Text) Then

                            For Each o As ObjectId In oAlign.GetSampleLineGroupIds
                                Dim SLGroup As SampleLineGroup = DirectCast(o.GetObject(OpenMode.ForRead), SampleLineGroup)
                                If SLGroup.Name.Equals(cbGroups.Text) Then
                                    Dim SLIds As ObjectIdCollection = SLGroup.GetSampleLineIds
                                    For Each i As ObjectId In SLIds
                                        Try
                                            Dim SL As SampleLine = DirectCast(i.GetObject(OpenMode.ForRead), SampleLine)
                                            ' The offset of the first vertex becomes the left
                                            ' offset and that of the last vertex the right offset;
                                            ' the station from StationOffset is overwritten and
                                            ' not used, since the row uses SL.Station.
                                            oAlign.StationOffset(SL.Vertices(0).Location.X, SL.Vertices(0).Location.Y, dStation, dLOffset)
                                            oAlign.StationOffset(SL.Vertices(SL.Vertices.Count - 1).Location.X, SL.Vertices(SL.Vertices.Count - 1).Location.Y, dStation, dROffset)
                                            Dim lvi As New ListViewItem
                                            lvi.Text = ""
                                            ' The station is formatted through the alignment's
                                            ' station equations, so it can differ from the raw
                                            ' SL.Station value.
                                            lvi.SubItems.Add(oAlign.GetStationStringWithEquations(SL.Station))
                                            lvi.SubItems.Add(dLOffset.ToString("0.000"))
                                            lvi.SubItems.Add(dROffset.ToString("0.000"))
                                            lvStations.Items.Add(lvi)
                                            ' Each row is prefixed with a newline, so the buffer
                                            ' starts with one that btnClipboard_Click strips; the
                                            ' tab text carries an extra raw station column that
                                            ' the comma text lacks.
                                            sTextTab = sTextTab & vbNewLine & oAlign.GetStationStringWithEquations(SL.Station) & vbTab & SL.Station.ToString("0.000") & vbTab & dLOffset.ToString("0.000") & vbTab & dROffset.ToString("0.000")
                                            sTextComma = sTextComma & vbNewLine & oAlign.GetStationStringWithEquations(SL.Station) & "," & dLOffset.ToString("0.000") & "," & dROffset.ToString("0.000")
                                        Catch
                                            Exit Try
                                        End Try
                                    Next
                                    ' Set once the named group is found, even if it yields no
                                    ' rows, so both loops stop at the first matching group.
                                    bData = True
                                End If
                                SLGroup.Dispose()
                                If bData = True Then Exit For
                            Next
                        End If
                        oAlign.Dispose()
                        If bData Then
                            Exit For
                        End If
                    Catch

                    End Try
                Next
                acaTrans.Dispose()

            End Using
        End Using
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Closing raises FormClosing, which sets IAMCLOSING and runs the unload on cc.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        ReloadAlignments()
    End Sub

    Private Sub cbGroups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbGroups.SelectedIndexChanged
        GetStationData()
    End Sub

    ''' <summary>
    ''' Clearing the combo in ReloadAlignments raises this with no selection, hence the early exit.
    ''' </summary>
    Private Sub cbAlign_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbAlign.SelectedIndexChanged
        If cbAlign.SelectedItem Is Nothing Then Exit Sub
        Dim GN As String = (AlignmentSLGroupNames.Item(cbAlign.SelectedItem.ToString))
        cbGroups.Items.Clear()
        ' Split on "*" turns the stored string back into the group names in the order they were
        ' read.
        cbGroups.Items.AddRange(Split(GN, "*"))
        ' The list was just cleared, so the index is -1 and the first group is selected, which
        ' raises GetStationData.
        If cbGroups.SelectedIndex = -1 Then
            cbGroups.SelectedIndex = 0
        End If
    End Sub
    Private Sub btnClipboard_Click(sender As Object, e As EventArgs) Handles btnClipboard.Click
        ' An empty buffer means no rows were built for the current group.
        If sTextTab.Length.Equals(0) Then
            MessageBox.Show("List is empty", "Clipboard", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            ' vbNewLine is CR LF here, so this removes the leading separator added before the
            ' first row; only the tab text is put on the clipboard.
            If sTextTab.StartsWith(vbCrLf) Then sTextTab = sTextTab.Substring(vbCrLf.Length)
            If sTextComma.StartsWith(vbCrLf) Then sTextComma = sTextComma.Substring(vbCrLf.Length)
            Clipboard.SetText(sTextTab, TextDataFormat.Text)
        End If
    End Sub


End Class
End Namespace
