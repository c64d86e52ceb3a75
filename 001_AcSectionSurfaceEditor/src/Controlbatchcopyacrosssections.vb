' Provides a panel for a batch copy across sections: the user picks a source and a destination
' surface, chooses which stations to apply it to, then runs the operation through the parent
' editor form. The Load handler binds the control to its parent form. From then on the parent
' fills the combo boxes, sets which controls are enabled and validates the input. Selection and
' option changes re-run the enabling logic, so the batch button and apply options follow whether
' both surfaces are chosen. The batch button validates the input, builds edit and apply options,
' and hands an operation to the parent's operation manager.
Imports System.Diagnostics.CodeAnalysis
Imports Autodesk.AECC.Interop.Land

<SuppressMessage("Microsoft.Naming", "CA1726")> _
Public Class ControlBatchCopyAcrossSections

#Region "Fields"
    ''' <summary>
    ''' Assigned in the Load handler and left Nothing in design mode. The enabling methods check for
    ''' Nothing, but InitializeChildren, validation, the surface buttons, the batch button and
    ''' UpdateSurfaceComboBoxes use it directly, so they need Load to have run first.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    ''' <summary>
    ''' Both station fields are passed to the parent's LoadComboBoxEndStation, and this one also
    ''' goes to the parent's EnableApplyOptionControls. No code in this class assigns them after
    ''' their initial values.
    ''' </summary>
    Private m_currStationIsLastOne As Boolean = False
    Private m_currEndStationIndex As Integer = -1
#End Region

#Region "Methods"
    Private Sub ControlBatchCopyAcrossSections_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The designer hosts the control without a FormEditSectionSurfaces, so the cast and the
        ' parent calls are skipped there.
        If Me.DesignMode Then
            Return
        End If
        ' CType throws if the control is hosted on a form of another type.
        m_parent = CType(Me.ParentForm, FormEditSectionSurfaces)

        Me.InitializeChildren()
    End Sub

    Friend Sub InitializeChildren()
        Dim comboBoxes() As ComboBox = New ComboBox() {ComboBoxSourceSurface _
                                        , ComboBoxDestinationSurface}
        ' The base indexes pair with the combo boxes by position: 0 goes with the source box and
        ' the last section index goes with the destination box. For example, a sample line with 4
        ' sections gives a destination base index of 3.
        Dim baseIndexes() As Integer = New Integer() {0, _
                        CType(CType(m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine _
                        , IAeccSampleLine).Sections, IAeccSections).Count - 1}
        m_parent.LoadSurfaceComboBoxes(comboBoxes, baseIndexes)

        ' The station list is loaded before the enabling step, so enabling sees the station state
        ' that the load just produced.
        Me.LoadComboBoxEndStation()
        Me.EnableChildren()
    End Sub

#Region "Enable child controls"
    Friend Sub LoadComboBoxEndStation()
        If m_parent IsNot Nothing Then
            m_parent.LoadComboBoxEndStation(Me.RadioButtonCurrentStation, Me.RadioButtonEndStation _
                                    , Me.ComboBoxStation, Me.m_currStationIsLastOne, Me.m_currEndStationIndex)
            Me.EnableApplyOptionControls()
        End If
    End Sub

    Private Sub EnableEditOptionControls()
        ' SelectedIndex is -1 when nothing is picked, so the batch button is enabled only when
        ' both boxes have a selection.
        Dim enabled As Boolean = Not (Me.ComboBoxSourceSurface.SelectedIndex < 0 _
                OrElse Me.ComboBoxDestinationSurface.SelectedIndex < 0)

        Me.ButtonBatch.Enabled = enabled
    End Sub

    Private Sub EnableApplyOptionControls()
        If m_parent IsNot Nothing Then
            Dim enabled As Boolean = Not (Me.ComboBoxSourceSurface.SelectedIndex < 0 _
                    OrElse Me.ComboBoxDestinationSurface.SelectedIndex < 0)
            m_parent.EnableApplyOptionControls(enabled, Me.GroupBoxApplyOption _
                            , Me.RadioButtonCurrentStation, Me.RadioButtonEndStation, Me.RadioButtonAllStations _
                            , Me.ComboBoxStation, m_currStationIsLastOne)
        End If
    End Sub

    Friend Sub EnableChildren()
        If m_parent IsNot Nothing Then
            Me.EnableEditOptionControls()
            Me.EnableApplyOptionControls()
        End If
    End Sub
#End Region

#Region "ValidateChildren method"
    Private Function ValidateEditOptionControls(ByVal comboBoxSourceSurface As ComboBox _
                    , ByVal comboBoxDestinationSurface As ComboBox) As Boolean
        ' The checks stop at the first failure, and each passes the parent a title and a message.
        ' The last check rejects a destination that is the same as the source.
        If Not m_parent.ValidateComboBox(comboBoxSourceSurface, "No source surface selected", "Please select a source surface.") Then
            Return False
        End If

        If Not m_parent.ValidateComboBox(comboBoxDestinationSurface, "No destination surface seleted", "Please select a destination surface.") Then
            Return False
        End If

        If Not m_parent.ValidateComboBoxes(comboBoxSourceSurface, comboBoxDestinationSurface _
                            , "Invalid destination surface" _
                            , "The destination surface must be different from the source surface. Please select another destination surface.") Then
            Return False
        End If

        Return True
    End Function

    Public Overrides Function ValidateChildren() As Boolean
        ' The order is the parent form's validation, then the base control validation, then the
        ' surface checks, and last the station options checked by the parent.
        If Not Me.m_parent.ValidateChildren() Then
            Return False
        End If

        If Not MyBase.ValidateChildren() Then
            Return False
        End If

        If Not ValidateEditOptionControls(Me.ComboBoxSourceSurface, Me.ComboBoxDestinationSurface) Then
            Return False
        End If

        If Not m_parent.ValidateApplyOptionControls(Me.RadioButtonEndStation, Me.ComboBoxStation) Then
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Enable/Disable child control event handlers"
    Private Sub ComboBoxSourceSurface_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSourceSurface.SelectedIndexChanged
        Me.EnableChildren()
    End Sub

    Private Sub ComboBoxDestinationSurface_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxDestinationSurface.SelectedIndexChanged
        Me.EnableChildren()
    End Sub

    Private Sub ButtonSourceSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSourceSurface.Click
        m_parent.SelectSurfaceName(True, Me.ComboBoxSourceSurface)
    End Sub

    Private Sub ButtonDestinationSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDestinationSurface.Click
        m_parent.SelectSurfaceName(True, Me.ComboBoxDestinationSurface)
    End Sub

    Private Sub RadioButtonCurrentStation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCurrentStation.CheckedChanged
        Me.EnableApplyOptionControls()
    End Sub

    Private Sub RadioButtonEndStation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonEndStation.CheckedChanged
        ' The end-station list is reloaded on every toggle of this option, so the station choices
        ' match the current section before the controls are re-enabled.
        Me.LoadComboBoxEndStation()
        Me.EnableApplyOptionControls()
    End Sub

    Private Sub RadioButtonAllStations_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonAllStations.CheckedChanged
        Me.EnableApplyOptionControls()
    End Sub

    Private Sub ComboBoxStation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxStation.SelectedIndexChanged

    End Sub
#End Region

#Region "Perform operation batch copy across sections event handlers"
    Private Sub ButtonBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBatch.Click
        If Not Me.ValidateChildren() Then
            Return
        End If

        'Edit options
        Dim editOp As EditOption = Nothing
        editOp.Initialize()
        editOp.SourceSurface = Me.ComboBoxSourceSurface.Text
        ' Only the source and destination are used for this operation, so the target is left
        ' Nothing.
        editOp.TargetSurface = Nothing
        editOp.DestinationSurface = Me.ComboBoxDestinationSurface.Text

        'Apply options
        Dim applyOp As ApplyOption = Nothing
        applyOp.Initialize()
        ' If no radio button is checked, Value keeps whatever Initialize gave it.
        If Me.RadioButtonCurrentStation.Checked Then
            applyOp.Value = ApplyOption.Style.CurrentStation
        ElseIf Me.RadioButtonEndStation.Checked Then
            applyOp.Value = ApplyOption.Style.EndStation
        ElseIf Me.RadioButtonAllStations.Checked Then
            applyOp.Value = ApplyOption.Style.AllStations
        End If
        ' The station index is copied whatever style was chosen, and it is -1 when no station is
        ' selected.
        applyOp.EndStationIndex = Me.ComboBoxStation.SelectedIndex

        'Perform operation batch copy across sections
        Dim opScs As OperationBatchCopyAcrossSections = CType( _
                                    m_parent.Editor.OperationManager.CreateOperation(OperationId.BatchCopyAcrossSections) _
                                , OperationBatchCopyAcrossSections)
        ' The operation runs only if its own Initialize accepts these options; otherwise the click
        ' does nothing more.
        If (opScs.Initialize(editOp, applyOp)) Then
            m_parent.Editor.OperationManager.PerformOperation(opScs)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Reloads both surface lists and passes the current selections back as base indexes. For
    ''' example, a source at index 2 and a destination at index 5 are passed as {2, 5}, and -1 is
    ''' passed for an empty selection.
    ''' </summary>
    Public Sub UpdateSurfaceComboBoxes()
        Dim comboBoxes() As ComboBox = New ComboBox() {ComboBoxSourceSurface _
                                        , ComboBoxDestinationSurface}
        Dim baseIndexes() As Integer = New Integer() {Me.ComboBoxSourceSurface.SelectedIndex _
                        , Me.ComboBoxDestinationSurface.SelectedIndex}
        m_parent.LoadSurfaceComboBoxes(comboBoxes, baseIndexes)
    End Sub
#End Region

End Class
