''' <summary>
''' Collects the options for a batch trim across sample-line sections and runs that trim through the
''' parent form's editor. On load it binds to the parent form, fills the destination and target
''' surface combo boxes and the end-station list, then sets which controls are enabled. Checkbox,
''' surface combo box and radio button changes route back through EnableChildren or
''' EnableApplyOptionControls, which hand most decisions to the parent form. The fields
''' m_currStationIsLastOne and m_currEndStationIndex are passed to the parent's end-station loading
''' and enabling helpers. The batch button validates every choice, builds an EditOption and an
''' ApplyOption from the controls, creates and performs the operation, then regenerates the drawing.
''' </summary>
Public Class ControlBatchTrimAcrossSections
    ''' <summary>
    ''' Stays Nothing until Load runs outside the designer; methods that test it for Nothing do
    ''' nothing before then.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    Dim m_currStationIsLastOne As Boolean = False
    Dim m_currEndStationIndex As Integer = -1
    Private Sub ControlBatchTrimAcrossSections_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' In the designer there is no real parent form or editor, so initialization is skipped.
        If Me.DesignMode Then Exit Sub

        ' InitializeChildren reads the editor through m_parent, so m_parent must be assigned
        ' first.
        m_parent = Me.ParentForm
        InitializeChildren()
    End Sub

    Friend Sub InitializeChildren()
        ' The combo boxes and their starting indexes are built as parallel arrays in the same
        ' order.
        Dim comboBoxes(0 To 1) As ComboBox
        comboBoxes(0) = Me.ComboBoxDestinationSurface
        comboBoxes(1) = Me.ComboBoxTargetSurface

        Dim selectedIndexes(0 To 1) As Integer
        selectedIndexes(0) = 0
        Dim sampleLine = CType(m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine, Autodesk.AECC.Interop.Land.IAeccSampleLine)
        ' The target surface starts at the last section index; with 4 sections it is given index
        ' 3.
        selectedIndexes(1) = DirectCast(sampleLine.Sections, Autodesk.AECC.Interop.Land.IAeccSections).Count - 1
        m_parent.LoadSurfaceComboBoxes(comboBoxes, selectedIndexes)
        LoadComboBoxEndStation()
        ' This runs after both lists are loaded, so the enabled state reflects the loaded
        ' selections.
        EnableChildren()
    End Sub

    Friend Sub LoadComboBoxEndStation()
        If m_parent IsNot Nothing Then
            m_parent.LoadComboBoxEndStation(RadioButtonCurrentStation, RadioButtonEndStation, ComboBoxStation, m_currStationIsLastOne, m_currEndStationIndex)
            EnableApplyOptionControls()
        End If
    End Sub

    Private Sub EnableEditOptionControls()
        ' The surface pickers are usable only while at least one side is being edited; the batch
        ' button also needs both combo boxes to have a selection, that is, an index of 0 or more.
        Dim enable As Boolean = (CheckBoxEditLeft.Checked OrElse CheckBoxEditRight.Checked)
        LabelDestinationSurface.Enabled = enable
        ComboBoxDestinationSurface.Enabled = enable
        ButtonDestinationSurface.Enabled = enable
        LabelTargetSurface.Enabled = enable
        ComboBoxTargetSurface.Enabled = enable
        ButtonTargetSurface.Enabled = enable
        ButtonBatch.Enabled = (enable AndAlso ComboBoxDestinationSurface.SelectedIndex >= 0 AndAlso ComboBoxTargetSurface.SelectedIndex >= 0)
    End Sub

    Private Sub EnableApplyOptionControls()
        If m_parent IsNot Nothing Then
            Dim enable As Boolean = (CheckBoxEditLeft.Checked OrElse CheckBoxEditRight.Checked)
            ' The parent decides the apply-option states from whether any side is edited and
            ' whether the current station is the last one.
            m_parent.EnableApplyOptionControls(enable, GroupBoxApplyOption, RadioButtonCurrentStation, RadioButtonEndStation, RadioButtonAllStations, ComboBoxStation, m_currStationIsLastOne)
        End If
    End Sub

    Friend Sub EnableChildren()
        If m_parent IsNot Nothing Then
            EnableEditOptionControls()
            EnableApplyOptionControls()

            ' This runs after EnableEditOptionControls, so this text comparison and the edit
            ' options set ButtonBatch.Enabled.
            If Me.ComboBoxTargetSurface.Text = Me.ComboBoxDestinationSurface.Text Then
                ButtonBatch.Enabled = False
            Else
                ButtonBatch.Enabled = (CheckBoxEditLeft.Checked OrElse CheckBoxEditRight.Checked)
            End If

        End If
    End Sub

    Private Function ValidateEditOptionControls(ByVal comboBoxDestinationSurface As ComboBox, ByVal comboBoxTargetSurface As ComboBox) As Boolean
        ' The checks run in order and stop at the first failure, so the user gets one message at a
        ' time: destination, then target, then that the two differ.
        If Not m_parent.ValidateComboBox(comboBoxDestinationSurface, "No destination surface selected", "Please select a destination surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBox(comboBoxTargetSurface, "No target surface seleted", "Please select a target surface.") Then
            Return False
        End If
        If Not m_parent.ValidateComboBoxes(comboBoxDestinationSurface, comboBoxTargetSurface, "Invalid target surface", "The target surface must be different from the destination surface. Please select another target surface.") Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Validation runs from the parent form, to the base control, to the surface choices, to the
    ''' apply options; the first failure returns False.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        If Not m_parent.ValidateChildren() Then
            Return False
        End If

        If Not MyBase.ValidateChildren() Then
            Return False
        End If

        If Not ValidateEditOptionControls(Me.ComboBoxDestinationSurface, Me.ComboBoxTargetSurface) Then
            Return False
        End If

        If Not m_parent.ValidateApplyOptionControls(Me.RadioButtonEndStation, Me.ComboBoxStation) Then
            Return False
        End If
        Return True

    End Function

    Private Sub CheckBoxEditLeft_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxEditLeft.CheckedChanged
        EnableChildren()
    End Sub

    Private Sub CheckBoxEditRight_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxEditRight.CheckedChanged
        EnableChildren()
    End Sub

    Private Sub ComboBoxDestinationSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxDestinationSurface.SelectedIndexChanged
        EnableChildren()
    End Sub

    Private Sub ComboBoxTargetSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxTargetSurface.SelectedIndexChanged
        EnableChildren()
    End Sub

    Private Sub ButtonDestinationSurface_Click(sender As Object, e As EventArgs) Handles ButtonDestinationSurface.Click
        m_parent.SelectSurfaceName(True, ComboBoxDestinationSurface)
    End Sub

    Private Sub ButtonTargetSurface_Click(sender As Object, e As EventArgs) Handles ButtonTargetSurface.Click
        m_parent.SelectSurfaceName(True, ComboBoxTargetSurface)
    End Sub

    Private Sub RadioButtonCurrentStation_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonCurrentStation.CheckedChanged
        EnableApplyOptionControls()
    End Sub

    Private Sub RadioButtonEndStation_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonEndStation.CheckedChanged
        ' The station list is reloaded before the enabled state is set, so that step uses the
        ' refreshed station fields.
        LoadComboBoxEndStation()
        EnableApplyOptionControls()
    End Sub

    Private Sub RadioButtonAllStations_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButtonAllStations.CheckedChanged
        EnableApplyOptionControls()
    End Sub

    Private Sub ComboBoxStation_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxStation.SelectedIndexChanged

    End Sub

    Private Sub ButtonBatch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBatch.Click

        If ValidateChildren() Then

            Dim trimEditOption As New EditOption
            trimEditOption.Initialize()
            trimEditOption.EditOnLeft = Me.CheckBoxEditLeft.Checked
            trimEditOption.EditOnRight = Me.CheckBoxEditRight.Checked
            ' A trim uses only the target and destination surfaces, so the source surface is left
            ' empty.
            trimEditOption.SourceSurface = String.Empty
            trimEditOption.TargetSurface = Me.ComboBoxTargetSurface.Text
            trimEditOption.DestinationSurface = Me.ComboBoxDestinationSurface.Text

            Dim trimApplyOption As New ApplyOption
            trimApplyOption.Initialize()
            ' If none of the three radio buttons is checked, Value keeps whatever Initialize set.
            If Me.RadioButtonCurrentStation.Checked Then
                trimApplyOption.Value = ApplyOption.Style.CurrentStation
            ElseIf Me.RadioButtonEndStation.Checked Then
                trimApplyOption.Value = ApplyOption.Style.EndStation
            ElseIf Me.RadioButtonAllStations.Checked Then
                trimApplyOption.Value = ApplyOption.Style.AllStations
            End If
            ' The station index is copied whatever style is chosen; it is -1 when no station is
            ' selected.
            trimApplyOption.EndStationIndex = Me.ComboBoxStation.SelectedIndex

            Dim operation = CType(m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchTrimAcrossSections), OperationBatchTrimAcrossSections)
            ' The operation is performed only if it accepts the options. The regen follows, so the
            ' drawing shows the edited sections, and the trailing space in the command ends it the
            ' way Enter would.
            If operation.Initialize(trimEditOption, trimApplyOption) Then
                m_parent.Editor.OperationManager.PerformOperation(operation)
                CType(m_parent.Editor.Document, Autodesk.AutoCAD.Interop.IAcadDocument).SendCommand("_regen ")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reloads both surface lists while keeping the current selections. Here the target comes
    ''' before the destination, the reverse of InitializeChildren, and the index array follows the
    ''' same order.
    ''' </summary>
    Public Sub UpdateSurfaceComboBoxes()
        Dim comboBoxes(0 To 1) As ComboBox
        comboBoxes(0) = Me.ComboBoxTargetSurface
        comboBoxes(1) = Me.ComboBoxDestinationSurface

        Dim selectedIndexes(0 To 1) As Integer
        selectedIndexes(0) = Me.ComboBoxTargetSurface.SelectedIndex
        selectedIndexes(1) = Me.ComboBoxDestinationSurface.SelectedIndex
        m_parent.LoadSurfaceComboBoxes(comboBoxes, selectedIndexes)

    End Sub
End Class
