''' <summary>
''' A user control that collects settings for merging two source surfaces into a destination surface
''' across sections. It reads the surface and station choices from its hosting form, and the limit,
''' offset, gap and dominance choices from its own controls. The Merge button stays enabled only
''' while all three surface combo boxes have a selection and neither source name equals the
''' destination name. On click it runs layered validation, packs the choices into edit, apply and
''' merge option objects, and runs an operation created through the hosting form's editor. The
''' drawing is regenerated afterwards. In each limit combo box, the last item means a user-specified
''' offset, and each limit checkbox is kept in step with that choice.
''' </summary>
Public Class ControlBatchMergeAcrossSections
    ''' <summary>
    ''' Assigned from the hosting form on Load and left Nothing in design mode.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    ''' <summary>
    ''' Index of the last item in the left limit list, which the handlers treat as the
    ''' specified-offset choice. With four items this is 3, the same index
    ''' ValidateMergeOptionControls checks for both limits.
    ''' </summary>
    Dim SpecifiedOffsetLimitIndex As Integer

    Private Sub ControlBatchMergeAcrossSections_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.DesignMode Then Exit Sub

        ' ParentForm is converted to the hosting form type here, so the control must sit on that
        ' kind of form.
        m_parent = Me.ParentForm

        InitializeChildren()
    End Sub

    Friend Sub InitializeChildren()

        Me.SpecifiedOffsetLimitIndex = Me.ComboBoxLeftLimit.Items.Count - 1

        ' Set left and right limit source to use left and right most surface edge.
        If Me.ComboBoxLeftLimit.SelectedIndex < 0 Then Me.ComboBoxLeftLimit.SelectedIndex = 0
        If Me.ComboBoxRightLimit.SelectedIndex < 0 Then Me.ComboBoxRightLimit.SelectedIndex = 0

        EnableChildren()
    End Sub

    ''' <summary>
    ''' A SelectedIndex of -1 means the hosting form's combo box has no selection, which keeps Merge
    ''' disabled.
    ''' </summary>
    Private Sub EnableEditOptionControls()
        Dim enableControls As Boolean
        enableControls = Not m_parent.cbSourceSurface.SelectedIndex < 0 _
                         AndAlso Not m_parent.cbSourceTwoSurface.SelectedIndex < 0 _
                         AndAlso Not m_parent.cbDestinationSurface.SelectedIndex < 0
        Me.ButtonMerge.Enabled = enableControls
    End Sub

    ''' <summary>
    ''' Can be called by the hosting form after its surface selections change, so the button state
    ''' follows them.
    ''' </summary>
    Friend Sub EnableChildren()

        If Not m_parent Is Nothing Then
            ' Set Edit option enabled state.
            EnableEditOptionControls()
        End If

        ' Disable merge if the surface selections conflict.
        If m_parent.cbSourceSurface.Text = m_parent.cbDestinationSurface.Text _
            Or m_parent.cbSourceTwoSurface.Text = m_parent.cbDestinationSurface.Text Then
            ' This is reached when source 1 or source 2 shares a name with the destination.
            Me.ButtonMerge.Enabled = False
        Else
            ' The names differ, so only the selection check decides. When a name matches, the
            ' branch above forces the button off whatever the first check set.
            EnableEditOptionControls()
        End If

        ' Walks the whole control tree recursively and sets every radio button's Left to 11 at
        ' every nesting depth.
        FixRadioButtons(Me)
        ' Processes pending window messages so the enabled and layout changes appear before
        ' control returns.
        Application.DoEvents()
    End Sub

    Private Sub FixRadioButtons(ByRef Parent As Control)
        For Each ctrl As Control In Parent.Controls
            If TypeOf ctrl Is RadioButton Then ctrl.Left = 11
            If ctrl.HasChildren Then FixRadioButtons(ctrl)
        Next
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, so only one message is shown per
    ''' attempt. The parameter called target receives the second source surface.
    ''' </summary>
    Private Function ValidateEditOptionControls(ByVal comboBoxSourceSurface As ComboBox, ByVal comboBoxTargetSurface As ComboBox, ByVal comboBoxDestinationSurface As ComboBox) As Boolean
        If m_parent.ValidateComboBox(comboBoxSourceSurface, "No source surface selected, please select a source surface.") = False Then
            Return False
        ElseIf m_parent.ValidateComboBox(comboBoxTargetSurface, "No target surface selected, please select a target surface.") = False Then
            Return False
        ElseIf m_parent.ValidateComboBox(comboBoxDestinationSurface, "No destination surface selected, please select a destination surface.") = False Then
            Return False
        ElseIf m_parent.ValidateComboBoxes(comboBoxTargetSurface, comboBoxSourceSurface, "Invalid source surface, the source surface must be different from the target surface. Please select another source surface.") = False Then
            Return False
        ElseIf m_parent.ValidateComboBoxes(comboBoxSourceSurface, comboBoxDestinationSurface, "Invalid destination surface, the destination surface must be different from the source surface.") = False Then
            Return False
        ElseIf m_parent.ValidateComboBoxes(comboBoxTargetSurface, comboBoxDestinationSurface, "Invalid destination surface, the destination surface must be different from the target surface.") = False Then
            Return False
        End If

        Return True
    End Function

    Friend Function ValidateMergeOptionControls() As Boolean
        ' The offsets are compared only when both limits use index 3. For example, left 2 and
        ' right 5 pass, but left 5 and right 5 fail because equal values count as invalid. With
        ' only one side specified, no comparison is made.
        If Me.ComboBoxLeftLimit.SelectedIndex.Equals(3) And Me.ComboBoxRightLimit.SelectedIndex.Equals(3) Then 'Specify both limits.
            If CDbl(Me.NumericUpDownLeftOffset.Value) >= CDbl(Me.NumericUpDownRightOffset.Value) Then
                Main.ShowMessageOkError("Invalid offset settings, right offset must be greater than the left offset.", m_parent)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validation runs from broad to specific: the hosting form, the base control, the surface
    ''' choices, the hosting form's apply options, then the merge offsets. The first failure stops
    ''' the chain.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        If Not m_parent.ValidateChildren() Then Return False
        If Not MyBase.ValidateChildren() Then Return False
        If Not ValidateEditOptionControls(m_parent.cbSourceSurface, m_parent.cbSourceTwoSurface, m_parent.cbDestinationSurface) Then Return False
        If Not m_parent.ValidateApplyOptionControls() Then Return False
        If Not ValidateMergeOptionControls() Then Return False
        Return True
    End Function

    Private Sub ButtonMerge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMerge.Click
        If ValidateChildren() Then
            Dim editOptions As EditOption = New EditOption()
            editOptions.Initialize()
            editOptions.SourceSurface = m_parent.cbSourceSurface.Text
            editOptions.TargetSurface = m_parent.cbSourceTwoSurface.Text
            editOptions.DestinationSurface = m_parent.cbDestinationSurface.Text

            Dim applyOptions As ApplyOption = New ApplyOption()
            applyOptions.Initialize()
            ' Index 0 maps to the current station and 1 to the end station. Any other index,
            ' including -1, maps to all stations.
            If m_parent.cbStationOptions.SelectedIndex = 0 Then
                applyOptions.Value = ApplyOption.Style.CurrentStation
            ElseIf m_parent.cbStationOptions.SelectedIndex = 1 Then
                applyOptions.Value = ApplyOption.Style.EndStation
            Else
                applyOptions.Value = ApplyOption.Style.AllStations
            End If
            ' The end station text is copied whatever station style was chosen.
            applyOptions.EndStationString = m_parent.cbStationEnd.SelectedItem.ToString()

            Dim mergeOptions As MergeOption = New MergeOption()
            mergeOptions.Initialize()
            ' If no radio button is checked, Value keeps whatever Initialize set.
            If RadioButtonDominantOne.Checked Then
                mergeOptions.Value = MergeOption.Style.DominantOne
            ElseIf RadioButtonDominantTwo.Checked Then
                mergeOptions.Value = MergeOption.Style.DominantTwo
            ElseIf RadioButtonHigh.Checked Then
                mergeOptions.Value = MergeOption.Style.High
            ElseIf RadioButtonLow.Checked Then
                mergeOptions.Value = MergeOption.Style.Low
            End If

            ' The limit sources are passed as raw list indexes, so the operation depends on the
            ' order of the combo box items.
            mergeOptions.UseLeftLimitSource = Me.ComboBoxLeftLimit.SelectedIndex
            mergeOptions.UseRightLimitSource = Me.ComboBoxRightLimit.SelectedIndex
            ' Both offsets are copied even when their numeric boxes are disabled because that
            ' limit is not specified.
            mergeOptions.LeftOffset = Me.NumericUpDownLeftOffset.Value
            mergeOptions.RightOffset = Me.NumericUpDownRightOffset.Value

            mergeOptions.FillGapWithTolerance = Me.CheckBoxGapTolerance.Checked
            mergeOptions.GapTolerance = Me.NumericUpDownGapTolerance.Value

            ' The operation runs only if Initialize accepts the options. The trailing space in
            ' "_regen " acts as Enter, so AutoCAD executes the regenerate command once the
            ' operation has been performed.
            Dim operation As OperationBatchMergeAcrossSections = m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchMergeAcrossSections)
            If operation.Initialize(editOptions, applyOptions, mergeOptions) Then
                m_parent.Editor.OperationManager.PerformOperation(operation)
                CType(m_parent.Editor.Document, Autodesk.AutoCAD.Interop.IAcadDocument).SendCommand("_regen ")
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler and CheckBoxLeftLimit_CheckedChanged call each other. Each writes only when the
    ''' other control disagrees, so one round trip settles them without endless recursion.
    ''' </summary>
    Private Sub ComboBoxLeftLimit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxLeftLimit.SelectedIndexChanged
        ' Change limit to custom offset if specified.
        ' Enable numeric control for specified value.
        Me.NumericUpDownLeftOffset.Enabled = Me.ComboBoxLeftLimit.SelectedIndex.Equals(Me.SpecifiedOffsetLimitIndex)

        If Me.NumericUpDownLeftOffset.Enabled Then
            If Not Me.CheckBoxLeftLimit.Checked Then Me.CheckBoxLeftLimit.Checked = True
        Else
            If Me.CheckBoxLeftLimit.Checked Then Me.CheckBoxLeftLimit.Checked = False
        End If
    End Sub

    Private Sub ComboBoxRightLimit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxRightLimit.SelectedIndexChanged

        ' Mirrors the left limit: only the specified-offset item enables the right offset box and
        ' checks its checkbox.
        Me.NumericUpDownRightOffset.Enabled = Me.ComboBoxRightLimit.SelectedIndex.Equals(Me.SpecifiedOffsetLimitIndex)

        If Me.NumericUpDownRightOffset.Enabled Then
            If Not Me.CheckBoxRightLimit.Checked Then Me.CheckBoxRightLimit.Checked = True
        Else
            If Me.CheckBoxRightLimit.Checked Then Me.CheckBoxRightLimit.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Checking the box jumps the list to the specified item. Unchecking it resets the list to
    ''' index 0 only if the specified item was selected, so another surface-edge choice is left as
    ''' it is.
    ''' </summary>
    Private Sub CheckBoxLeftLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxLeftLimit.CheckedChanged
        If Me.CheckBoxLeftLimit.Checked Then ' specified left limit
            If Not Me.ComboBoxLeftLimit.SelectedIndex.Equals(Me.SpecifiedOffsetLimitIndex) Then
                Me.ComboBoxLeftLimit.SelectedIndex = Me.SpecifiedOffsetLimitIndex
            End If
        Else ' use left or right most surface limit
            If Me.ComboBoxLeftLimit.SelectedIndex.Equals(Me.SpecifiedOffsetLimitIndex) Then
                Me.ComboBoxLeftLimit.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the left checkbox, applied to the right limit list.
    ''' </summary>
    Private Sub CheckBoxRightLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxRightLimit.CheckedChanged
        If Me.CheckBoxRightLimit.Checked Then ' specified right limit
            If Not Me.ComboBoxRightLimit.SelectedIndex.Equals(Me.SpecifiedOffsetLimitIndex) Then
                Me.ComboBoxRightLimit.SelectedIndex = Me.SpecifiedOffsetLimitIndex
            End If
        Else ' use left or right most surface limit
            If Me.ComboBoxRightLimit.SelectedIndex.Equals(Me.SpecifiedOffsetLimitIndex) Then
                Me.ComboBoxRightLimit.SelectedIndex = 0
            End If
        End If
    End Sub

End Class
