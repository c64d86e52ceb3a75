' Runs open-surface detection on the surface chosen in the parent form's source combo box. It is a
' page hosted in the section-surface editing form, and it caches that form on load; until then,
' enabling updates are skipped. The detect button is enabled only while a surface is selected. A
' click validates the input, then creates the detection operation through the editor's operation
' manager and performs it only if initialization succeeds.
Imports Autodesk.AutoCAD.ApplicationServices

Public Class ControlDetectOpenSurfaces

    '-----------------------------------------------------------------------------
    Friend m_parent As FormEditSectionSurfaces = Nothing

    '-----------------------------------------------------------------------------
    Private Sub ControlDetectOpenSurfaces_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.DesignMode Then
            Return
        End If

        ' The cached parent supplies the combo box and the editor used by the enabling, validation
        ' and click handlers.
        m_parent = CType(Me.ParentForm, FormEditSectionSurfaces)

    End Sub

    '-----------------------------------------------------------------------------
    Friend Sub InitializeChildren()
        EnableChildren()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub EnableDetectOptionControls()
        ' SelectedIndex is -1 when nothing is selected, so the button stays disabled until a
        ' surface is picked.
        Dim bEnable As Boolean = m_parent.cbSourceSurface.SelectedIndex >= 0
        Me.ButtonDetect.Enabled = bEnable
    End Sub

    '-----------------------------------------------------------------------------
    Friend Sub EnableChildren()
        ' Don't perform any updates until the controls have been initialized
        ' otherwise we may reset valid values back to defaults.
        If m_parent Is Nothing Then
            Return
        End If

        EnableDetectOptionControls()
    End Sub

    '-----------------------------------------------------------------------------
    Private Function ValidateDetectOptionControls(ByVal comboBoxSourceSurface As ComboBox) As Boolean
        If Not m_parent.ValidateComboBox(comboBoxSourceSurface, "No original ground surface selected, please select an original ground surface.") Then
            Return False
        End If
        Return True
    End Function

    '-----------------------------------------------------------------------------
    Public Overrides Function ValidateChildren() As Boolean
        ' The parent form is checked first, then this control's own children, then the surface
        ' selection, and the first failure stops the rest.
        If Not m_parent.ValidateChildren() Then
            Return False
        End If

        If Not MyBase.ValidateChildren() Then
            Return False
        End If

        If Not ValidateDetectOptionControls(m_parent.cbSourceSurface) Then
            Return False
        End If

        Return True
    End Function

    '-----------------------------------------------------------------------------
    Private Sub ButtonDetect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDetect.Click
        ' Verify the page is valid before detecting open surface
        If Not Me.ValidateChildren Then
            Return
        End If

        ' Disabling the button keeps the detection from being started again while it runs.
        Me.ButtonDetect.Enabled = False

        Dim osmgr As ManagerOperation = m_parent.Editor.OperationManager

        ' Detect open surfaces
        Dim strSelectedSurface As String = m_parent.cbSourceSurface.Text
        Dim operDetectOpen As OperationDetectOpenSurfaces = CType(osmgr.CreateOperation(OperationId.DetectOpenSurfaces), OperationDetectOpenSurfaces)

        ' If Initialize rejects the surface name, nothing is performed and the button is simply
        ' re-enabled.
        If operDetectOpen.Initialize(strSelectedSurface) Then
            osmgr.PerformOperation(operDetectOpen)
        End If

        Me.ButtonDetect.Enabled = True
    End Sub

End Class
