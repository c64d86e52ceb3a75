' Panel that gathers settings for a batch edit across the sections of the current sample line:
' which sides to edit, a destination and a target surface, left and right extend styles with slope
' values, and which stations to apply to. On load it binds to its FormEditSectionSurfaces parent,
' which supplies the shared combo-box loading, enabling and validation helpers. Every edit-side
' checkbox, surface combo and radio change re-runs the enable logic. The batch button then
' validates, copies control states into EditOption, ApplyOption and two ExtendOption objects, and
' runs them as an operation from the editor's operation manager.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Interop

Public Class ControlBatchExtendAcrossSections
    ''' <summary>
    ''' Assigned only in the Load handler; InitializeChildren, ValidateChildren, the surface button
    ''' handlers and UpdateSurfaceComboBoxes dereference it without a null check, so they need Load
    ''' to have run first.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    ''' <summary>
    ''' This control never assigns this or m_currEndStationIndex after initialization; both are only
    ''' handed to the parent's end-station and apply-option helpers.
    ''' </summary>
    Private m_currStationIsLastOne As Boolean = False
    Private m_currEndStationIndex As Integer = -1

    Private Sub ControlBatchExtendAcrossSections_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        ' Skips parent binding in the designer, where the cast below and the editor lookups in
        ' InitializeChildren cannot work.
        If Me.DesignMode Then
            Exit Sub
        End If
        ' DirectCast throws InvalidCastException if the control is hosted on any other form type.
        m_parent = DirectCast(Me.ParentForm, FormEditSectionSurfaces)
        Me.InitializeChildren()
    End Sub
    Friend Sub InitializeChildren()
        ' The two arrays pair by position, so the destination combo gets 0 and the target combo
        ' gets the last section index; with 3 sections the target gets 2.
        m_parent.LoadSurfaceComboBoxes( _
            New ComboBox() {Me.ComboBoxDestinationSurface, Me.ComboBoxTargetSurface}, _
            New Integer() {0, m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections.Count - 1})
        ' Station list is filled before EnableChildren so the apply-option enabling sees a loaded
        ' combo.
        Me.LoadComboBoxEndStation()
        Me.EnableChildren()
    End Sub
    Friend Sub LoadComboBoxEndStation()
        If m_parent IsNot Nothing Then
            ' The parent helper works on this panel's own radio buttons and station combo.
            m_parent.LoadComboBoxEndStation( _
                RadioButtonCurrentStation, RadioButtonEndStation, ComboBoxStation, _
                m_currStationIsLastOne, m_currEndStationIndex)
            ' Follows every reload so the apply group matches the new list.
            EnableApplyOptionControls()
        End If
    End Sub
    Private Sub EnableLeftSlopeControls()
        Me.NumericUpDownLeftPercentSlope.Enabled = Me.RadioButtonLeftPercentSlope.Checked
        ' Ratio controls need the radio both enabled and checked, so clearing CheckBoxEditLeft
        ' disables them even while the ratio radio stays checked.
        Dim enabled As Boolean = _
            (Me.RadioButtonLeftRatioSlope.Enabled AndAlso Me.RadioButtonLeftRatioSlope.Checked)
        Me.LabelLeftRatioSlope.Enabled = enabled
        Me.NumericUpDownLeftRatioSlope.Enabled = enabled
    End Sub
    Private Sub EnableRightSlopeControls()
        Me.NumericUpDownRightPercentSlope.Enabled = Me.RadioButtonRightPercentSlope.Checked
        Dim enabled As Boolean = _
            (Me.RadioButtonRightRatioSlope.Enabled AndAlso Me.RadioButtonRightRatioSlope.Checked)
        Me.LabelRightRatioSlope.Enabled = enabled
        Me.NumericUpDownRightRatioSlope.Enabled = enabled
    End Sub
    Private Sub EnableLeftExtendOptionControls()
        Dim enabled As Boolean = Me.CheckBoxEditLeft.Checked
        Me.GroupBoxLeftExtendOption.Enabled = enabled
        Me.RadioButtonLeftHorizontal.Enabled = enabled
        Me.RadioButtonLeftVertical.Enabled = enabled
        Me.RadioButtonLeftSameSlope.Enabled = enabled
        Me.RadioButtonLeftPercentSlope.Enabled = enabled
        Me.RadioButtonLeftRatioSlope.Enabled = enabled
        ' Runs after the radio Enabled states are set, because EnableLeftSlopeControls reads
        ' RadioButtonLeftRatioSlope.Enabled.
        Me.EnableLeftSlopeControls()
    End Sub
    Private Sub EnableRightExtendOptionControls()
        Dim enabled As Boolean = Me.CheckBoxEditRight.Checked
        Me.GroupBoxRightExtendOption.Enabled = enabled
        Me.RadioButtonRightHorizontal.Enabled = enabled
        Me.RadioButtonRightVertical.Enabled = enabled
        Me.RadioButtonRightSameSlope.Enabled = enabled
        Me.RadioButtonRightPercentSlope.Enabled = enabled
        Me.RadioButtonRightRatioSlope.Enabled = enabled
        ' Same ordering as the left side: radio Enabled states must be set before the slope
        ' controls read them.
        Me.EnableRightSlopeControls()
    End Sub
    Private Sub EnableEditOptionControls()
        Dim enabled As Boolean = (Me.CheckBoxEditLeft.Checked OrElse Me.CheckBoxEditRight.Checked)
        Me.LabelDestinationSurface.Enabled = enabled
        Me.ComboBoxDestinationSurface.Enabled = enabled
        Me.ButtonDestinationSurface.Enabled = enabled
        Me.LabelTargetSurface.Enabled = enabled
        Me.ComboBoxTargetSurface.Enabled = enabled
        Me.ButtonTargetSurface.Enabled = enabled
        ' Batch needs at least one edit side and a selection in both surface combos;
        ' EnableChildren later replaces this value.
        Me.ButtonBatch.Enabled = (enabled _
                                  AndAlso (Me.ComboBoxDestinationSurface.SelectedIndex >= 0) _
                                  AndAlso (Me.ComboBoxTargetSurface.SelectedIndex >= 0))
    End Sub
    Private Sub EnableApplyOptionControls()
        If m_parent IsNot Nothing Then
            Dim enabled As Boolean = (Me.CheckBoxEditLeft.Checked OrElse Me.CheckBoxEditRight.Checked)
            m_parent.EnableApplyOptionControls( _
                enabled, Me.GroupBoxApplyOption, _
                Me.RadioButtonCurrentStation, Me.RadioButtonEndStation, Me.RadioButtonAllStations, _
                Me.ComboBoxStation, m_currStationIsLastOne)
        End If
    End Sub
    Private Sub EnableExtendOptionControls()
        Me.EnableLeftExtendOptionControls()
        Me.EnableRightExtendOptionControls()
    End Sub
    ''' <summary>
    ''' Called after every edit-side checkbox or surface combo change and once at initialization;
    ''' the null check keeps it quiet if called before Load binds the parent.
    ''' </summary>
    Friend Sub EnableChildren()
        If m_parent IsNot Nothing Then
            ' The edit-option step runs first so the Extend override at the end of this method has
            ' the final say.
            Me.EnableEditOptionControls()
            Me.EnableApplyOptionControls()
            Me.EnableExtendOptionControls()
            ' This replaces the Extend state set by EnableEditOptionControls, so here the name
            ' comparison and the edit-side checkboxes decide it. ValidateChildren repeats the
            ' selection checks when the button is clicked.
            If Me.ComboBoxTargetSurface.Text = Me.ComboBoxDestinationSurface.Text Then
                Me.ButtonBatch.Enabled = False
            Else
                Me.ButtonBatch.Enabled = (Me.CheckBoxEditLeft.Checked OrElse Me.CheckBoxEditRight.Checked)
            End If
        End If
    End Sub
    Private Function ValidateEditOptionControls( _
    ByVal comboBoxDestinationSurface As ComboBox, _
    ByVal comboBoxTargetSurface As ComboBox) As Boolean

        ' Checks run in order and stop at the first failure, so each combo's own selection is
        ' checked before the two are compared; the title and message strings go to the parent's
        ' helpers.
        If Not m_parent.ValidateComboBox( _
                   comboBoxDestinationSurface, _
                   "No destination surface selected", _
                   "Please select a destination surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBox( _
                   comboBoxTargetSurface, _
                   "No target surface seleted", _
                   "Please select a target surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBoxes( _
                   comboBoxDestinationSurface, _
                   comboBoxTargetSurface, _
                   "Invalid target surface", _
                   "The target surface must be different from the destination surface. Please select another target surface.") Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Validation order is parent form, then the base container's child validation, then surface
    ''' choices, then the end-station choice; the first failure returns False without running the
    ''' later checks.
    ''' </summary>
    Public Overloads Overrides Function ValidateChildren() As Boolean
        If Not m_parent.ValidateChildren() Then
            Return False
        End If
        If Not MyBase.ValidateChildren() Then
            Return False
        End If
        If Not Me.ValidateEditOptionControls( _
                   Me.ComboBoxDestinationSurface, Me.ComboBoxTargetSurface) Then
            Return False
        End If
        If Not m_parent.ValidateApplyOptionControls( _
                   Me.RadioButtonEndStation, Me.ComboBoxStation) Then
            Return False
        End If
        Return True
    End Function
    Private Sub CheckBoxEditLeft_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles CheckBoxEditLeft.CheckedChanged
        ' A side checkbox changes the edit, apply and extend groups as well as the batch button,
        ' so the full refresh runs.
        Me.EnableChildren()
    End Sub
    Private Sub CheckBoxEditRight_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles CheckBoxEditRight.CheckedChanged
        Me.EnableChildren()
    End Sub
    Private Sub ComboBoxDestinationSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ComboBoxDestinationSurface.SelectedIndexChanged
        ' Recomputes the batch button, which depends on both the selection and the name
        ' comparison.
        Me.EnableChildren()
    End Sub
    Private Sub ComboBoxTargetSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ComboBoxTargetSurface.SelectedIndexChanged
        Me.EnableChildren()
    End Sub
    Private Sub ButtonDestinationSurface_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ButtonDestinationSurface.Click
        ' The parent helper updates the passed combo; its SelectedIndexChanged handler then
        ' refreshes the button state.
        m_parent.SelectSurfaceName(True, Me.ComboBoxDestinationSurface)
    End Sub
    Private Sub ButtonTargetSurface_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ButtonTargetSurface.Click
        m_parent.SelectSurfaceName(True, Me.ComboBoxTargetSurface)
    End Sub
    ''' <summary>
    ''' WinForms raises CheckedChanged on both the radio being checked and the one being unchecked,
    ''' so switching between two of these handlers fires both.
    ''' </summary>
    Private Sub RadioButtonCurrentStation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioButtonCurrentStation.CheckedChanged
        Me.EnableApplyOptionControls()
    End Sub
    Private Sub RadioButtonEndStation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioButtonEndStation.CheckedChanged
        ' Reloads the station list before enabling; LoadComboBoxEndStation also calls
        ' EnableApplyOptionControls, so that step runs twice here.
        Me.LoadComboBoxEndStation()
        Me.EnableApplyOptionControls()
    End Sub
    Private Sub RadioButtonAllStations_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles RadioButtonAllStations.CheckedChanged
        Me.EnableApplyOptionControls()
    End Sub
    Private Sub ComboBoxStation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ComboBoxStation.SelectedIndexChanged
    End Sub
    Private Sub RadioButtonLeftHorizontal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioButtonLeftHorizontal.CheckedChanged
        ' Each left radio re-runs the whole left enable step, because the checked style decides
        ' which slope input is active.
        Me.EnableLeftExtendOptionControls()
    End Sub
    Private Sub RadioButtonLeftVertical_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioButtonLeftVertical.CheckedChanged
        Me.EnableLeftExtendOptionControls()
    End Sub
    Private Sub RadioButtonLeftSameSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RadioButtonLeftSameSlope.CheckedChanged
        Me.EnableLeftExtendOptionControls()
    End Sub
    Private Sub RadioButtonLeftPercentSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RadioButtonLeftPercentSlope.CheckedChanged
        Me.EnableLeftExtendOptionControls()
    End Sub
    Private Sub RadioButtonLeftRatioSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RadioButtonLeftRatioSlope.CheckedChanged
        Me.EnableLeftExtendOptionControls()
    End Sub
    Private Sub NumericUpDownLeftPercentSlope_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles NumericUpDownLeftPercentSlope.ValueChanged
    End Sub
    Private Sub NumericUpDownLeftRatioSlope_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles NumericUpDownLeftRatioSlope.ValueChanged
    End Sub
    Private Sub RadioButtonRightHorizontal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioButtonRightHorizontal.CheckedChanged
        ' Right-side counterpart of the left radio handlers, re-evaluating which slope input is
        ' active.
        Me.EnableRightExtendOptionControls()
    End Sub
    Private Sub RadioButtonRightVertical_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RadioButtonRightVertical.CheckedChanged
        Me.EnableRightExtendOptionControls()
    End Sub
    Private Sub RadioButtonRightSameSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RadioButtonRightSameSlope.CheckedChanged
        Me.EnableRightExtendOptionControls()
    End Sub
    Private Sub RadioButtonRightPercentSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RadioButtonRightPercentSlope.CheckedChanged
        Me.EnableRightExtendOptionControls()
    End Sub
    Private Sub RadioButtonRightRatioSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RadioButtonRightRatioSlope.CheckedChanged
        Me.EnableRightExtendOptionControls()
    End Sub
    Private Sub NumericUpDownRightPercentSlope_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles NumericUpDownRightPercentSlope.ValueChanged
    End Sub
    Private Sub NumericUpDownRightRatioSlope_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles NumericUpDownRightRatioSlope.ValueChanged
    End Sub
    Private Sub ButtonBatch_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles ButtonBatch.Click
        ' Nothing is built or run unless every validation step in ValidateChildren passes.
        If Me.ValidateChildren() Then
            Dim editOpt As New EditOption()
            editOpt.Initialize()
            editOpt.EditOnLeft = Me.CheckBoxEditLeft.Checked
            editOpt.EditOnRight = Me.CheckBoxEditRight.Checked
            ' No source surface comes from this panel; only the target and destination names are
            ' read, as combo text.
            editOpt.SourceSurface = String.Empty
            editOpt.TargetSurface = Me.ComboBoxTargetSurface.Text
            editOpt.DestinationSurface = Me.ComboBoxDestinationSurface.Text

            Dim applyOpt As New ApplyOption()
            applyOpt.Initialize()
            ' If no apply radio is checked, Value keeps whatever Initialize set.
            If (Me.RadioButtonCurrentStation.Checked) Then
                applyOpt.Value = ApplyOption.Style.CurrentStation
            ElseIf (Me.RadioButtonEndStation.Checked) Then
                applyOpt.Value = ApplyOption.Style.EndStation
            ElseIf (Me.RadioButtonAllStations.Checked) Then
                applyOpt.Value = ApplyOption.Style.AllStations
            End If
            ' Copied whatever style is chosen; SelectedIndex is -1 when the station combo has no
            ' selection.
            applyOpt.EndStationIndex = Me.ComboBoxStation.SelectedIndex

            Dim leftExtendOption As New ExtendOption()
            leftExtendOption.Initialize()
            ' The chosen radio sets the style; both slope values below are copied regardless, so
            ' the operation gets them even for horizontal or vertical.
            If (Me.RadioButtonLeftHorizontal.Checked) Then
                leftExtendOption.Value = ExtendOption.Style.Horizontal
            ElseIf (Me.RadioButtonLeftVertical.Checked) Then
                leftExtendOption.Value = ExtendOption.Style.Vertical
            ElseIf (Me.RadioButtonLeftSameSlope.Checked) Then
                leftExtendOption.Value = ExtendOption.Style.Continuous
            ElseIf (Me.RadioButtonLeftPercentSlope.Checked) Then
                leftExtendOption.Value = ExtendOption.Style.Percent
            ElseIf (Me.RadioButtonLeftRatioSlope.Checked) Then
                leftExtendOption.Value = ExtendOption.Style.Ratio
            End If
            ' NumericUpDown.Value is Decimal, so CDbl converts it for the option fields.
            leftExtendOption.PercentSlope = CDbl(Me.NumericUpDownLeftPercentSlope.Value)
            leftExtendOption.RatioSlope = CDbl(Me.NumericUpDownLeftRatioSlope.Value)

            Dim rightExtendOption As New ExtendOption
            rightExtendOption.Initialize()
            ' Same mapping as the left side, read from the right-side radios and inputs.
            If (Me.RadioButtonRightHorizontal.Checked) Then
                rightExtendOption.Value = ExtendOption.Style.Horizontal
            ElseIf (Me.RadioButtonRightVertical.Checked) Then
                rightExtendOption.Value = ExtendOption.Style.Vertical
            ElseIf (Me.RadioButtonRightSameSlope.Checked) Then
                rightExtendOption.Value = ExtendOption.Style.Continuous
            ElseIf (Me.RadioButtonRightPercentSlope.Checked) Then
                rightExtendOption.Value = ExtendOption.Style.Percent
            ElseIf (Me.RadioButtonRightRatioSlope.Checked) Then
                rightExtendOption.Value = ExtendOption.Style.Ratio
            End If
            rightExtendOption.PercentSlope = CDbl(Me.NumericUpDownRightPercentSlope.Value)
            rightExtendOption.RatioSlope = CDbl(Me.NumericUpDownRightRatioSlope.Value)

            Dim op As OperationBatchExtendAcrossSections = _
                DirectCast(m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchExtendAcrossSections),  _
                     OperationBatchExtendAcrossSections)
            ' The operation runs only when its Initialize accepts the four option objects.
            If (op.Initialize(editOpt, applyOpt, leftExtendOption, rightExtendOption)) Then
                m_parent.Editor.OperationManager.PerformOperation(op)
                ' The underscore selects AutoCAD's global command name and the trailing space acts
                ' as Enter, so the drawing regenerates after the edit.
                m_parent.Editor.Document.SendCommand("_regen ")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads both surface lists while passing each combo's current SelectedIndex, paired by array
    ''' position, so existing selections are handed back to the loader.
    ''' </summary>
    Public Sub UpdateSurfaceComboBoxes()
        m_parent.LoadSurfaceComboBoxes( _
             New ComboBox() {Me.ComboBoxTargetSurface, Me.ComboBoxDestinationSurface}, _
             New Integer() {Me.ComboBoxTargetSurface.SelectedIndex, Me.ComboBoxDestinationSurface.SelectedIndex})
    End Sub
End Class
