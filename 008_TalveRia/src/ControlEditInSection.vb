' A user control inside the section-surface edit form that lets the user add a picked polyline as
' a breakline on a section-based surface, apply or discard pending section edits, open a tabular
' editor for an existing breakline, and show a help balloon. On load it stores the parent form and
' reads the current section surface info and alignment from the parent's editor. From then on all
' work goes through m_parent.Editor, its SectionManager and OperationManager. Most handlers switch
' the parent's wait display on while they run and off again on their exit paths. Edits are
' committed by creating an operation from the OperationManager, performing it, and then sending a
' regen to the document.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices

Public Class ControlEditInSection
  ''' <summary>
  ''' Stays Nothing until Load runs outside the designer, and EnableEditChildren checks for that
  ''' before doing anything.
  ''' </summary>
  Friend m_parent As FormEditSectionSurfaces = Nothing
  Dim m_align As AeccAlignment = Nothing
  Dim m_ssi As SectionSurfaceInfo = Nothing

  Private Sub ControlEditInSection_Load(sender As Object, _
                                        e As EventArgs) Handles MyBase.Load
    ' In the designer there is no hosting edit form with an editor, so the lookups below are
    ' skipped.
    If DesignMode Then Exit Sub

    ' The control must sit inside a FormEditSectionSurfaces, because ParentForm is converted to
    ' that type here.
    m_parent = Me.ParentForm
    m_ssi = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo
    m_align = m_ssi.Alignment

    InitializeChildren()

  End Sub

  Friend Sub InitializeChildren()
    EnableEditChildren()
  End Sub

#Region " Sub - Edit and Apply game plans for each child "
  Private Sub EnableEditOptionControls()

    ' Each label's Tag holds template text with a "(0)" placeholder, and the count formatted with
    ' the custom format "(0)" replaces it. For example, a tag of "Modified (0)" with a count of 3
    ' becomes "Modified (3)". With no pending edits the plain template is shown.
    If m_parent.Editor.SectionManager.SectionModified Then
      LabelModified.Text = LabelModified.Tag.ToString.Replace("(0)", _
                            m_parent.Editor.SectionManager.SectionModifiedModifiedCount.ToString("(0)"))
      LabelDeleted.Text = LabelDeleted.Tag.ToString.Replace("(0)", _
                            m_parent.Editor.SectionManager.SectionModifiedErasedCount.ToString("(0)"))
    Else
      LabelModified.Text = LabelModified.Tag.ToString
      LabelDeleted.Text = LabelDeleted.Tag.ToString
    End If
  End Sub

  Private Sub EnableApplyOptionControls()

  End Sub

  ''' <summary>
  ''' Public so the parent can refresh these labels, and it does nothing before Load has set
  ''' m_parent.
  ''' </summary>
  Public Sub EnableEditChildren()
    If Not m_parent Is Nothing Then
      EnableEditOptionControls()
      EnableApplyOptionControls()
    End If
  End Sub
#End Region

#Region " Validate children "
  ''' <summary>
  ''' Returns False as soon as the parent's ValidateComboBox rejects the combo box, which is given
  ''' the message to show.
  ''' </summary>
  Private Function ValidateEditOptionControls(comboBoxDestinationSurface As ComboBox) As Boolean

    If Not m_parent.ValidateComboBox(comboBoxDestinationSurface, _
                                     "No surface selected, please select a surface.") Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Checks run in order: the parent's children, then this control's own children, then the
  ''' parent's cbSourceSurface. The first failure ends the check with False.
  ''' </summary>
  Public Overloads Overrides Function ValidateChildren() As Boolean

    If Not m_parent.ValidateChildren Then Return False
    If Not MyBase.ValidateChildren() Then Return False

    If Not ValidateEditOptionControls(m_parent.cbSourceSurface) Then Return False

    Return True
  End Function
#End Region


#Region " Handles Edit option button clicks "

  Private Sub ButtonAdd_Click(sender As System.Object, e As System.EventArgs) Handles ButtonAdd.Click

    ' Moving focus to the dummy picture box makes the previously focused control raise its leave
    ' and validation events before the work starts. The other handlers do the same.
    ActiveControl = PictureBoxDummy

    Dim idStartSectionTemp As ObjectId
    Dim idEndSectionTemp As ObjectId
    Dim idSampleLineTemp As ObjectId
    Dim idSectionViewTemp As ObjectId
    Dim selectedPolyline As Polyline

    ' Make sure section has not been modified yet
    If m_parent.Editor.SectionManager.SectionModified Then
      ShowMessageOkError("Please Apply or Discard current changes.", m_parent)
      m_parent.SetWaitDisplay(False, "...", False)
      Exit Sub
    End If

    m_parent.SetWaitDisplay(True, "selecting polyline", False)

    ' GetSelectedPolyline fills idSectionViewTemp by reference, and that value is passed on to
    ' AddPolylineToSurface.
    selectedPolyline = m_parent.GetSelectedPolyline(True, idSectionViewTemp)
    ' A Nothing result ends the command with the wait display cleared.
    If selectedPolyline Is Nothing Then
      m_parent.SetWaitDisplay(False, "...", False)
      Exit Sub
    End If
    ' If it is on a section-based surface layer, then can't do it
    If UtilitySectionSurface.IsSectionEditLayerName(selectedPolyline.Layer) Then
      Dim caption As String = "Invalid Layer - " & selectedPolyline.Layer & vbLf & vbLf
      Dim msg As String = "The selected polyline is already on a section-based surface layer. " & _
                          "When adding a breakline, please do not select existing polylines " & _
                          "or create new polylines from/on the section-based surface layers."
      ShowMessageOkError(caption & msg, m_parent)
      m_parent.SetWaitDisplay(False, "...", False)
      Exit Sub
    End If
    ' If it already has an XRecord, then can't do it
    If m_parent.Editor.SectionManager.GetEditXRecord(selectedPolyline, _
                                                     idEndSectionTemp, _
                                                     idStartSectionTemp, _
                                                     idSampleLineTemp) Then
      ' A True result means the polyline already carries edit XRecord data. The three ObjectIds it
      ' filled are not used afterwards.
      ShowMessageOkStop("This polyline is already a breakline, " & _
                        "please create a new polyline.")
      m_parent.SetWaitDisplay(False, "...", False)
      Exit Sub
    End If

    m_parent.SetWaitDisplay(True, "selecting surface", False)

    ' With NewOnly set to False, the dialog accepts a name typed in or picked from the list, as
    ' its title says.
    m_parent.NewSurfaceForm.NewOnly = False
    m_parent.NewSurfaceForm.Text = "Add Polyline to Surface - Type New Name or Pick from List"
    If m_parent.NewSurfaceForm.ShowDialog = DialogResult.OK Then
      ' The combo boxes are refreshed before AddPolylineToSurface, because its ValidateChildren checks the
      ' parent's combo box selection.
      m_parent.UpdateSurfaceComboBoxes()

      AddPolylineToSurface(selectedPolyline, _
             idSectionViewTemp, _
             m_parent.NewSurfaceForm.NewSurfaceName, _
             m_parent.NewSurfaceForm.SectionStyle)
    End If

  End Sub

  ''' <summary>
  ''' After validation succeeds, this builds an EditOption holding only the destination surface and
  ''' the section style name, then creates and performs an AddToSection operation. On success it
  ''' immediately performs ApplyEditsInSection, so the new breakline is committed without a separate
  ''' Apply click. The wait display is cleared on every path.
  ''' </summary>
  Private Sub AddPolylineToSurface(ByRef selectedPolyline As Polyline, _
                     ByRef objId As ObjectId, _
                     ByRef newSurface As String, _
                     ByRef newSectionStyle As AeccSectionStyle)


    If ValidateChildren() Then
      Dim result As DialogResult = DialogResult.No

      Dim editOption As EditOption = Nothing

      ' Initialize sets up the option before its fields are assigned. Source and target are then
      ' emptied, so only the destination name and style name carry data.
      editOption.Initialize()
      editOption.SourceSurface = String.Empty
      editOption.TargetSurface = String.Empty
      editOption.DestinationSurface = newSurface
      editOption.SectionStyle = newSectionStyle.Name

      Dim operation As OperationAddToSection
      operation = m_parent.Editor.OperationManager.CreateOperation(OperationId.AddToSection)

      ' If Initialize returns False, nothing is performed, no message is shown and no regen is
      ' sent.
      If operation.Initialize(selectedPolyline, editOption) Then
        m_parent.Editor.OperationManager.PerformOperation(operation)

        ' An empty Result string means success, and any other text is shown to the user as the
        ' error detail.
        If operation.Result = "" Then
          Dim ApplyEdits As OperationApplyEditsInSection
          ApplyEdits = m_parent.Editor.OperationManager.CreateOperation(OperationId.ApplyEditsInSection)

          m_parent.Editor.OperationManager.PerformOperation(ApplyEdits)

        Else
          ShowMessageOkError("Polyline not added" & vbLf & vbLf & _
                           operation.Result, m_parent)
        End If

        ' The trailing space ends the command line, so AutoCAD runs REGEN and redraws the changed
        ' section.
        m_parent.Editor.Document.SendCommand("_regen ")
      End If

    End If

    m_parent.SetWaitDisplay(False, "...", False)

  End Sub

  Private Sub ButtonDiscard_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDiscard.Click

    ActiveControl = PictureBoxDummy

    m_parent.SetWaitDisplay(True, "discarding changes", False)

    ' When no edits are pending, the user is asked to confirm. Cancel leaves with the wait display
    ' cleared, and OK runs the discard anyway.
    If Not m_parent.Editor.SectionManager.SectionModified Then
      If ShowMessageOkCancelQuestion("No edits detected, " & _
                           "do you want to run the discard procedure?", m_parent) = MsgBoxResult.Cancel Then
        m_parent.SetWaitDisplay(False, "...", False)
        Exit Sub
      End If
    End If

    ' Clears the edits on the current section's surfaces, with an empty string and both flags set
    ' to False.
    m_parent.Editor.SectionManager.CleanCurrentSectionSurfaces("", False, False)

    m_parent.Editor.Document.SendCommand("_regen ")
    m_parent.SetWaitDisplay(False, "...", False)

  End Sub

  Private Sub ButtonApply_Click(sender As System.Object, e As System.EventArgs) Handles ButtonApply.Click

    ActiveControl = PictureBoxDummy

    m_parent.SetWaitDisplay(True, "applying changes", False)

    If Not m_parent.Editor.SectionManager.SectionModified Then
      If ShowMessageOkCancelQuestion("No edits detected, " & _
                           "do you want to run the apply edits procedure?", m_parent) = MsgBoxResult.Cancel Then
        m_parent.SetWaitDisplay(False, "...", False)
        Exit Sub
      End If
    End If


    ' Edits are applied only after ValidateChildren passes, and both branches clear the wait
    ' display.
    If ValidateChildren() Then

      Dim ApplyEdits As OperationApplyEditsInSection
      ApplyEdits = m_parent.Editor.OperationManager.CreateOperation(OperationId.ApplyEditsInSection)

      m_parent.Editor.OperationManager.PerformOperation(ApplyEdits)

      m_parent.Editor.Document.SendCommand("_regen ")

      m_parent.SetWaitDisplay(False, "...", False)

    Else
      m_parent.SetWaitDisplay(False, "...", False)
    End If


  End Sub


  Private Sub ButtonTabularEditor_Click(sender As System.Object, e As System.EventArgs) Handles ButtonTabularEditor.Click

    ActiveControl = PictureBoxDummy

    Dim alignId As ObjectId
    Dim selectedPolylineId As ObjectId
    Dim sampleLineId As ObjectId
    Dim selectedPolyline As Polyline
    Dim layerName As String
    Dim sectionViewId As ObjectId


    ' Validate an XRecord exists
    selectedPolyline = m_parent.GetSelectedPolyline(True, selectedPolylineId)
    If selectedPolyline Is Nothing Then Exit Sub

    layerName = ""
    ' The polyline's layer must map to a section-based surface name, otherwise it is not treated
    ' as a breakline.
    If Not UtilitySectionSurface.GetSectionBasedSurfaceName(selectedPolyline.Layer, layerName) Then
      ShowMessageOkStop("This polyline is not a valid breakline at this station, layer not recognized.")
      Exit Sub
    End If

    ' The XRecord supplies the section view, alignment and sample line ids that the tabular editor
    ' needs.
    If Not m_parent.Editor.SectionManager.GetEditXRecord(selectedPolyline, _
                                                         sectionViewId, _
                                                         alignId, _
                                                         sampleLineId) Then
      ShowMessageOkStop("This polyline is not a valid breakline at this station, no xrecord data found.")
      Exit Sub
    End If


    m_parent.SetWaitDisplay(True, "loading tabular editor", False)

    ' Show window
    Dim choiceForm As New ControlEditInSection_TabularEditor

    choiceForm.SectionViewID = sectionViewId
    choiceForm.AlignmentID = alignId
    choiceForm.SampleLineID = sampleLineId
    choiceForm.PolyLineID = selectedPolylineId

    choiceForm.Editor = m_parent.Editor

    ' ValidateObjects checks the ids handed over above. On failure the form is disposed and the
    ' user is told that the dictionary key was missing.
    If choiceForm.ValidateObjects() Then
      m_parent.Visible = False
      ' Parent.Parent.Parent means the control must be nested three containers deep. The editor
      ' takes that container's size and uses it as its owner.
      choiceForm.Size = Parent.Parent.Parent.Size

      choiceForm.SetDataGrid()

      ' Show with an owner is modeless, so this handler returns at once while the edit form stays
      ' hidden.
      choiceForm.Show(Parent.Parent.Parent)
    Else
      choiceForm.Dispose()
      m_parent.SetWaitDisplay(False, "...", False)
      ShowMessageOkStop("This polyline is not a valid breakline at this station, dictionary key not found.")
    End If

  End Sub

  Private Sub ButtonAny_Click(sender As System.Object, e As System.EventArgs) Handles ButtonAny.Click

    ActiveControl = PictureBoxDummy

    ' Normal help popup
    Dim buttonId As Integer
    ' A new ToolTip is created on every click, and it is set up as an info balloon with no delays
    ' or animation.
    Dim toolTip As New ToolTip
    Dim toolTipText As String = "  Temporary polylines, representing all section-based surfaces, have been created on  "
    toolTipText = toolTipText & vbLf & "  the current section view.  These plines may be directly edited on screen.  Allowed  "
    toolTipText = toolTipText & vbLf & "  changes include deleting polylines, or adding/deleting or moving polyline vertices.  "
    toolTipText = toolTipText & vbLf & vbLf & "  Click the 'Apply Changes' button to update the section-based surfaces when done.  "
    Dim toolTipTitle As String = "  Modify any Surface"

    ' Set up the ToolTip.
    toolTip.ToolTipTitle = toolTipTitle
    toolTip.IsBalloon = True
    toolTip.ToolTipIcon = ToolTipIcon.Info
    toolTip.BackColor = Color.FromArgb(192, 255, 192)
    toolTip.AutoPopDelay = 10000
    toolTip.UseAnimation = False
    toolTip.UseFading = False
    toolTip.ReshowDelay = 0
    toolTip.InitialDelay = 0

    ' Show help popup
    buttonId = ButtonAny.Width - CInt(ButtonAny.Height * 0.5)
    toolTip.Show(toolTipText, ButtonAny, buttonId, -CInt(ButtonAny.Height * 4.5), 20000)

  End Sub

#End Region


End Class
