' Windows Forms user control that gathers the settings for merging two section surfaces into a
' third across the sections of the current sample line, then runs the merge as one batch
' operation. On load it attaches to its parent FormEditSectionSurfaces and fills the three surface
' combo boxes and the end-station list through the parent. After that, selection events keep the
' dependent controls enabled or disabled. Most loading, validation and enabling work is delegated
' to the parent, which receives this control's own widgets and two station fields kept here
' between calls. The batch button validates everything, packs the choices into edit, apply and
' merge option values, runs them through the editor's OperationManager and then regenerates the
' drawing.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land

Public Class ControlBatchMergeAcrossSections

    ''' <summary>
    ''' Owning form, set on Load; almost every method dereferences it, so nothing that calls into
    ''' the parent can run before Load has completed.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    ''' <summary>
    ''' Station state kept between calls and handed to the parent's end-station loading and
    ''' apply-option enabling methods, so both calls see the same values.
    ''' </summary>
    Dim m_currStationIsLastOne As Boolean = False
    Dim m_currEndStationIndex As Integer = -1
    ''' <summary>
    ''' Created once per control with the parent as its argument and reused for every new-surface
    ''' dialog.
    ''' </summary>
    Dim m_formNewSurface As FormNewSurface = Nothing

#Region "initialize"
    Private Sub ControlBatchMergeAcrossSections_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' In the designer there is no FormEditSectionSurfaces parent or editor, so setup stops
        ' here; the order that follows matters, because the dialog and InitializeChildren both
        ' need m_parent.
        If MyClass.DesignMode Then Return
        m_parent = Me.ParentForm()
        m_formNewSurface = New FormNewSurface(m_parent)
        InitializeChildren()
    End Sub

    Friend Sub InitializeChildren()
        Dim comboboxes() As ComboBox = New ComboBox() {MyClass.ComboBoxSourceSurface, _
                                                       MyClass.ComboBoxTargetSurface, _
                                                       MyClass.ComboBoxDestinationSurface}
        ' Starting indices for source, target and destination, in that order: source gets 0,
        ' target gets 1, destination gets the current sample line's section count minus one, so
        ' with 4 sections it gets 3.
        Dim indices() As Integer = New Integer() {0, _
                                                  1, _
                                                  DirectCast(DirectCast(m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine, Autodesk.AECC.Interop.Land.IAeccSampleLine).Sections, Autodesk.AECC.Interop.Land.IAeccSections).Count - 1}

        m_parent.LoadSurfaceComboBoxes(comboboxes, indices)
        LoadComboBoxEndStation()
        EnableChildren()
    End Sub

    ''' <summary>
    ''' Refills ComboBoxStation through the parent and then updates the apply-option controls,
    ''' because the refill can change which station choices are valid.
    ''' </summary>
    Friend Sub LoadComboBoxEndStation()
        If Not m_parent Is Nothing Then
            m_parent.LoadComboBoxEndStation(MyClass.RadioButtonCurrentStation, MyClass.RadioButtonEndStation, MyClass.ComboBoxStation, m_currStationIsLastOne, m_currEndStationIndex)
            EnableApplyOptionControls()
        End If
    End Sub

#End Region

#Region "Enabling"
    ''' <summary>
    ''' Offset limits only apply to High and Low merges; with Dominant checked the whole group is
    ''' disabled.
    ''' </summary>
    Private Sub EnableOffsetLimitControls()
        Dim enable As Boolean = Not MyClass.RadioButtonDominant.Checked
        MyClass.GroupBoxOffsetLimits.Enabled = enable
        MyClass.CheckBoxOffsetLimits.Enabled = enable
        ' The numeric fields depend on both conditions: a non-dominant merge with the checkbox
        ' ticked enables them, while Dominant with the checkbox ticked still disables them because
        ' the checkbox itself is disabled.
        enable = MyClass.CheckBoxOffsetLimits.Enabled AndAlso MyClass.CheckBoxOffsetLimits.Checked
        MyClass.LabelLeftOffset.Enabled = enable
        MyClass.NumericUpDownLeftOffset.Enabled = enable
        MyClass.LabelRightOffset.Enabled = enable
        MyClass.NumericUpDownRightOffset.Enabled = enable
    End Sub
    ''' <summary>
    ''' Same two-level rule as the offset limits: the gap tolerance field is live only for a
    ''' non-dominant merge with its checkbox ticked.
    ''' </summary>
    Private Sub EnableGapToleranceControls()
        Dim enable As Boolean = Not MyClass.RadioButtonDominant.Checked
        MyClass.GroupBoxGapTolerance.Enabled = enable
        MyClass.CheckBoxGapTolerance.Enabled = enable
        enable = MyClass.CheckBoxGapTolerance.Enabled AndAlso MyClass.CheckBoxGapTolerance.Checked
        MyClass.NumericUpDownGapTolerance.Enabled = enable
    End Sub
    Private Sub EnableEditOptionControls()
        ' All three surfaces must be selected; an index of -1 on any combo box disables
        ' ButtonBatch.
        Dim enable As Boolean = MyClass.ComboBoxSourceSurface.SelectedIndex >= 0 AndAlso MyClass.ComboBoxTargetSurface.SelectedIndex >= 0 AndAlso MyClass.ComboBoxDestinationSurface.SelectedIndex >= 0
        MyClass.ButtonBatch.Enabled = enable
    End Sub
    Private Sub EnableApplyOptionControls()
        If Not m_parent Is Nothing Then
            Dim enable As Boolean = MyClass.ComboBoxSourceSurface.SelectedIndex >= 0 AndAlso MyClass.ComboBoxTargetSurface.SelectedIndex >= 0 AndAlso MyClass.ComboBoxDestinationSurface.SelectedIndex >= 0
            ' The parent decides which apply-option widgets are live, using whether all surfaces
            ' are chosen and whether the current station is the last one.
            m_parent.EnableApplyOptionControls(enable, MyClass.GroupBoxApplyOption, MyClass.RadioButtonCurrentStation, MyClass.RadioButtonEndStation, MyClass.RadioButtonAllStations, MyClass.ComboBoxStation, m_currStationIsLastOne)
        End If
    End Sub
    ''' <summary>
    ''' The label names surface 2 as dominant only in Dominant mode; the offset and gap controls are
    ''' then updated because their enabled state also depends on the merge mode.
    ''' </summary>
    Private Sub EnableMergeOptionControls()
        If MyClass.RadioButtonDominant.Checked Then
            MyClass.LabelTargetSurface.Text = "Surface 2 (dominant):"
        Else
            MyClass.LabelTargetSurface.Text = "Surface 2:"
        End If
        EnableOffsetLimitControls()
        EnableGapToleranceControls()
    End Sub

    ''' <summary>
    ''' Central refresh, called on load and on every surface selection change.
    ''' </summary>
    Friend Sub EnableChildren()
        If Not m_parent Is Nothing Then
            EnableEditOptionControls()
            EnableApplyOptionControls()
            EnableMergeOptionControls()
        End If

        ' Runs after EnableEditOptionControls and overrides its ButtonBatch result using the combo
        ' box texts: the button is disabled when all three names match or when target equals
        ' destination, and enabled otherwise, even if a combo box is empty.
        If ((MyClass.ComboBoxSourceSurface.Text = MyClass.ComboBoxDestinationSurface.Text) And (MyClass.ComboBoxSourceSurface.Text = MyClass.ComboBoxTargetSurface.Text)) Or (MyClass.ComboBoxTargetSurface.Text = MyClass.ComboBoxDestinationSurface.Text) Then
            MyClass.ButtonBatch.Enabled = False
        Else
            MyClass.ButtonBatch.Enabled = True
        End If
    End Sub
#End Region

#Region "Validate"
    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure, so only one message is shown:
    ''' first that each surface is selected, then that each pair of surfaces differs.
    ''' </summary>
    Private Function ValidateEditOptionControls(ByVal sourceComboBox As ComboBox, ByVal targetComboBox As ComboBox, ByVal destinationComboBox As ComboBox) As Boolean
        If Not m_parent.ValidateComboBox(sourceComboBox, _
                                  "No source surface selected", _
                                  "Please select a source surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBox(targetComboBox, _
                                       "No target surface seleted", _
                                       "Please select a target surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBox(destinationComboBox, _
                                       "No destination surface seleted", _
                                       "Please select a destination surface.") Then
            Return False
        End If

        If Not m_parent.ValidateComboBoxes(targetComboBox, sourceComboBox, _
                                  "Invalid source surface", _
                                  "The source surface must be different from the target surface. Please select another source surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBoxes(sourceComboBox, destinationComboBox, _
                                  "Invalid destination surface", _
                                  "The destination surface must be different from the source surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBoxes(targetComboBox, destinationComboBox, _
                                  "Invalid destination surface", _
                                  "The destination surface must be different from the target surface.") Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The left/right comparison happens only when offset limits are ticked; otherwise the offset
    ''' values are not checked.
    ''' </summary>
    Friend Function ValidateMergeOptionControls(ByVal offsetLimitsCheckBox As CheckBox, ByVal leftOffsetUpDown As NumericUpDown, ByVal rightOffsetUpDown As NumericUpDown) As Boolean
        If offsetLimitsCheckBox.Checked AndAlso _
           Not m_parent.ValidateNumericUpDownControl(leftOffsetUpDown, rightOffsetUpDown, _
                                                  "Invalid offset value", _
                                                  "The left offset must be less than the right offset. Please enter another value for the left offset.") Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validation runs from the widest scope to the narrowest: parent form, base control
    ''' validation, then edit, apply and merge options, and it returns False at the first failure.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        If (Not m_parent.ValidateChildren) Then Return False
        If Not MyBase.ValidateChildren() Then Return False

        If Not ValidateEditOptionControls(MyClass.ComboBoxSourceSurface, MyClass.ComboBoxTargetSurface, MyClass.ComboBoxDestinationSurface) Then Return False
        If Not m_parent.ValidateApplyOptionControls(MyClass.RadioButtonEndStation, MyClass.ComboBoxStation) Then Return False
        If Not ValidateMergeOptionControls(MyClass.CheckBoxOffsetLimits, MyClass.NumericUpDownLeftOffset, MyClass.NumericUpDownRightOffset) Then Return False
        Return True
    End Function

#End Region

#Region "Edit options"
    Private Sub ComboBoxSourceSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxSourceSurface.SelectedIndexChanged
        EnableChildren()
    End Sub
    Private Sub ComboBoxTargetSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxTargetSurface.SelectedIndexChanged
        EnableChildren()
    End Sub
    Private Sub ComboBoxDestinationSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxDestinationSurface.SelectedIndexChanged
        EnableChildren()
    End Sub
    Private Sub ButtonSourceSurface_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSourceSurface.Click
        m_parent.SelectSurfaceName(True, MyClass.ComboBoxSourceSurface)
        ' If the pick changes the selection, SelectedIndexChanged has already run EnableChildren.
        ' This comparison then sets the final button state from source and target against
        ' destination.
        If MyClass.ComboBoxSourceSurface.Text = MyClass.ComboBoxDestinationSurface.Text OrElse MyClass.ComboBoxTargetSurface.Text = MyClass.ComboBoxDestinationSurface.Text Then
            MyClass.ButtonBatch.Enabled = False
        Else
            MyClass.ButtonBatch.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Unlike the source and destination buttons, no text comparison follows here; the button state
    ''' is left to EnableChildren through SelectedIndexChanged.
    ''' </summary>
    Private Sub ButtonTargetSurface_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonTargetSurface.Click
        m_parent.SelectSurfaceName(True, MyClass.ComboBoxTargetSurface)
    End Sub
    Private Sub ButtonDestinationSurface_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDestinationSurface.Click
        m_parent.SelectSurfaceName(True, MyClass.ComboBoxDestinationSurface)
        ' Same comparison as after the source pick, so ButtonBatch ends up disabled when the
        ' destination matches either input surface.
        If MyClass.ComboBoxSourceSurface.Text = MyClass.ComboBoxDestinationSurface.Text OrElse MyClass.ComboBoxTargetSurface.Text = MyClass.ComboBoxDestinationSurface.Text Then
            MyClass.ButtonBatch.Enabled = False
        Else
            MyClass.ButtonBatch.Enabled = True
        End If
    End Sub

#End Region

#Region "Apply options"
    Private Sub RadioButtonCurrentStation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCurrentStation.CheckedChanged
        EnableApplyOptionControls()
    End Sub
    ''' <summary>
    ''' A radio button raises CheckedChanged both when it is checked and when it is cleared, so the
    ''' station list is reloaded on both transitions before the enabling is updated.
    ''' </summary>
    Private Sub RadioButtonEndStation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonEndStation.CheckedChanged
        LoadComboBoxEndStation()
        EnableApplyOptionControls()
    End Sub
    Private Sub RadioButtonAllStations_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonAllStations.CheckedChanged
        EnableApplyOptionControls()
    End Sub
    Private Sub ComboBoxStation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxStation.SelectedIndexChanged

    End Sub

#End Region

#Region "Merge options"
    ''' <summary>
    ''' The three merge-mode radio buttons share one handler path, so switching modes updates the
    ''' label, offset and gap controls however the change is made.
    ''' </summary>
    Private Sub RadioButtonDominant_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonDominant.CheckedChanged
        EnableMergeOptionControls()
    End Sub
    Private Sub RadioButtonHigh_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonHigh.CheckedChanged
        EnableMergeOptionControls()
    End Sub
    Private Sub RadioButtonLow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonLow.CheckedChanged
        EnableMergeOptionControls()
    End Sub
    ''' <summary>
    ''' Only the offset group is refreshed here; the merge mode has not changed, so the label and
    ''' gap controls stay as they are.
    ''' </summary>
    Private Sub CheckBoxOffsetLimits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxOffsetLimits.CheckedChanged
        EnableOffsetLimitControls()
    End Sub
    Private Sub NumericUpDownLeftOffset_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownLeftOffset.ValueChanged

    End Sub
    Private Sub CheckBoxGapTolerance_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxGapTolerance.CheckedChanged
        EnableGapToleranceControls()
    End Sub
    Private Sub NumericUpDownGapTolerance_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownGapTolerance.ValueChanged

    End Sub

#End Region

#Region "Buttons"
    Private Sub ButtonBatch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBatch.Click
        ' Nothing is built or run unless every validation step passes.
        If MyClass.ValidateChildren() Then
            Dim applyOptions As ApplyOption
            Dim editOptions As EditOption
            Dim mergeOptions As MergeOption
            Dim operation As OperationBatchMergeAcrossSections

            ' Each option value is initialized before its fields are set, so any field not
            ' assigned below keeps what Initialize put there; for example, if no apply radio
            ' button is checked, Value stays at its initialized setting.
            editOptions.Initialize()
            editOptions.SourceSurface = MyClass.ComboBoxSourceSurface.Text
            editOptions.TargetSurface = MyClass.ComboBoxTargetSurface.Text
            editOptions.DestinationSurface = MyClass.ComboBoxDestinationSurface.Text

            applyOptions.Initialize()
            If MyClass.RadioButtonCurrentStation.Checked Then
                applyOptions.Value = ApplyOption.Style.CurrentStation
            ElseIf MyClass.RadioButtonEndStation.Checked Then
                applyOptions.Value = ApplyOption.Style.EndStation
            ElseIf MyClass.RadioButtonAllStations.Checked Then
                applyOptions.Value = ApplyOption.Style.AllStations
            End If
            ' The station index is stored whatever the apply style is; it is -1 when
            ' ComboBoxStation has no selection.
            applyOptions.EndStationIndex = MyClass.ComboBoxStation.SelectedIndex

            mergeOptions.Initialize()
            If MyClass.RadioButtonDominant.Checked Then
                mergeOptions.Value = MergeOption.Style.Dominant
            ElseIf MyClass.RadioButtonHigh.Checked Then
                mergeOptions.Value = MergeOption.Style.High
            ElseIf MyClass.RadioButtonLow.Checked Then
                mergeOptions.Value = MergeOption.Style.Low
            End If
            ' Offset and gap values are copied even when their checkboxes are clear; the two
            ' booleans carry whether they should be used.
            mergeOptions.TruncateWithinOffsetLimits = MyClass.CheckBoxOffsetLimits.Checked
            mergeOptions.LeftOffset = MyClass.NumericUpDownLeftOffset.Value
            mergeOptions.RightOffset = MyClass.NumericUpDownRightOffset.Value
            mergeOptions.FillGapWithTolerance = MyClass.CheckBoxGapTolerance.Checked
            mergeOptions.GapTolerance = MyClass.NumericUpDownGapTolerance.Value

            ' The operation comes from the editor's manager by id and runs only if Initialize
            ' accepts the three option sets, so a rejected setup makes no change and skips the
            ' regen.
            operation = m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchMergeAcrossSections)
            If operation.Initialize(editOptions, applyOptions, mergeOptions) Then
                m_parent.Editor.OperationManager.PerformOperation(operation)
                ' The trailing space ends the command in the AutoCAD command line, so the regen
                ' runs and the drawing shows the updated sections.
                m_parent.Editor.Document.SendCommand("_regen ")
            End If

        End If
    End Sub

    Private Sub m_btnNewSurface_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles m_btnNewSurface.Click

        Dim targetText As String
        Dim sourceText As String
        ' Source and target names are saved before the dialog opens, because refilling the combo
        ' boxes can reset their selections.
        targetText = ComboBoxTargetSurface.SelectedItem.ToString()
        sourceText = ComboBoxSourceSurface.SelectedItem.ToString()
        ' After a new surface is created the lists are reloaded, the new surface becomes the
        ' destination, and the saved source and target names are selected again by text.
        If m_formNewSurface.ShowDialog() = DialogResult.OK Then
            UpdateSurfaceComboBoxes()
            ComboBoxDestinationSurface.SelectedItem = m_formNewSurface.NewSurface.Name
            ComboBoxTargetSurface.SelectedItem = targetText
            ComboBoxSourceSurface.SelectedItem = sourceText

        End If
    End Sub

    ''' <summary>
    ''' Reloads all three surface lists and passes each box's current index, so the parent can try
    ''' to keep the existing selections when it refills the lists.
    ''' </summary>
    Public Sub UpdateSurfaceComboBoxes()
        Dim comboBoxes() As ComboBox = New ComboBox() {ComboBoxSourceSurface, _
                                                       ComboBoxDestinationSurface, _
                                                       ComboBoxTargetSurface}
        ' Indices are listed in the same order as the comboBoxes array above (source, destination,
        ' target); each index must stay at the same position as its combo box.
        Dim indices() As Integer = New Integer() {ComboBoxSourceSurface.SelectedIndex, _
                                                  ComboBoxDestinationSurface.SelectedIndex, _
                                                  ComboBoxTargetSurface.SelectedIndex}
        m_parent.LoadSurfaceComboBoxes(comboBoxes, indices)
    End Sub
#End Region

End Class
