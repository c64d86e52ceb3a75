' Sets the marker rotation, and optionally the label rotation, of Civil 3D COGO points from a
' bearing. The bearing comes either from a chosen alignment at each point's station, or from the
' azimuth between points picked in sequence (toward the previous point, toward the next point, or
' the average of both). In interactive mode, btnStart_Click keeps prompting for single points and
' rotates each one as it is picked, all inside one transaction that is committed when picking
' ends. In batch mode, btnStart_Click only stores a selection set in ssPoints, and btnRotate_Click
' then walks that set in order. A mode must be chosen in cbMode (ModeChange sets alignMode) before
' either button works, and the alignment is kept as alignmentId so each new transaction can reopen
' it.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports System.Math

Namespace PribeNia_Civil_3D_Utilities_2015
Public Class RotatePoints
    ''' <summary>
    ''' The order of these values matches cbMode indices 0 to 3, as mapped in ModeChange.
    ''' </summary>
    Private Enum AlignModeType
        AlignWithAlignment
        AlignWithPrevious
        AlignWithNext
        AlignWithBoth
    End Enum

    ''' <summary>
    ''' Opened in an earlier transaction and reopened from alignmentId at the start of each Start or
    ''' Rotate transaction; StartEnabled and the button handlers treat a non-Nothing value as
    ''' meaning an alignment has been chosen.
    ''' </summary>
    Dim pickAlignment As Alignment = Nothing
    ''' <summary>
    ''' Holds the latest selection from btnStart_Click: the whole set in batch mode, or a one-item
    ''' set for each interactive pick; btnRotate_Click processes it in selection order.
    ''' </summary>
    Dim ssPoints As SelectionSet = Nothing
    ''' <summary>
    ''' Extra marker offset in radians, which SetRotation subtracts; cbAddIncr_Click steps it by 45°
    ''' through the range -135° to 180°.
    ''' </summary>
    Dim dblAddIncr As Double = 0
    ''' <summary>
    ''' Offset in radians between marker and label rotation, used only while cbMatch is checked,
    ''' both in SetRotation and in onKeywordInput.
    ''' </summary>
    Dim dblAddIncrLabel As Double = 0
    Dim alignMode As AlignModeType = AlignModeType.AlignWithAlignment
    ''' <summary>
    ''' The part of lblPoint's text that HighlightLabelText marks; it is reapplied whenever
    ''' lblPoint.Text is restored from its Tag.
    ''' </summary>
    Dim txtHighlight As String = ""
    ''' <summary>
    ''' The last point rotated in interactive mode, which the E and R keywords adjust; while it is
    ''' Nothing, the next pick uses the plain prompt with no keywords.
    ''' </summary>
    Dim cogoPointManualAdjust As CogoPoint
    ''' <summary>
    ''' Set by FormClosing and checked right after each GetSelection returns, so a handler stops
    ''' instead of updating a form that is closing.
    ''' </summary>
    Dim IAMCLOSING As Boolean = False
    ''' <summary>
    ''' Kept across transactions so that every transaction opens its own copy of the alignment.
    ''' </summary>
    Dim alignmentId As ObjectId = ObjectId.Null

    ''' <summary>
    ''' Start needs an alignment only in alignment mode with interactive picking, because in batch
    ''' mode btnRotate_Click checks for the alignment again before rotating.
    ''' </summary>
    Private Function StartEnabled() As Boolean
        If alignMode.Equals(AlignModeType.AlignWithAlignment) Then
            Return If(rbBatch.Checked = False AndAlso pickAlignment Is Nothing, False, True)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Both angles are in radians. The smaller angle gets 2π added until the two are within π, and
    ''' then the mean is taken modulo 2π. In degrees, 350 and 10 become 350 and 370, giving a mean
    ''' of 360, which wraps to 0 rather than 180.
    ''' </summary>
    Private Function AverageBearing(Angle1 As Double, Angle2 As Double) As Double
        'returns an averaged bearing

        While Abs(Angle1 - Angle2) > PI 'more than 180 degrees apart
            If Angle1 < Angle2 Then
                Angle1 += PI + PI
            Else
                Angle2 += PI + PI
            End If
        End While

        Return ((Angle1 + Angle2) * 0.5) Mod (PI + PI)
    End Function

    ''' <summary>
    ''' Unparsable text becomes 90.000, and values that round to 0 or below become 0.000. Values
    ''' above 360 are reduced in steps of 360, so 725 becomes 5.000, while exactly 360 stays
    ''' 360.000.
    ''' </summary>
    Private Sub Validate_txtAngle()
        Dim dblAngle As Double

        If Double.TryParse(txtAngle.Text, dblAngle) Then
            If Math.Round(dblAngle, 3) > 0 Then
                While dblAngle > 360 : dblAngle -= 360 : End While
                txtAngle.Text = dblAngle.ToString("0.000")
            Else
                txtAngle.Text = "0.000"
            End If
        Else
            txtAngle.Text = "90.000"
        End If
    End Sub

    ''' <summary>
    ''' Only the first occurrence of HighlightText is marked, as a disabled link. An empty string,
    ''' or text that is not found, leaves the label with no links because they were cleared first.
    ''' </summary>
    Private Sub HighlightLabelText(lblControl As LinkLabel, HighlightText As String)
        Dim lenString As Integer = HighlightText.Length

        lblControl.Links.Clear()
        If lenString > 0 Then
            Dim indexStart As Integer = lblControl.Text.IndexOf(HighlightText)
            If indexStart >= 0 Then
                lblControl.Links.Add(indexStart, lenString).Enabled = False
            End If
        End If
    End Sub

    Private Sub btnAlign_Click(sender As Object, e As EventArgs) Handles btnAlign.Click
        ' The static flag prevents re-entry, because the DoEvents calls can process another click
        ' while the editor prompt is running.
        Static IAMBUSY As Boolean = False
        '######################
        If IAMBUSY Then Exit Sub
        IAMBUSY = True
        ' lblPoint.Tag holds the last selection text, so this undoes any "Operation complete" text
        ' that btnRotate_Click wrote.
        lblPoint.Text = lblPoint.Tag
        HighlightLabelText(lblPoint, txtHighlight)
        '######################
        gbInfo.Text = "Info - Select alignment mode - Cancel selection in dwg to exit mode"
        gbAdjust.Enabled = False
        gbMode.Enabled = False
        gbAlignment.Enabled = False
        gbLabel.Enabled = False
        btnStart.Enabled = False
        btnAlign.Enabled = False
        btnRotate.Enabled = False
        ' The form is dimmed and repainted before the blocking editor prompt starts.
        Me.Opacity = 0.75 : System.Windows.Forms.Application.DoEvents()

        Dim criteria(0) As TypedValue
        ' The DXF start-name filter means only alignments can be picked, and SingleOnly ends the
        ' prompt after one pick.
        criteria.SetValue(New TypedValue(DxfCode.Start, "AECC_ALIGNMENT"), 0)
        Dim filterList As New SelectionFilter(criteria)
        Dim selPromptOpts As New PromptSelectionOptions
        With selPromptOpts
            .SingleOnly = True
            .MessageForAdding = vbLf & "Select alignment: "
        End With

        Dim dwg As Document = Core.Application.DocumentManager.MdiActiveDocument
        ' Focus moves to the drawing window so the user can pick without first clicking into it.
        dwg.Window.Focus()

        Dim selectionResult As PromptSelectionResult = dwg.Editor.GetSelection(selPromptOpts, filterList)
        ' While the form is closing, the handler returns before touching any controls.
        If IAMCLOSING Then Exit Sub

        If selectionResult.Status = PromptStatus.OK Then
            Using tr As Transaction = dwg.Database.TransactionManager.StartTransaction
                ' The alignment is read in a transaction that is then disposed without Commit.
                ' Its id is kept so later transactions open it again.
                alignmentId = selectionResult.Value.Item(0).ObjectId
                ' This object belongs to a transaction that is disposed without a commit, so
                ' btnStart_Click and btnRotate_Click reopen it from alignmentId.
                pickAlignment = tr.GetObject(alignmentId, OpenMode.ForRead)
                lblAlignment.Text = "Alignment: " & pickAlignment.Name
                HighlightLabelText(lblAlignment, pickAlignment.Name)
                tr.Dispose()
            End Using
        End If

        gbInfo.Text = "Info"
        gbAdjust.Enabled = True
        gbMode.Enabled = True
        gbAlignment.Enabled = True
        gbLabel.Enabled = True
        ' Start may become enabled now that an alignment exists.
        btnStart.Enabled = StartEnabled()
        btnAlign.Enabled = True
        ' Rotate is enabled only in batch mode and only when a non-empty selection is stored; the
        ' same test appears in the other handlers.
        btnRotate.Enabled = If(rbBatch.Checked = False OrElse ssPoints Is Nothing OrElse ssPoints.Count <= 0, False, True)
        Me.Opacity = 1 : System.Windows.Forms.Application.DoEvents()
        '######################
        IAMBUSY = False
        '######################
    End Sub

    ''' <summary>
    ''' Raised during the keyword prompt, while btnStart_Click still has the point open for write. R
    ''' is tested before E: R subtracts 90° from the marker and E adds 90°, and any other input
    ''' changes nothing.
    ''' </summary>
    Private Sub onKeywordInput(sender As Object, e As SelectionTextInputEventArgs)
        If cogoPointManualAdjust Is Nothing Then Exit Sub
        If e.Input.Contains("R") Then
            'Cogo Point rotate 90° clockwise
            cogoPointManualAdjust.MarkerRotation -= PI * 0.5
        ElseIf e.Input.Contains("E") Then
            'Cogo Point rotate 90° cclockwise
            cogoPointManualAdjust.MarkerRotation += PI * 0.5
        Else
            Exit Sub
        End If
        ' Keeps the label tied to the adjusted marker, minus the label offset.
        If cbMatch.Checked Then cogoPointManualAdjust.LabelRotation = cogoPointManualAdjust.MarkerRotation - dblAddIncrLabel
        Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen() : System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The marker rotation is π/2 − Bearing − dblAddIncr, wrapped into 0..2π. For example, a
    ''' bearing of π with no offset gives −π/2, which wraps to 3π/2. A NaN or infinite bearing
    ''' leaves the point untouched.
    ''' </summary>
    Private Sub SetRotation(cogoPoint As CogoPoint, Bearing As Double, LabelAngle As Double)
        If Not Double.IsNaN(Bearing) AndAlso Not Double.IsInfinity(Bearing) Then
            Dim dRotation As Double = PI * 0.5 - Bearing - dblAddIncr
            ' Both 0 and exactly 2π pass this loop unchanged.
            While dRotation > 2.0 * PI OrElse dRotation < 0 : dRotation += If(dRotation < 0, 1, -1) * 2 * PI : End While
            cogoPoint.MarkerRotation = dRotation
            If cbMatch.Checked OrElse cbManual.Checked Then
                ' When cbMatch and cbManual are both checked, the manual angle on the next line
                ' wins because it is assigned last.
                If cbMatch.Checked Then dRotation = cogoPoint.MarkerRotation - dblAddIncrLabel
                If cbManual.Checked Then dRotation = LabelAngle
                While dRotation > 2.0 * PI OrElse dRotation < 0 : dRotation += If(dRotation < 0, 1, -1) * 2 * PI : End While
                cogoPoint.LabelRotation = dRotation
            End If
        End If
    End Sub

    ''' <summary>
    ''' In batch mode, this only stores one selection set and returns. In interactive mode, it loops
    ''' over single picks, rotating each point against the previous one or against the alignment,
    ''' until the user cancels or picks the same point twice.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Static IAMBUSY As Boolean = False
        '######################
        If IAMBUSY Then Exit Sub
        IAMBUSY = True
        lblPoint.Text = lblPoint.Tag
        HighlightLabelText(lblPoint, txtHighlight)
        '######################
        If cbMode.SelectedIndex >= 0 Then
            If alignMode.Equals(AlignModeType.AlignWithAlignment) AndAlso pickAlignment Is Nothing AndAlso rbSingle.Checked Then
                IAMBUSY = False
                Exit Sub
            End If
        Else
            IAMBUSY = False
            Exit Sub
        End If

        ' One of the two picking modes must be checked.
        If rbBatch.Checked OrElse rbSingle.Checked Then
        Else
            IAMBUSY = False
            Exit Sub
        End If

        gbInfo.Text = If(rbBatch.Checked, "Info - Batch mode", "Info - Interactive mode - Cancel selection in dwg to exit mode")
        gbMode.Enabled = False
        gbAlignment.Enabled = False
        btnStart.Enabled = False
        btnAlign.Enabled = False
        btnRotate.Enabled = False
        Me.Opacity = 0.75 : System.Windows.Forms.Application.DoEvents()

        '
        '   config selection dialog
        '
        '   mode: one-by-one, interactive
        '        perform rotation as you select each point
        '        click points sequentially - EZ
        '
        '   mode: batch add
        '        select/add points
        '

        ssPoints = Nothing

        Dim selPromptOptsPick1 As New PromptSelectionOptions
        Dim selPromptOptsPickInteractive As New PromptSelectionOptions
        Dim msg As String

        ' Interactive mode uses two prompts. The plain one is used until a point has been rotated,
        ' and after that the keyword prompt is used so E or R can adjust that point.
        If rbSingle.Checked Then
            selPromptOptsPick1.Keywords.Add("E - adj last point 90° ccw")
            selPromptOptsPick1.Keywords.Add("R - adj last point 90° cw")
            msg = selPromptOptsPick1.Keywords.GetDisplayString(True)
            selPromptOptsPick1.SingleOnly = True
            selPromptOptsPick1.MessageForAdding = vbLf & "Select point " & msg & ": "
            ' The handler is attached to an options object that exists only for this call.
            AddHandler selPromptOptsPick1.KeywordInput, AddressOf onKeywordInput
            selPromptOptsPickInteractive.SingleOnly = True
            selPromptOptsPickInteractive.MessageForAdding = vbLf & "Select point: "
        Else
            ' Batch mode allows many points and also lets the user remove points from the
            ' selection.
            selPromptOptsPick1.SingleOnly = False
            selPromptOptsPick1.MessageForAdding = vbLf & "Select points: "
            selPromptOptsPick1.MessageForRemoval = vbLf & "Remove points from selection: "
        End If

        Dim criteria(0) As TypedValue
        ' Only COGO points pass the filter.
        criteria.SetValue(New TypedValue(DxfCode.Start, "AECC_COGO_POINT"), 0)
        Dim filterList As New SelectionFilter(criteria)
        Dim selectionResult As PromptSelectionResult

        Dim dwg As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim BreakOut As Boolean = False

        Dim indexPoint As Integer = 0
        Dim errBearing As String = ""
        Dim bearing As Double
        Dim bearingPoint0 As CogoPoint = Nothing
        ' Cleared so that the first interactive pick uses the prompt without keywords.
        cogoPointManualAdjust = Nothing

        ' Every pick shares this lock and this single transaction. Rotations appear through Regen
        ' as they are made but are committed only after the loop ends.
        Using docLock As DocumentLock = dwg.LockDocument()
            Using tr As Transaction = dwg.Database.TransactionManager.StartTransaction
                ' The alignment is reopened in this transaction because the earlier object came
                ' from a transaction that has been disposed.
                If Not alignmentId.IsNull Then pickAlignment = tr.GetObject(alignmentId, OpenMode.ForRead)
                Do
                    dwg.Window.Focus()
                    Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                    If cogoPointManualAdjust Is Nothing AndAlso rbSingle.Checked Then
                        selectionResult = ed.GetSelection(selPromptOptsPickInteractive, filterList)
                    Else
                        selectionResult = ed.GetSelection(selPromptOptsPick1, filterList)
                    End If

                    ' Leaving here disposes the transaction without a commit, so the rotations
                    ' made during this loop are not kept.
                    If IAMCLOSING Then Exit Sub
                    Dim userValRad As Double
                    ' ANGDIR set to 1 means angles are measured clockwise, so the typed angle is
                    ' negated. Empty text gives 0 through Val.
                    If CInt(Core.Application.GetSystemVariable("ANGDIR")).Equals(1) Then
                        userValRad = -Val(txtAngle.Text) * PI / 180
                    Else
                        userValRad = Val(txtAngle.Text) * PI / 180
                    End If

                    If selectionResult.Status <> PromptStatus.OK Then
                        ' In Next and Both modes, the last picked point has no following point, so
                        ' when cbAuto is checked it gets the last computed bearing.
                        If indexPoint > 0 AndAlso cbAuto.Checked Then
                            If alignMode.Equals(AlignModeType.AlignWithNext) OrElse alignMode.Equals(AlignModeType.AlignWithBoth) Then
                                'rotate previous
                                If bearingPoint0 IsNot Nothing Then
                                    SetRotation(bearingPoint0, bearing, userValRad)
                                    ed.Regen() : System.Windows.Forms.Application.DoEvents()
                                End If
                            End If
                        End If
                        ' Any non-OK status ends the loop; batch mode also resets the label to
                        ' "(none)".
                        If Not rbBatch.Checked Then
                            Exit Do
                        Else
                            lblPoint.Text = "Selected point(s): (none)"
                            lblPoint.Tag = lblPoint.Text
                            txtHighlight = "(none)"
                            HighlightLabelText(lblPoint, txtHighlight)

                            Exit Do
                        End If
                    Else
                        ssPoints = selectionResult.Value
                    End If

                    ' Only the first item is opened. In interactive mode it is the picked point,
                    ' and in batch mode it only supplies the label text.
                    Dim pickedPoint As CogoPoint = tr.GetObject(ssPoints.Item(0).ObjectId, OpenMode.ForWrite)

                    ' Batch mode rotates nothing here; btnRotate_Click does that.
                    If rbBatch.Checked Then
                    ElseIf bearingPoint0 IsNot Nothing AndAlso bearingPoint0.Handle = pickedPoint.Handle Then
                        BreakOut = True
                    Else
                        If alignMode.Equals(AlignModeType.AlignWithAlignment) Then
                            'trust StartEnabled() works i.e. alignment was selected
                            Dim dStation As Double
                            Dim dOffset As Double

                            Try
                                ' StationOffset fills dStation and dOffset with the point's station
                                ' and offset. PointLocation then gives the alignment bearing at
                                ' that station. A point outside the alignment's station range
                                ' throws, and the exception is caught below.
                                pickAlignment.StationOffset(pickedPoint.Easting, pickedPoint.Northing, 0.0001, dStation, dOffset)
                                ' The bearing is taken at the station of the point's projection
                                ' onto the alignment.
                                pickAlignment.PointLocation(dStation, dOffset, 0.0001, Nothing, Nothing, bearing)
                                SetRotation(pickedPoint, bearing, userValRad)
                                bearingPoint0 = pickedPoint
                                cogoPointManualAdjust = pickedPoint
                                ed.Regen() : System.Windows.Forms.Application.DoEvents()
                            Catch ex As System.Exception
                                errBearing = " - invalid bearing calc, marker rotation not set"
                                ' Clearing both variables means the next pick uses the plain
                                ' prompt and is not compared with a point whose rotation failed.
                                bearingPoint0 = Nothing
                                cogoPointManualAdjust = Nothing
                            End Try

                        Else
                            ' In neighbor modes the first pick has nothing to measure from, so it
                            ' is only remembered.
                            If indexPoint.Equals(0) Then
                                bearingPoint0 = pickedPoint
                            Else
                                ' The bearing of the previous segment is kept so that Both mode
                                ' can average the incoming and outgoing segments.
                                Dim holdBearing As Double = bearing
                                ' The bearing is taken from the previous pick to the current pick.
                                bearing = Calc.Azimuth(bearingPoint0.Easting, bearingPoint0.Northing, pickedPoint.Easting, pickedPoint.Northing, 0)
                                If Double.IsNaN(bearing) OrElse Double.IsInfinity(bearing) Then
                                    errBearing = " - invalid bearing calc, marker rotation not set"
                                Else
                                    ' For picks A, B and C in Both mode: at B, with cbAuto
                                    ' checked, A gets bearing AB; at C, B gets the average of AB
                                    ' and BC; on cancel, with cbAuto checked, C gets BC. In
                                    ' Previous mode, each pick gets the bearing of the segment
                                    ' arriving at it.
                                    If alignMode = AlignModeType.AlignWithPrevious Or alignMode = AlignModeType.AlignWithBoth Then
                                        If alignMode = AlignModeType.AlignWithPrevious Then
                                            SetRotation(pickedPoint, bearing, userValRad)
                                            cogoPointManualAdjust = pickedPoint
                                        End If
                                        If indexPoint = 1 AndAlso cbAuto.Checked Then
                                            If alignMode.Equals(AlignModeType.AlignWithPrevious) OrElse alignMode.Equals(AlignModeType.AlignWithBoth) Then
                                                SetRotation(bearingPoint0, bearing, userValRad)
                                                cogoPointManualAdjust = bearingPoint0
                                            End If
                                        End If
                                        If indexPoint > 1 And alignMode = AlignModeType.AlignWithBoth Then
                                            SetRotation(bearingPoint0, AverageBearing(holdBearing, bearing), userValRad)
                                            cogoPointManualAdjust = bearingPoint0
                                        End If
                                        bearingPoint0 = pickedPoint
                                        ed.Regen() : System.Windows.Forms.Application.DoEvents()
                                    ElseIf alignMode = AlignModeType.AlignWithNext Then
                                        SetRotation(bearingPoint0, bearing, userValRad)
                                        bearingPoint0 = pickedPoint
                                        cogoPointManualAdjust = pickedPoint
                                        ed.Regen() : System.Windows.Forms.Application.DoEvents()
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If rbBatch.Checked Then
                        ' For example, five selected points whose first point is named P1 read "P1
                        ' and 4 more".
                        Dim s As String = pickedPoint.PointName & If(ssPoints.Count = 1, "", " and " & (ssPoints.Count - 1).ToString("0") & " more")
                        lblPoint.Text = "Selected point(s): " & s
                        lblPoint.Tag = lblPoint.Text
                        txtHighlight = s
                    Else
                        If BreakOut Then
                            MsgBox("Point selected twice. Command cancelled.", vbInformation, "Done")
                            Exit Do
                        Else
                            ' errBearing is empty unless the bearing calculation for this pick
                            ' failed.
                            lblPoint.Text = "Selected/last point: " & pickedPoint.PointName & errBearing
                            lblPoint.Tag = lblPoint.Text
                            txtHighlight = pickedPoint.PointName
                        End If
                    End If
                    HighlightLabelText(lblPoint, txtHighlight)
                    ' The error suffix applies to one pick only.
                    errBearing = ""
                    System.Windows.Forms.Application.DoEvents()

                    ' Batch mode ends after one selection, while interactive mode keeps prompting.
                    If rbBatch.Checked Then Exit Do
                    ' Counts every pick, including picks whose bearing failed.
                    indexPoint += 1
                Loop
                tr.Commit()
            End Using
        End Using

        gbInfo.Text = "Info"
        gbMode.Enabled = True
        gbAlignment.Enabled = True
        btnStart.Enabled = StartEnabled()
        ' Picking an alignment is offered only in alignment mode.
        btnAlign.Enabled = alignMode.Equals(AlignModeType.AlignWithAlignment)
        btnRotate.Enabled = If(rbBatch.Checked = False OrElse ssPoints Is Nothing OrElse ssPoints.Count <= 0, False, True)
        Me.Opacity = 1 : System.Windows.Forms.Application.DoEvents()
        '######################
        IAMBUSY = False
        '######################
    End Sub

    ''' <summary>
    ''' Interactive rotation happens during Start, so Rotate is disabled.
    ''' </summary>
    Private Sub rbSingle_CheckedChanged(sender As Object, e As EventArgs) Handles rbSingle.CheckedChanged
        If rbSingle.Checked = True Then
            btnStart.Text = "Interactive Pick >"
            btnRotate.Enabled = False
            btnStart.Enabled = StartEnabled()
        End If
    End Sub

    Private Sub rbBatch_CheckedChanged(sender As Object, e As EventArgs) Handles rbBatch.CheckedChanged
        If rbBatch.Checked = True Then
            btnStart.Text = "Select Points >"
            ' Rotate is re-enabled if a batch selection from earlier is still stored.
            btnRotate.Enabled = If(rbBatch.Checked = False OrElse ssPoints Is Nothing OrElse ssPoints.Count <= 0, False, True)
            btnStart.Enabled = StartEnabled()
        End If
    End Sub

    ''' <summary>
    ''' Only digits, the decimal point and control keys such as Backspace get through, so a minus
    ''' sign cannot be typed. Text with several decimal points fails TryParse on Leave and becomes
    ''' 90.000.
    ''' </summary>
    Private Sub txtAngle_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAngle.KeyPress
        If Char.IsNumber(e.KeyChar) = False Then
            If e.KeyChar.Equals("."c) Then
                'allow .3
            ElseIf Char.IsControl(e.KeyChar) Then
                'allow erase
            Else
                e.Handled = True

            End If
        End If
    End Sub

    Private Sub txtAngle_Leave(sender As Object, e As EventArgs) Handles txtAngle.Leave
        Validate_txtAngle()
    End Sub

    ''' <summary>
    ''' Index 0 is alignment mode. cbAuto is checked and enabled only for the neighbor modes
    ''' (indices 1 to 3), where it controls the first and last points.
    ''' </summary>
    Private Sub ModeChange()
        btnAlign.Enabled = cbMode.SelectedIndex.Equals(0)
        ' Equals(0).Equals(False) is true exactly when the index is not 0.
        cbAuto.Checked = cbMode.SelectedIndex.Equals(0).Equals(False)
        cbAuto.Enabled = cbMode.SelectedIndex.Equals(0).Equals(False)
        If cbMode.SelectedIndex = 0 Then
            alignMode = AlignModeType.AlignWithAlignment
            lblAlignment.Visible = True
        ElseIf cbMode.SelectedIndex = 1 Then
            alignMode = AlignModeType.AlignWithPrevious
            lblAlignment.Visible = False
        ElseIf cbMode.SelectedIndex = 2 Then
            alignMode = AlignModeType.AlignWithNext
            lblAlignment.Visible = False
        ElseIf cbMode.SelectedIndex = 3 Then
            alignMode = AlignModeType.AlignWithBoth
            lblAlignment.Visible = False
        End If
        btnStart.Enabled = StartEnabled()
    End Sub

    Private Sub cbMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMode.SelectedIndexChanged
        ModeChange()
    End Sub

    ''' <summary>
    ''' The degrees are read from the text, skipping its first four characters and its last one.
    ''' Each click advances 45° through 45, 90, 135, 180, -135, -90, -45 and 0.
    ''' </summary>
    Private Sub cbAddIncr_Click(sender As Object, e As EventArgs) Handles cbAddIncr.Click
        Dim addDeg As Integer = Val(cbAddIncr.Text.Substring(4, cbAddIncr.Text.Length - 5))
        If addDeg < 0 Then addDeg += 360
        addDeg += 45
        If addDeg > 180 Then addDeg -= 360
        dblAddIncr = addDeg / 180 * PI

        ' Every "0" in the Tag template is replaced by the new value. The box ends up checked
        ' exactly when the offset is nonzero, whatever the click did to it.
        cbAddIncr.Text = cbAddIncr.Tag.ToString.Replace("0", addDeg.ToString("0"))
        cbAddIncr.Checked = Not (addDeg = 0)
    End Sub

    Private Sub cbAddIncrLabel_Click(sender As Object, e As EventArgs) Handles cbAddIncrLabel.Click
        ' Uses the same 45° cycle as cbAddIncr_Click, but for the label offset.
        Dim addDeg As Integer = Val(cbAddIncrLabel.Text.Substring(4, cbAddIncrLabel.Text.Length - 5))
        If addDeg < 0 Then addDeg += 360
        addDeg += 45
        If addDeg > 180 Then addDeg -= 360
        dblAddIncrLabel = addDeg / 180 * PI

        cbAddIncrLabel.Text = cbAddIncrLabel.Tag.ToString.Replace("0", addDeg.ToString("0"))
        cbAddIncrLabel.Checked = Not (addDeg = 0)
        ' A label offset only takes effect through cbMatch, so a nonzero offset turns cbMatch on.
        If cbAddIncrLabel.Checked And Not cbMatch.Checked Then cbMatch.Checked = True
    End Sub

    ''' <summary>
    ''' A manual label angle excludes matching, so the label offset is reset to zero and its text is
    ''' restored from the Tag.
    ''' </summary>
    Private Sub cbManual_Click(sender As Object, e As EventArgs) Handles cbManual.Click
        If cbManual.Checked Then
            cbMatch.Checked = False
            cbAddIncrLabel.Checked = False
            cbAddIncrLabel.Text = cbAddIncrLabel.Tag
            dblAddIncrLabel = 0.0
        End If
    End Sub

    Private Sub cbMatch_Click(sender As Object, e As EventArgs) Handles cbMatch.Click
        ' Match and Manual are kept mutually exclusive.
        If cbMatch.Checked Then
            cbManual.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Applies rotations to the stored batch selection in selection order, within one locked
    ''' transaction, and then reports how many points succeeded.
    ''' </summary>
    Private Sub btnRotate_Click(sender As Object, e As EventArgs) Handles btnRotate.Click
        Static IAMBUSY As Boolean = False
        '######################
        If IAMBUSY Then Exit Sub
        IAMBUSY = True
        '######################
        Dim userValRad As Double
        If CInt(Core.Application.GetSystemVariable("ANGDIR")).Equals(1) Then
            userValRad = -Val(txtAngle.Text) * PI / 180
        Else
            userValRad = Val(txtAngle.Text) * PI / 180
        End If

        lblPoint.Text = lblPoint.Tag
        HighlightLabelText(lblPoint, txtHighlight)

        If cbMode.SelectedIndex >= 0 Then
            ' Alignment mode cannot rotate anything until an alignment has been picked.
            If alignMode.Equals(AlignModeType.AlignWithAlignment) AndAlso pickAlignment Is Nothing Then
                IAMBUSY = False
                Exit Sub
            End If
        Else
            IAMBUSY = False
            Exit Sub
        End If

        If rbBatch.Checked OrElse rbSingle.Checked Then
        Else
            IAMBUSY = False
            Exit Sub
        End If

        ' There must be a stored, non-empty selection.
        If ssPoints Is Nothing Then IAMBUSY = False : Exit Sub
        If ssPoints.Count = 0 Then IAMBUSY = False : Exit Sub

        ' Indices 1 to 3 measure between points, so they need at least two points.
        If ssPoints.Count.Equals(1) AndAlso cbMode.SelectedIndex >= 1 Then
            MessageBox.Show("Align with prev/next requires more than one point.", "Operation Cancelled - Warnings", MessageBoxButtons.OK, MessageBoxIcon.Information)
            IAMBUSY = False
            Exit Sub
        End If

        gbInfo.Text = "Info - Batch mode"
        gbMode.Enabled = False
        gbAlignment.Enabled = False
        btnStart.Enabled = False
        btnAlign.Enabled = False
        btnRotate.Enabled = False
        Me.Opacity = 0.75 : System.Windows.Forms.Application.DoEvents()

        Dim dwg As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim indexPoint As Integer = 0
        Dim prevPoint As CogoPoint = Nothing
        Dim bearing As Double
        Dim errBearing As String = ""
        Dim errCount As Integer = 0
        Using docLock As DocumentLock = dwg.LockDocument()
            Using tr As Transaction = dwg.Database.TransactionManager.StartTransaction()
                ' The alignment is reopened in this transaction, for the same reason as in
                ' btnStart_Click.
                If Not alignmentId.IsNull Then pickAlignment = tr.GetObject(alignmentId, OpenMode.ForRead)
                Dim ed As Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
                While indexPoint < ssPoints.Count
                    Dim pickedPoint As CogoPoint = tr.GetObject(ssPoints.Item(indexPoint).ObjectId, OpenMode.ForWrite)

                    If alignMode.Equals(AlignModeType.AlignWithAlignment) Then
                        'trust StartEnabled() works i.e. alignment was selected
                        Dim dEasting As Double
                        Dim dNorthing As Double
                        Dim dStation As Double
                        Dim dOffset As Double

                        Try
                            ' A point that cannot be located on the alignment throws; it is listed
                            ' and counted as a failure, and the loop continues.
                            pickAlignment.StationOffset(pickedPoint.Easting, pickedPoint.Northing, 0.0001, dStation, dOffset)
                            pickAlignment.PointLocation(dStation, dOffset, 0.0001, dEasting, dNorthing, bearing)
                            SetRotation(pickedPoint, bearing, userValRad)
                        Catch ex As System.Exception
                            errBearing &= If(errBearing = "", "", vbLf) & pickedPoint.PointName & " - invalid bearing calc, marker rotation not set"
                            errCount += 1
                        End Try
                        prevPoint = pickedPoint
                    Else
                        'not AlignWithAlignment - so prevPoint, nextPoint, both
                        If indexPoint.Equals(0) Then
                            prevPoint = pickedPoint
                        Else
                            ' holdBearing keeps the previous segment's bearing for the average in
                            ' Both mode.
                            Dim holdBearing As Double = bearing
                            bearing = Calc.Azimuth(prevPoint.Easting, prevPoint.Northing, pickedPoint.Easting, pickedPoint.Northing, 0)
                            If Double.IsNaN(bearing) OrElse Double.IsInfinity(bearing) Then
                                errBearing &= If(errBearing = "", "", vbLf) & pickedPoint.PointName & " - invalid bearing calc, marker rotation not set"
                                errCount += 1
                            Else
                                If alignMode.Equals(AlignModeType.AlignWithPrevious) Then
                                    ' For points A, B and C in Previous mode: with cbAuto checked,
                                    ' A gets AB; B gets AB; C gets BC.
                                    If indexPoint.Equals(1) AndAlso cbAuto.Checked Then SetRotation(prevPoint, bearing, userValRad)
                                    SetRotation(pickedPoint, bearing, userValRad)
                                ElseIf alignMode.Equals(AlignModeType.AlignWithBoth) Then
                                    If indexPoint = 1 AndAlso cbAuto.Checked Then SetRotation(prevPoint, bearing, userValRad)
                                    ' From the third point on, the middle point gets the average
                                    ' of its incoming and outgoing bearings.
                                    If indexPoint > 1 Then SetRotation(prevPoint, AverageBearing(holdBearing, bearing), userValRad)
                                ElseIf alignMode.Equals(AlignModeType.AlignWithNext) Then
                                    ' For points A, B and C in Next mode: A gets AB and B gets BC,
                                    ' and C is handled after the loop.
                                    SetRotation(prevPoint, bearing, userValRad)
                                End If
                            End If
                            prevPoint = pickedPoint
                        End If
                    End If
                    indexPoint += 1
                End While

                ' After the loop, indexPoint always equals the count, so this applies the last
                ' segment's bearing to the final point in Next and Both modes when cbAuto is
                ' checked.
                If indexPoint.Equals(ssPoints.Count) AndAlso (alignMode.Equals(AlignModeType.AlignWithNext) OrElse alignMode.Equals(AlignModeType.AlignWithBoth)) AndAlso cbAuto.Checked Then
                    SetRotation(prevPoint, bearing, userValRad)
                End If

                ' The transaction is committed before Regen so the redraw shows the saved
                ' rotations.
                tr.Commit()
                ed.Regen() : System.Windows.Forms.Application.DoEvents()
            End Using
        End Using

        ' The selection text is saved in Tag before it is overwritten, so the next button click
        ' can restore it.
        lblPoint.Tag = lblPoint.Text
        ' Successes are the selected points minus the failures; for example, 5 selected with 1
        ' failure gives "4 points adjusted".
        txtHighlight = (ssPoints.Count - errCount).ToString("0") & If((ssPoints.Count - errCount) = 1, " point", " points") & " adjusted"
        lblPoint.Text = "Operation complete: " & txtHighlight
        HighlightLabelText(lblPoint, txtHighlight)

        ' Points that failed are listed in a message only when at least one failure occurred.
        If errBearing = "" Then
        Else
            MessageBox.Show(txtHighlight & vbLf & vbLf & errBearing, "Operation Complete - Warnings", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        gbInfo.Text = "Info"
        gbMode.Enabled = True
        gbAlignment.Enabled = True
        btnStart.Enabled = StartEnabled()
        btnAlign.Enabled = True
        btnRotate.Enabled = If(rbBatch.Checked = False OrElse ssPoints Is Nothing OrElse ssPoints.Count <= 0, False, True)
        Me.Opacity = 1 : System.Windows.Forms.Application.DoEvents()
        '######################
        IAMBUSY = False
        '######################
    End Sub

    ''' <summary>
    ''' Defaults are set only while neither picking mode is checked, so later activations keep the
    ''' user's settings.
    ''' </summary>
    Private Sub RotatePoints_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If rbSingle.Checked = True Or rbBatch.Checked = True Then
            ' do nothing
        Else
            rbSingle.Checked = True
            cbMode.SelectedIndex = 0
            ModeChange()
        End If
    End Sub

    Private Sub RotatePoints_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Decrements the dialog counter kept in Main when this form closes.
        Main.PR_Dlg_Count -= 1
    End Sub

    Private Sub RotatePoints_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Flags the closing form so any handler waiting on a drawing prompt can leave as soon as
        ' the prompt returns.
        IAMCLOSING = True
    End Sub

End Class
End Namespace
