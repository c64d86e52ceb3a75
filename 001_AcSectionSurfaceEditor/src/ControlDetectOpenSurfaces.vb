''' <summary>
''' A <c>UserControl</c> used to control operations that detect where surfaces have open gaps (intersect with section lines where they have no points) and add points to them at those locations.
''' </summary>
''' <remarks>
''' This control is used in the <see cref="FormEditSectionSurfaces"/>, positioned in a Panel
''' juxtaposed to the tree view.
''' </remarks>
''' <seealso cref="ControlTreeViewSelect"/>
''' <seealso cref="ControlSelectSectionView"/>
''' <seealso cref="ControlEditTool"/>
''' <seealso cref="ControlOptionsTreeView"/>
''' <seealso cref="ControlOffsets"/>
''' <seealso cref="ControlExtendSourceData"/>
Public Class ControlDetectOpenSurfaces

    ''' <summary>
    ''' Object to interact with to create and perform operations.
    ''' </summary>
    ''' <remarks>
    ''' Set when this control is loaded, from its parent form.
    ''' </remarks>
    Friend m_parent As FormEditSectionSurfaces = Nothing

    Private Sub ControlDetectOpenSurfaces_Load( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                    Handles Me.Load
        ' In the designer there is no editing form to cast to, so Load stops here and m_parent
        ' stays Nothing.
        If Me.DesignMode Then
            Return
        End If

        ' Throws InvalidCastException if the control is hosted on any other form type, and gives
        ' Nothing when there is no parent form. The handlers below, except EnableChildren, assume
        ' it is set.
        Me.m_parent = CType(Me.ParentForm, FormEditSectionSurfaces)
    End Sub

    ''' <summary>
    ''' Initialize the control to show the current editing status.
    ''' </summary>
    ''' <remarks>
    ''' This is called by <c>FormEditSectionSurfaces.PerformInitialize</c>.
    ''' First some combo boxes are loaded with the name of surfaces in the drawing
    ''' using <c>FormEditSectionSurfaces.LoadSurfaceComboBoxes</c> and then an enable function
    ''' examine the data populating the combo boxes and enable sub-controls accordingly.  
    ''' </remarks>
    Friend Sub InitializeChildren()
        Me.m_parent.LoadSurfaceComboBoxes(New ComboBox() {Me.ComboBoxSourceSurface}, New Integer() {0})
        EnableChildren()
    End Sub

    Private Sub EnableDetectOptionControls()
        Dim nameComboSelected As Boolean
        ' SelectedIndex is -1 when the list is empty or nothing is picked. Detect stays disabled
        ' until a surface is chosen.
        nameComboSelected = (Me.ComboBoxSourceSurface.SelectedIndex >= 0)
        Me.ButtonDetect.Enabled = nameComboSelected
    End Sub

    ''' <summary>
    ''' Use the current editing status and program options to determine enabling of sub-controls.
    ''' </summary>
    ''' <remarks>
    ''' Called by <c>FormEditSectionSurfaces.PerformInitialize</c> at initialization, 
    ''' by combo box changed event handlers and after every operation in <c>FormEditSectionSurfaces.PerformOperation</c>.
    ''' Call <c>EnableDetectOptionControls</c> after verifying the control has a parent form.
    ''' </remarks>
    Friend Sub EnableChildren()
        ' m_parent is Nothing in design mode or before Load has run, so enabling is skipped then.
        If Not Me.m_parent Is Nothing Then
            EnableDetectOptionControls()
        End If
    End Sub

    Private Function ValidateDetectOptionControls(ByVal comboBoxSourceSurface As ComboBox) As Boolean
        If Not Me.m_parent.ValidateComboBox( _
                    comboBoxSourceSurface, _
                    "No original ground surface selected", _
                    "Please select an original ground surface.") Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' To be called externally before any operation picks are made.
    ''' All input is validated.
    ''' </summary>
    ''' <returns><c>True</c> if all valid or <c>False</c> if any is not valid.</returns>
    ''' <remarks>
    ''' This is called before opening an operation form, before picking points in a drawing
    ''' or processing data.
    ''' <para/>
    ''' The parent form is checked first then any child controls and any other data on the form.
    ''' In this case all the combo boxes are checked to determine if the text in the combo box
    ''' is a valid surface name in the drawing.
    ''' </remarks>
    Public Overrides Function ValidateChildren() As Boolean
        ' first call parent form validation method
        If Not Me.m_parent.ValidateChildren() Then
            ' Validation stops at the first failure: the parent form first, then the child
            ' controls, then the combo box.
            Return False
        End If

        If Not MyBase.ValidateChildren() Then
            Return False
        End If

        ' The surface check runs last, so its messages appear only when everything else is valid.
        If Not ValidateDetectOptionControls(Me.ComboBoxSourceSurface) Then
            Return False
        End If

        Return True
    End Function

    Private Sub ComboBoxSourceSurface_SelectedIndexChanged( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                    Handles ComboBoxSourceSurface.SelectedIndexChanged
        EnableChildren()
    End Sub

    Private Sub ButtonSourceSurface_Click( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                    Handles ButtonSourceSurface.Click
        Me.m_parent.SelectSurfaceName(True, Me.ComboBoxSourceSurface)
    End Sub

    Private Sub TreeViewSurfaceNames_AfterSelect( _
                    ByVal sender As Object, _
                    ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                    Handles TreeViewSurfaceNames.AfterSelect

    End Sub

    Private Sub ButtonDetect_Click( _
                    ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) _
                    Handles ButtonDetect.Click
        If Not ValidateChildren() Then
            Return
        End If

        ' Disabled while the operation runs so a second click cannot start another one. It is
        ' re-enabled whether or not Initialize succeeds.
        Me.ButtonDetect.Enabled = False

        Dim detectOperation As OperationDetectOpenSurfaces
        Dim sourceSurfaceName As String

        ' The combo box is a DropDownList, so Text is always the selected item's text and never
        ' free input.
        sourceSurfaceName = Me.ComboBoxSourceSurface.Text
        detectOperation = CType(Me.m_parent.Editor.OperationManager.CreateOperation(OperationId.DetectOpenSurfaces), OperationDetectOpenSurfaces)

        ' If Initialize returns False, the operation is never performed.
        If detectOperation.Initialize(sourceSurfaceName) Then
            Me.m_parent.Editor.OperationManager.PerformOperation(detectOperation)
        End If

        Me.ButtonDetect.Enabled = True
    End Sub

    ''' <summary>
    ''' Updates the surface combo boxes when a surface name is changed.
    ''' </summary>
    ''' <remarks>
    ''' After editing a surface name, the surface name combo boxes need to be updated.
    ''' The combo boxes in each surface editor require different logic as to which surface is
    ''' selected currently.
    ''' </remarks>
    Public Sub UpdateSurfaceComboBoxes()

        ' The current index is passed back, so after the reload the selection is kept by position,
        ' not by name.
        Me.m_parent.LoadSurfaceComboBoxes( _
            New ComboBox() {Me.ComboBoxSourceSurface}, _
            New Integer() {Me.ComboBoxSourceSurface.SelectedIndex})

    End Sub

End Class
