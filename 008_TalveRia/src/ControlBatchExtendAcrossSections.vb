' Hosted inside FormEditSectionSurfaces, this control lets the user extend, trim or repair one
' surface across sections, using the surface and station choices held in the parent form's combo
' boxes. Load captures the parent. From then on, checkbox and radio-button changes re-run the
' enable rules so the buttons and slope inputs match the current choices. Each action button
' validates and builds EditOption and ApplyOption values (plus ExtendOption or TrimOption). It
' then asks the parent's Editor.OperationManager for an operation, performs it if its Initialize
' succeeds, and sends a regen to the document. The wait display is switched on before this work
' and always switched off in a Finally.
Option Strict On

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports Autodesk.AutoCAD.Interop

Public Class ControlBatchExtendAcrossSections
    Inherits UserControl

    ''' <summary>
    ''' Set only in the Load handler; the parent-dependent enable rules are skipped while it is
    ''' Nothing, but validation and the click handlers dereference it without a check, so they rely
    ''' on Load having run.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing

#Region "Initialization Functions"

    ''' <summary>
    ''' The parent must be assigned before InitializeChildren, because EnableChildren only applies
    ''' the button rules when m_parent is set.
    ''' </summary>
    Private Sub ControlBatchExtendAcrossSections_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' In the designer there is no real parent form of this type to attach to, so setup is
        ' skipped.
        If Me.DesignMode Then Return

        ' CType on Nothing yields Nothing, but a parent form of any other type makes this cast
        ' throw.
        m_parent = CType(Me.ParentForm, FormEditSectionSurfaces)

        InitializeChildren()

    End Sub

    ''' <summary>
    ''' Friend so the parent form can refresh this control's enabled state, for example after its
    ''' own selections change.
    ''' </summary>
    Friend Sub InitializeChildren()

        EnableChildren()

    End Sub

    ''' <summary>
    ''' The ratio label and input require the radio to be both enabled and checked, so they grey out
    ''' as soon as the side's edit checkbox is cleared, even if the ratio radio stays checked.
    ''' </summary>
    Private Sub EnableLeftSlopeControls()

        Dim enable As Boolean

        enable = RadioButtonLeftPercentSlope.Checked
        NumericUpDownLeftPercentSlope.Enabled = enable

        enable = RadioButtonLeftRatioSlope.Enabled AndAlso RadioButtonLeftRatioSlope.Checked
        LabelLeftRatioSlope.Enabled = enable
        NumericUpDownLeftRatioSlope.Enabled = enable

    End Sub

    Private Sub EnableRightSlopeControls()

        Dim enable As Boolean

        enable = RadioButtonRightPercentSlope.Checked
        NumericUpDownRightPercentSlope.Enabled = enable

        enable = RadioButtonRightRatioSlope.Enabled AndAlso RadioButtonRightRatioSlope.Checked
        LabelRightRatioSlope.Enabled = enable
        NumericUpDownRightRatioSlope.Enabled = enable

    End Sub

    ''' <summary>
    ''' The side's option radios follow its edit checkbox. The slope controls are refreshed last
    ''' because EnableLeftSlopeControls reads RadioButtonLeftRatioSlope.Enabled, which is set just
    ''' above.
    ''' </summary>
    Private Sub EnableLeftExtendOptionControls()

        Dim enable As Boolean

        enable = CheckBoxEditLeft.Checked
        GroupBoxLeftExtendOption.Enabled = enable
        RadioButtonLeftHorizontal.Enabled = enable
        RadioButtonLeftVertical.Enabled = enable
        RadioButtonLeftSameSlope.Enabled = enable
        RadioButtonLeftPercentSlope.Enabled = enable
        RadioButtonLeftRatioSlope.Enabled = enable

        EnableLeftSlopeControls()

    End Sub

    Private Sub EnableRightExtendOptionControls()

        Dim enable As Boolean

        enable = CheckBoxEditRight.Checked
        GroupBoxRightExtendOption.Enabled = enable
        RadioButtonRightHorizontal.Enabled = enable
        RadioButtonRightVertical.Enabled = enable
        RadioButtonRightSameSlope.Enabled = enable
        RadioButtonRightPercentSlope.Enabled = enable
        RadioButtonRightRatioSlope.Enabled = enable

        EnableRightSlopeControls()

    End Sub

    ''' <summary>
    ''' Extend and Trim need at least one side checked and both surfaces selected; Repair needs a
    ''' side and a source. Example: left checked, source index 0, destination -1 gives Extend and
    ''' Trim off and Repair on. EnableChildren later narrows Extend and Trim and overrides Repair.
    ''' </summary>
    Private Sub EnableEditOptionControls()

        Dim enable As Boolean

        enable = CheckBoxEditLeft.Checked OrElse CheckBoxEditRight.Checked
        ButtonExtend.Enabled = enable AndAlso m_parent.cbSourceSurface.SelectedIndex >= 0 AndAlso m_parent.cbDestinationSurface.SelectedIndex >= 0
        ButtonTrim.Enabled = enable AndAlso m_parent.cbSourceSurface.SelectedIndex >= 0 AndAlso m_parent.cbDestinationSurface.SelectedIndex >= 0
        ButtonRepair.Enabled = enable AndAlso m_parent.cbSourceSurface.SelectedIndex >= 0

    End Sub

    Private Sub EnableExtendOptionControls()

        EnableLeftExtendOptionControls()
        EnableRightExtendOptionControls()

    End Sub

    ''' <summary>
    ''' Runs on load and whenever either side checkbox changes, so both the buttons and each side's
    ''' option controls are recomputed together.
    ''' </summary>
    Friend Sub EnableChildren()

        If (Not (m_parent Is Nothing)) Then
            EnableEditOptionControls()
            EnableExtendOptionControls()
            ' These lines run after EnableEditOptionControls and narrow the button states it set.
            ' The final state is decided here, so keep this order when changing either rule.
            ButtonExtend.Enabled = ButtonExtend.Enabled AndAlso m_parent.cbSourceSurface.Text <> m_parent.cbDestinationSurface.Text
            ButtonTrim.Enabled = ButtonTrim.Enabled AndAlso m_parent.cbSourceSurface.Text <> m_parent.cbDestinationSurface.Text
            ' Repair is recomputed from the source selection alone, discarding the side-checkbox
            ' condition from EnableEditOptionControls; with both sides cleared and a source
            ' chosen, Repair is enabled.
            ButtonRepair.Enabled = m_parent.cbSourceSurface.SelectedIndex >= 0
        End If

        ' Runs even when m_parent is Nothing, so radio layout is applied in every case.
        FixRadioButtons(Me)

        ' Lets pending window messages, such as repaints for the changed enabled states, be
        ' processed before returning.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and moves every RadioButton to Left = 11 within its own
    ''' container, recursing into any control that has children.
    ''' </summary>
    Private Sub FixRadioButtons(ByRef Parent As Control)

        Dim c As Control

        For Each c In Parent.Controls
            If TypeOf c Is RadioButton Then c.Left = 11
            If c.HasChildren Then FixRadioButtons(c)
        Next

    End Sub

    ''' <summary>
    ''' Checks, in order, that a trim/extend surface is chosen, that a boundary surface is chosen
    ''' and that they differ, all through the parent's helpers; it stops at the first failed check.
    ''' </summary>
    Private Function ValidateEditOptionControls(ByVal comboBoxDestinationSurface As ComboBox, ByVal comboBoxTargetSurface As ComboBox) As Boolean

        ' No trim/extend surface selected
        If m_parent.ValidateComboBox(m_parent.cbSourceSurface, "No trim/extend surface selected, please select a trim/extend surface.") = False Then Return False

        ' No boundary surface seleted
        If m_parent.ValidateComboBox(m_parent.cbDestinationSurface, "No boundary surface seleted, please select a target surface.") = False Then Return False

        ' Invalid surfaces (trim/extend surface is same as boundary surface
        If m_parent.ValidateComboBoxes(m_parent.cbSourceSurface, m_parent.cbDestinationSurface, "Invalid surfaces, the trim/extend surface must be different from the boundary surface. Please change the surface selection.") = False Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Short-circuits in a fixed order: parent form validation, base validation, this control's
    ''' surface checks, then the parent's apply-option checks. Extend and Trim use this; Repair
    ''' builds its own chain.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean

        If m_parent.ValidateChildren = False Then Return False
        If MyBase.ValidateChildren() = False Then Return False
        If ValidateEditOptionControls(m_parent.cbSourceSurface, m_parent.cbDestinationSurface) = False Then Return False
        If m_parent.ValidateApplyOptionControls() = False Then Return False

        Return True

    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Side checkboxes go through EnableChildren because they affect the action buttons as well as
    ''' that side's options.
    ''' </summary>
    Private Sub CheckBoxEditLeft_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxEditLeft.CheckedChanged

        EnableChildren()

    End Sub

    Private Sub CheckBoxEditRight_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxEditRight.CheckedChanged

        EnableChildren()

    End Sub

    ''' <summary>
    ''' Radio changes only affect their own side's slope inputs, so just that side is refreshed.
    ''' </summary>
    Private Sub RadioButtonLeftHorizontal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonLeftHorizontal.CheckedChanged

        EnableLeftExtendOptionControls()

    End Sub

    Private Sub RadioButtonLeftVertical_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonLeftVertical.CheckedChanged

        EnableLeftExtendOptionControls()

    End Sub

    Private Sub RadioButtonLeftSameSlope_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonLeftSameSlope.CheckedChanged

        EnableLeftExtendOptionControls()

    End Sub

    Private Sub RadioButtonLeftPercentSlope_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonLeftPercentSlope.CheckedChanged

        EnableLeftExtendOptionControls()

    End Sub

    Private Sub RadioButtonLeftRatioSlope_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonLeftRatioSlope.CheckedChanged

        EnableLeftExtendOptionControls()

    End Sub

    Private Sub NumericUpDownLeftPercentSlope_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownLeftPercentSlope.ValueChanged

    End Sub

    Private Sub NumericUpDownLeftRatioSlope_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownLeftRatioSlope.ValueChanged

    End Sub

    Private Sub RadioButtonRightHorizontal_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonRightHorizontal.CheckedChanged

        EnableRightExtendOptionControls()

    End Sub

    Private Sub RadioButtonRightVertical_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonRightVertical.CheckedChanged

        EnableRightExtendOptionControls()

    End Sub

    Private Sub RadioButtonRightSameSlope_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonRightSameSlope.CheckedChanged

        EnableRightExtendOptionControls()

    End Sub

    Private Sub RadioButtonRightPercentSlope_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonRightPercentSlope.CheckedChanged

        EnableRightExtendOptionControls()

    End Sub

    Private Sub RadioButtonRightRatioSlope_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonRightRatioSlope.CheckedChanged

        EnableRightExtendOptionControls()

    End Sub

    Private Sub NumericUpDownRightPercentSlope_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownRightPercentSlope.ValueChanged

    End Sub

    Private Sub NumericUpDownRightRatioSlope_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownRightRatioSlope.ValueChanged

    End Sub

    ''' <summary>
    ''' Builds the full option set for both sides and runs a batch extend across sections.
    ''' </summary>
    Private Sub ButtonExtend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonExtend.Click

        Dim editOpt As EditOption
        Dim applyOpt As ApplyOption
        Dim extendOptionLeft As ExtendOption
        Dim extendOptionRight As ExtendOption
        Dim operation As OperationBatchExtendAcrossSections

        ' Moving focus to a dummy control makes the focused input lose focus first, so a value
        ' still being typed, such as in a NumericUpDown, is committed before it is read below.
        Me.ActiveControl = PictureBoxDummy

        If Me.ValidateChildren = True Then

            m_parent.SetWaitDisplay(True, "extend", False)
            ' The operation is performed and regen sent only if its Initialize returns True;
            ' either way the Finally clears the wait display.
            Try

            ' Define edit option
            editOpt.Initialize()
            editOpt.EditOnLeft = CheckBoxEditLeft.Checked
            editOpt.EditOnRight = CheckBoxEditRight.Checked
            ' SourceSurface is left empty; the edited surface from cbSourceSurface goes into
            ' DestinationSurface, and the boundary from cbDestinationSurface into TargetSurface.
            editOpt.SourceSurface = String.Empty
            editOpt.TargetSurface = m_parent.cbDestinationSurface.Text
            editOpt.DestinationSurface = m_parent.cbSourceSurface.Text

            ' Define apply option
            applyOpt.Initialize()
            ' Index 0 maps to the current station and 1 to the end station; any other index,
            ' including -1 for no selection, maps to all stations.
            If m_parent.cbStationOptions.SelectedIndex = 0 Then
                applyOpt.Value = ApplyOption.Style.CurrentStation
            ElseIf m_parent.cbStationOptions.SelectedIndex = 1 Then
                applyOpt.Value = ApplyOption.Style.EndStation
            Else
                applyOpt.Value = ApplyOption.Style.AllStations
            End If
            ' Read whatever the style is; if cbStationEnd has no selected item, SelectedItem is
            ' Nothing, this throws, and the Finally still clears the wait display.
            applyOpt.EndStationString = m_parent.cbStationEnd.SelectedItem.ToString

            ' Define extend option (left)
            extendOptionLeft.Initialize()
            ' If no radio is checked, Value keeps whatever Initialize set.
            If RadioButtonLeftHorizontal.Checked Then
                extendOptionLeft.Value = ExtendOption.Style.Horizontal
            ElseIf RadioButtonLeftVertical.Checked Then
                extendOptionLeft.Value = ExtendOption.Style.Vertical
            ElseIf RadioButtonLeftSameSlope.Checked Then
                extendOptionLeft.Value = ExtendOption.Style.Continuous
            ElseIf RadioButtonLeftPercentSlope.Checked Then
                extendOptionLeft.Value = ExtendOption.Style.Percent
            ElseIf RadioButtonLeftRatioSlope.Checked Then
                extendOptionLeft.Value = ExtendOption.Style.Ratio
            End If
            ' Both slope values are copied whatever style was chosen; Decimal converts to Double
            ' through CDbl.
            extendOptionLeft.PercentSlope = CDbl(NumericUpDownLeftPercentSlope.Value)
            extendOptionLeft.RatioSlope = CDbl(NumericUpDownLeftRatioSlope.Value)

            ' Define extend option (right)
            extendOptionRight.Initialize()
            If RadioButtonRightHorizontal.Checked Then
                extendOptionRight.Value = ExtendOption.Style.Horizontal
            ElseIf RadioButtonRightVertical.Checked Then
                extendOptionRight.Value = ExtendOption.Style.Vertical
            ElseIf RadioButtonRightSameSlope.Checked Then
                extendOptionRight.Value = ExtendOption.Style.Continuous
            ElseIf RadioButtonRightPercentSlope.Checked Then
                extendOptionRight.Value = ExtendOption.Style.Percent
            ElseIf RadioButtonRightRatioSlope.Checked Then
                extendOptionRight.Value = ExtendOption.Style.Ratio
            End If
            extendOptionRight.PercentSlope = CDbl(NumericUpDownRightPercentSlope.Value)
            extendOptionRight.RatioSlope = CDbl(NumericUpDownRightRatioSlope.Value)

            ' Create an operation for this edit
            operation = CType(m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchExtendAcrossSections), OperationBatchExtendAcrossSections)

            ' Initialize the operation
            If operation.Initialize(editOpt, applyOpt, extendOptionLeft, extendOptionRight) Then

                ' Perform the surface edit
                m_parent.Editor.OperationManager.PerformOperation(operation)

                ' Regen after the edit
                m_parent.Editor.Document.SendCommand("_regen ")
            End If
            Finally
            ' Reached whether or not Initialize succeeds, and also when an exception is thrown
            ' above.
            m_parent.SetWaitDisplay(False, "", False)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Same flow as Extend, but with a single trim limit in place of per-side slope options.
    ''' </summary>
    Private Sub ButtonTrim_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonTrim.Click

        Dim trimOpt As TrimOption
        Dim editOpt As EditOption
        Dim applyOpt As ApplyOption
        Dim operation As OperationBatchTrimAcrossSections

        Me.ActiveControl = PictureBoxDummy

        If Me.ValidateChildren = True Then

            m_parent.SetWaitDisplay(True, "trim", False)
            Try

            ' Define edit option
            editOpt.Initialize()
            editOpt.EditOnLeft = CheckBoxEditLeft.Checked
            editOpt.EditOnRight = CheckBoxEditRight.Checked
            editOpt.SourceSurface = String.Empty
            editOpt.TargetSurface = m_parent.cbDestinationSurface.Text
            editOpt.DestinationSurface = m_parent.cbSourceSurface.Text

            ' Define apply option
            applyOpt.Initialize()
            If m_parent.cbStationOptions.SelectedIndex = 0 Then
                applyOpt.Value = ApplyOption.Style.CurrentStation
            ElseIf m_parent.cbStationOptions.SelectedIndex = 1 Then
                applyOpt.Value = ApplyOption.Style.EndStation
            Else
                applyOpt.Value = ApplyOption.Style.AllStations
            End If
            applyOpt.EndStationString = m_parent.cbStationEnd.SelectedItem.ToString

            ' Define trim option
            trimOpt.Initialize()
            ' The only trim-specific setting, taken from NumericUpDownMaxTrim whatever the side
            ' choices are.
            trimOpt.MaxTrimPercent = CDbl(NumericUpDownMaxTrim.Value)

            ' Create an operation for this edit
            operation = CType(m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchTrimAcrossSections), OperationBatchTrimAcrossSections)

            ' Initialize the operation
            If operation.Initialize(editOpt, applyOpt, trimOpt) Then

                ' Perform the surface edit
                m_parent.Editor.OperationManager.PerformOperation(operation)

                ' Regen after the edit
                m_parent.Editor.Document.SendCommand("_regen ")
            End If
            Finally
            m_parent.SetWaitDisplay(False, "", False)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Repair validates less than Extend and Trim: it does not require a boundary surface or
    ''' distinct surfaces, and it asks for confirmation before changing anything.
    ''' </summary>
    Private Sub ButtonRepair_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRepair.Click

        Dim editOpt As EditOption
        Dim applyOpt As ApplyOption
        Dim operation As OperationBatchRepairAcrossSections
        Dim vSourceSurfaceName As String
        Dim vStationStart As String
        Dim vStationEnd As String
        Dim vStationOption As Integer
        Dim vMsg As String
        Dim vResponse As Integer

        Me.ActiveControl = PictureBoxDummy

        ' AndAlso stops at the first failing check, so later validations and their messages are
        ' skipped.
        If m_parent.ValidateChildren AndAlso MyBase.ValidateChildren() AndAlso m_parent.ValidateComboBox(m_parent.cbSourceSurface, "No surface selected, please select a surface to repair.") AndAlso m_parent.ValidateApplyOptionControls() Then

            vSourceSurfaceName = m_parent.cbSourceSurface.Text
            ' The start station is used only in the confirmation text.
            vStationStart = m_parent.ComboBoxStation.SelectedItem.ToString
            vStationEnd = m_parent.cbStationEnd.SelectedItem.ToString
            ' Captured once so the confirmation text and the apply style below are derived from
            ' the same value.
            vStationOption = m_parent.cbStationOptions.SelectedIndex

            ' Create a trap to make sure that the user wants to repair
            vMsg = "Please confirm repair to surface:" & vbLf & vbLf & vSourceSurfaceName _
                   & vbLf & vbLf & "Station range: " _
                   & If(vStationOption.Equals(0), vStationStart, If(vStationOption.Equals(1), vStationStart & " to " & vStationEnd, "all stations"))

            vResponse = CInt(MessageBox.Show(vMsg, "Please Confirm", MessageBoxButtons.OKCancel, MessageBoxIcon.Question))
            ' A DialogResult of 2 is Cancel, which also covers closing the box; leaving here
            ' before SetWaitDisplay means there is nothing to reset.
            If vResponse.Equals(2) Then Exit Sub

            m_parent.SetWaitDisplay(True, "repair", False)
            Try

            ' Define edit option
            editOpt.Initialize()
            ' Both side flags are off, and the chosen surface is passed as both target and
            ' destination, so the operation works on that one surface.
            editOpt.EditOnLeft = False
            editOpt.EditOnRight = False
            editOpt.SourceSurface = String.Empty
            editOpt.TargetSurface = vSourceSurfaceName
            editOpt.DestinationSurface = vSourceSurfaceName

            ' Define apply option
            applyOpt.Initialize()
            ' The same index mapping as the other buttons, applied to the captured option value.
            If vStationOption.Equals(0) Then
                applyOpt.Value = ApplyOption.Style.CurrentStation
            ElseIf vStationOption.Equals(1) Then
                applyOpt.Value = ApplyOption.Style.EndStation
            Else
                applyOpt.Value = ApplyOption.Style.AllStations
            End If
            applyOpt.EndStationString = m_parent.cbStationEnd.SelectedItem.ToString

            ' Create an operation for this edit
            operation = CType(m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchRepairAcrossSections), OperationBatchRepairAcrossSections)

            ' Initialize the operation
            If operation.Initialize(editOpt, applyOpt) Then

                ' Perform the surface edit
                m_parent.Editor.OperationManager.PerformOperation(operation)

                ' Regen after the edit
                m_parent.Editor.Document.SendCommand("_regen ")
            End If
            Finally
            ' Clears the wait display whether the operation ran, Initialize returned False or an
            ' exception was thrown.
            m_parent.SetWaitDisplay(False, "", False)
            End Try

        End If

    End Sub

#End Region

End Class
