' Shows and edits the label settings stored on FigureLabel.MyDrawOverrule. On load, and again
' after the defaults button, InitControls copies each setting into its control. Each control's
' event handler then writes its value straight back to the matching setting. While InitControls
' fills the controls, boolSkipChecks is raised so those programmatic changes are not echoed back
' or allowed to advance the distance cycle. Text size is filtered per keystroke and validated when
' the box loses focus, and color is stored as a short code string.
Namespace PribeNia_Civil_3D_Utilities_2015
Public Class FigureLabelOptions

    ''' <summary>
    ''' The label's own text is the only record of the toggle here: finding "auto" in it means
    ''' auto-shrink is on, so a double-click switches both the caption and FigureLabelAuto to the
    ''' opposite mode.
    ''' </summary>
    Private Sub lbTextSize_DoubleClick(sender As Object, e As EventArgs) Handles lbTextSize.DoubleClick
        'Toggle auto-shrink for figure and polyline label text size
        If lbTextSize.Text.Contains("auto") Then
            lbTextSize.Text = "Text size (fixed):"
            FigureLabel.MyDrawOverrule.FigureLabelAuto = False
        Else
            lbTextSize.Text = "Text size (auto-shrink):"
            FigureLabel.MyDrawOverrule.FigureLabelAuto = True
        End If
    End Sub

    ''' <summary>
    ''' Set to True only for the duration of InitControls, so the CheckedChanged and text handlers
    ''' ignore the control changes it makes while loading settings.
    ''' </summary>
    Dim boolSkipChecks As Boolean = False

    ''' <summary>
    ''' Each simple checkbox handler below follows this pattern: outside InitControls, copy the
    ''' box's Checked value into one overrule setting.
    ''' </summary>
    Private Sub cbFigures_CheckedChanged(sender As Object, e As EventArgs) Handles cbFigures.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelON_Figure = cbFigures.Checked
    End Sub

    Private Sub cb3DPoly_CheckedChanged(sender As Object, e As EventArgs) Handles cb3DPoly.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelON_3DPoly = cb3DPoly.Checked
    End Sub

    Private Sub cb2DPoly_CheckedChanged(sender As Object, e As EventArgs) Handles cb2DPoly.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelON_2DPoly = cb2DPoly.Checked
    End Sub

    Private Sub cbLayer_CheckedChanged(sender As Object, e As EventArgs) Handles cbLayer.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Layer = cbLayer.Checked
    End Sub

    Private Sub cbName_CheckedChanged(sender As Object, e As EventArgs) Handles cbName.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Name = cbName.Checked
    End Sub

    Private Sub cbAlign_CheckedChanged(sender As Object, e As EventArgs) Handles cbAlign.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelAlign = cbAlign.Checked
    End Sub

    Private Sub cbRomanS_CheckedChanged(sender As Object, e As EventArgs) Handles cbRomanS.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelRomanS = cbRomanS.Checked
    End Sub

    Private Sub cbFlip_CheckedChanged(sender As Object, e As EventArgs) Handles cbFlip.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelFlip = cbFlip.Checked
    End Sub

    Private Sub cbDescription_CheckedChanged(sender As Object, e As EventArgs) Handles cbDescription.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Description = cbDescription.Checked
    End Sub

    Private Sub cbDistance_CheckedChanged(sender As Object, e As EventArgs) Handles cbDistance.CheckedChanged

        ' Static, so it keeps its value between calls; it guards against re-entry, because
        ' assigning cbDistance.Checked further down raises CheckedChanged again while this call is
        ' still running.
        Static boolCbAlreadyVisitedString_Distance As Boolean

        If boolSkipChecks Then Exit Sub
        If boolCbAlreadyVisitedString_Distance Then Exit Sub 'avoid endless loop
        boolCbAlreadyVisitedString_Distance = True

        'cbDistance.Text states:
        '1. Empty
        '2. Distance 2D
        '3. Distance 3D
        '4. Distance 2D/3D
        '5. Distance1

        ' "Distance 2D/3D" - > "Distance1"
        If cbDistance.Text = "Distance 2D/3D" Then
            ' "Distance 2D/3D" is parked as "Distance1" rather than set straight to "Distance",
            ' because the "Distance" test below would otherwise advance it again to "Distance 2D"
            ' in the same pass.
            cbDistance.Text = "Distance1"
        End If

        'cbDistance changes:
        'making empty into 2D: 2D
        'making 2D into 3D: 3D
        'making 3D into 2D/3D: 2D/3D
        'making 2D/3D into empty: Distance1 (at top)
        'then change checkbox value to empty: Distance


        If cbDistance.Text = "Distance 3D" Then
            ' The tests run from the latest state back to the earliest, so each click moves
            ' exactly one step. For example, "Distance 2D" becomes "Distance 3D", and the later
            ' tests for "Distance" and "Distance1" then fail, since they compare the whole text.
            cbDistance.Text = "Distance 2D/3D"
        End If
        If cbDistance.Text = "Distance 2D" Then
            cbDistance.Text = "Distance 3D"
        End If
        If cbDistance.Text = "Distance" Then
            cbDistance.Text = "Distance 2D"
        End If
        If cbDistance.Text = "Distance1" Then
            ' Checked last, so the parked 2D/3D state lands on plain "Distance" and stops there.
            cbDistance.Text = "Distance"
        End If
        'if not empty, check box, if empty, not checked
        cbDistance.Checked = Not cbDistance.Text = "Distance"

        'set drawoverrule vars
        FigureLabel.MyDrawOverrule.FigureLabelPart_Distance = cbDistance.Text.Contains("2D")
        ' Together with the line above, the caption sets both flags. "Distance 2D/3D" sets both,
        ' "Distance 2D" or "Distance 3D" sets one, and plain "Distance" clears both.
        FigureLabel.MyDrawOverrule.FigureLabelPart_Distance3D = cbDistance.Text.Contains("3D")

        ' Cleared only after the Checked assignment above; the CheckedChanged that assignment
        ' raises re-enters this handler and is ignored, so only the next user click advances the
        ' cycle.
        boolCbAlreadyVisitedString_Distance = False

    End Sub


    Private Sub cbBearing_CheckedChanged(sender As Object, e As EventArgs) Handles cbBearing.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Bearing = cbBearing.Checked
    End Sub

    Private Sub cbSlope_CheckedChanged(sender As Object, e As EventArgs) Handles cbSlope.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Slope = cbSlope.Checked
    End Sub

    Private Sub cbRadius_CheckedChanged(sender As Object, e As EventArgs) Handles cbRadius.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Radius = cbRadius.Checked
    End Sub

    Private Sub cbDelta_CheckedChanged(sender As Object, e As EventArgs) Handles cbDelta.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Delta = cbDelta.Checked
    End Sub

    Private Sub cbFlow_CheckedChanged(sender As Object, e As EventArgs) Handles cbFlow.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Flow = cbFlow.Checked
    End Sub

    Private Sub cbElevations_CheckedChanged(sender As Object, e As EventArgs) Handles cbElevations.CheckedChanged
        If boolSkipChecks Then Exit Sub
        FigureLabel.MyDrawOverrule.FigureLabelPart_Elevations = cbElevations.Checked
    End Sub

    Private Sub txtSize_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSize.KeyPress
        'Numbers only in txtSize
        If boolSkipChecks Then Exit Sub
        ' Digits, the period and control keys such as Backspace pass through. Any other character
        ' is swallowed by marking the key handled. Text that still fails to parse, such as two
        ' periods, is caught by Validate_txtSize when focus leaves.
        If Not Char.IsNumber(e.KeyChar) Then
            If Not e.KeyChar.Equals("."c) Then
                If Not Char.IsControl(e.KeyChar) Then
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    Private Sub txtSize_Leave(sender As Object, e As EventArgs) Handles txtSize.Leave
        If boolSkipChecks Then Exit Sub
        ' The size is validated and pushed to the overrule only on leaving the box, not on each
        ' keystroke.
        Validate_txtSize()
    End Sub

    Private Sub FigureLabelOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        InitControls()
    End Sub

    Private Sub InitControls()

        ' Raised before any control is touched, so none of the assignments below reach the change
        ' handlers' logic.
        boolSkipChecks = True

        'Figures:
        txtSize.Text = FigureLabel.MyDrawOverrule.FigureLabelSIZE.ToString("0.000")
        ' Besides normalising the text, this writes the size back to FigureLabelSIZE, so a stored
        ' value that is not positive is replaced there by the 2.5 default.
        Validate_txtSize()
        cb2DPoly.Checked = FigureLabel.MyDrawOverrule.FigureLabelON_2DPoly
        cb3DPoly.Checked = FigureLabel.MyDrawOverrule.FigureLabelON_3DPoly
        cbFigures.Checked = FigureLabel.MyDrawOverrule.FigureLabelON_Figure

        'Alignment
        cbRomanS.Checked = FigureLabel.MyDrawOverrule.FigureLabelRomanS
        cbAlign.Checked = FigureLabel.MyDrawOverrule.FigureLabelAlign
        cbFlip.Checked = FigureLabel.MyDrawOverrule.FigureLabelFlip

        'Parts:
        cbBearing.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Bearing
        cbDelta.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Delta
        cbDescription.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Description
        ' Turns the two distance flags back into the caption the cycle in
        ' cbDistance_CheckedChanged uses; for example, only Distance3D set gives "Distance 3D".
        cbDistance.Text = If(FigureLabel.MyDrawOverrule.FigureLabelPart_Distance And FigureLabel.MyDrawOverrule.FigureLabelPart_Distance3D, "Distance 2D/3D",
                           If(FigureLabel.MyDrawOverrule.FigureLabelPart_Distance, "Distance 2D",
                           If(FigureLabel.MyDrawOverrule.FigureLabelPart_Distance3D, "Distance 3D", "Distance")))
        ' Checked follows the caption; with boolSkipChecks raised, the resulting CheckedChanged
        ' exits at once and does not step the cycle.
        cbDistance.Checked = cbDistance.Text.Contains("2D") Or cbDistance.Text.Contains("3D")
        cbElevations.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Elevations
        cbFlow.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Flow
        cbName.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Name
        cbRadius.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Radius
        cbSlope.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Slope
        cbLayer.Checked = FigureLabel.MyDrawOverrule.FigureLabelPart_Layer

        'Text size
        lbTextSize.Text = If(FigureLabel.MyDrawOverrule.FigureLabelAuto, "Text size (auto-shrink):", "Text size (fixed):")        'Color
        ' FigureLabelColor holds "L" for ByLayer, "E" for ByBlock, or otherwise an AutoCAD color
        ' index as text, which Val and CShort turn into the ACI number shown on the button.
        If FigureLabel.MyDrawOverrule.FigureLabelColor = "L" Then
            'ByLayer
            btnColor.BackColor = Drawing.Color.FromKnownColor(KnownColor.Control)
            btnColor.Text = "L"
            ToolTip.SetToolTip(btnColor, "ByLayer - drawing default color")
        ElseIf FigureLabel.MyDrawOverrule.FigureLabelColor = "E" Then
            'ByBlock
            btnColor.BackColor = Drawing.Color.FromKnownColor(KnownColor.Control)
            btnColor.Text = "E"
            ToolTip.SetToolTip(btnColor, "ByBlock - match figure/polyline color")
        Else
            'ColorIndex
            Dim ourColor As Autodesk.AutoCAD.Colors.Color =
                Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(Val(FigureLabel.MyDrawOverrule.FigureLabelColor)))
            btnColor.BackColor = ourColor.ColorValue
            btnColor.Text = "C"
            ToolTip.SetToolTip(btnColor, "Color - " & ourColor.ColorNameForDisplay)
        End If

        ' Lowered only after every control is filled, so later user changes reach the overrule
        ' again.
        boolSkipChecks = False

    End Sub

    Private Sub Validate_txtSize()
        'Get text size, validate positive number: round to 3 places
        Dim dValidated As Double
        ' Text that fails to parse, or whose value rounds to zero or below at 3 places, becomes
        ' the 2.500 default. For example, "3.14159" becomes "3.142", while "0.0004" rounds to 0
        ' and falls back to "2.500". The final line stores the number shown in the box.
        If Double.TryParse(txtSize.Text, dValidated) Then
            If Math.Round(dValidated, 3) > 0 Then
                txtSize.Text = dValidated.ToString("0.000")
            Else
                txtSize.Text = "2.500" 'default
            End If
        Else
            txtSize.Text = "2.500" 'default
        End If
        'Put validated value into MyDrawOverrule
        FigureLabel.MyDrawOverrule.FigureLabelSIZE = If(txtSize.Text = "2.500", 2.5, Double.Parse(txtSize.Text))
    End Sub

    ''' <summary>
    ''' Only an OK result changes anything. The chosen color is shown on the button and stored with
    ''' the same "L", "E" or index code that InitControls reads back.
    ''' </summary>
    Private Sub btnColor_Click(sender As Object, e As EventArgs) Handles btnColor.Click

        Dim mAcColorDialog As Autodesk.AutoCAD.Windows.ColorDialog = New Autodesk.AutoCAD.Windows.ColorDialog()
        ' Only the ACI tab is offered, so a chosen color other than ByLayer or ByBlock carries an
        ' index that can be stored as a plain number.
        mAcColorDialog.SetDialogTabs(Autodesk.AutoCAD.Windows.ColorDialog.ColorTabs.ACITab)
        If mAcColorDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub 'finish
        Dim ourColor As Autodesk.AutoCAD.Colors.Color = mAcColorDialog.Color

        If ourColor.IsByLayer Then
            btnColor.BackColor = Drawing.Color.FromKnownColor(KnownColor.Control)
            btnColor.Text = "L"
            ToolTip.SetToolTip(btnColor, "ByLayer - drawing default color")
            FigureLabel.MyDrawOverrule.FigureLabelColor = "L"
        ElseIf ourColor.IsByBlock Then
            btnColor.BackColor = Drawing.Color.FromKnownColor(KnownColor.Control)
            btnColor.Text = "E"
            ToolTip.SetToolTip(btnColor, "ByBlock - match figure/polyline color")
            FigureLabel.MyDrawOverrule.FigureLabelColor = "E"
        Else
            btnColor.BackColor = ourColor.ColorValue
            btnColor.Text = "C"
            ToolTip.SetToolTip(btnColor, "Color - " & ourColor.ColorNameForDisplay)
            ' The index is stored as a whole-number string, for example "1", which InitControls
            ' converts back with Val.
            FigureLabel.MyDrawOverrule.FigureLabelColor = ourColor.ColorIndex.ToString("0")
        End If

    End Sub

    Private Sub btnRedraw_Click(sender As Object, e As EventArgs) Handles btnRedraw.Click
        ' Regenerates the active drawing so that labels are drawn again with the current overrule
        ' settings.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen()
    End Sub

    Private Sub btnDefaults_Click(sender As Object, e As EventArgs) Handles btnDefaults.Click
        ' After the overrule's settings are restored, the controls are refilled from them.
        ' InitControls raises boolSkipChecks, so the refill does not write back or step the
        ' distance cycle.
        FigureLabel.MyDrawOverrule.Reset()
        InitControls()
    End Sub
End Class
End Namespace
