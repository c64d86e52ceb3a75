' Runs the section-surface editing window. The user picks an alignment and a station, the drawing
' zooms to that station's section view, and one of six operation tabs works on the section-based
' surfaces shown there. The alignment and station choices flow through the combo-box handlers into
' the editor's SectionManager.CurrentSectionSurfaceInfo, which the tab controls then read. The
' tabs call back into this form for shared combo loading, validation and polyline picking.
' Closing, switching tabs, import and export all pass through CanContinueToExitEditing first, so
' pending section edits are resolved before any of them proceeds. The Editor property must be set
' before the form loads, because loading reads the editor's alignments and the setter wires every
' tab control back to this form.
Option Strict Off
Option Explicit On
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.IO
Imports System.Threading
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Internal

Partial Public Class FormEditSectionSurfaces

#Region "Module variables"

    ''' <summary>
    ''' The values must follow the order of the tab pages, because IsTabPageSelected compares them
    ''' directly with TabControlOperations.SelectedIndex. Detect is 0, Edit 1, Trim 2, Extend 3,
    ''' Copy 4 and Merge 5. CopySurface is an alias of Copy, so both names test for index 4.
    ''' </summary>
    Public Enum OperationTabIndex As Integer
        Detect = 0
        Edit
        Trim
        Extend
        Copy
        Merge
        CopySurface = Copy
    End Enum

    Private m_editor As Editor = Nothing
    Private m_docName As String = String.Empty

    ''' <summary>
    ''' Set only while TabControlOperations_SelectedIndexChanged forces the selection back to the
    ''' Edit tab, so the nested SelectedIndexChanged event returns at once instead of prompting
    ''' again.
    ''' </summary>
    Private m_preventRecursion As Boolean = False
    ''' <summary>
    ''' True only for the duration of ForceToClose. CanContinueToExitEditing reads it to remove the
    ''' Cancel choice, so a forced close cannot be refused.
    ''' </summary>
    Private m_documentToBeClosed As Boolean = False
    ''' <summary>
    ''' These hold the last alignment and station indices the handlers acted on. They start at -1 so
    ''' the first real selection always differs. A repeated event for the same index is then
    ''' ignored.
    ''' </summary>
    Private m_currAlignmentIndex As Integer = -1
    Private m_currStationIndex As Integer = -1

    'values to save and restore
    Private m_currentCVPORT As Object = Nothing
    ''' <summary>
    ''' The CVPORT value (m_currentCVPORT) and m_saveUCS are captured together at the first station
    ''' change and written back when the form closes. Until then m_saveUCS keeps its default value,
    ''' and SetSectionViewUCS tests for that default to do nothing.
    ''' </summary>
    Private m_saveUCS As Matrix3d = Nothing
    ''' <summary>
    ''' Mirrors the UCS toolstrip toggle. When it is True, SetSectionViewUCS moves the UCS origin to
    ''' the current section view; when it is False, it restores m_saveUCS.
    ''' </summary>
    Private m_bUseSectionViewUCS As Boolean = False

    'tabs

    Friend WithEvents ControlDetectOpenSurfaces As ControlDetectOpenSurfaces
    ''' <summary>
    ''' The tab controls are created in initializeControls rather than by the designer. WithEvents
    ''' lets handlers bind to them once they are assigned.
    ''' </summary>
    Friend WithEvents ControlEditInSection As ControlEditInSection
    Friend WithEvents ControlBatchTrimAcrossSections As ControlBatchTrimAcrossSections
    Friend WithEvents ControlBatchExtendAcrossSections As ControlBatchExtendAcrossSections
    Friend WithEvents ControlBatchMergeAcrossSections As ControlBatchMergeAcrossSections
    Friend WithEvents ControlCopySurface As ControlCopySurface

    ''' <summary>
    ''' Delay between steps of the preview loops, in seconds, rounded to one decimal. It is kept in
    ''' step with the m_tbPause text box.
    ''' </summary>
    Private m_dPreviewSeconds As Double = 0.0
    ''' <summary>
    ''' Created in the Load handler and reused by both preview loops, which reset its caption, range
    ''' and value on each run.
    ''' </summary>
    Dim m_dlgProgress As ProgressDlg = Nothing

#End Region

#Region "Initialize controls"

    ''' <summary>
    ''' The tab controls are built and docked only after InitializeComponent, because the tab pages
    ''' they are added to exist only from that point.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        initializeControls()
    End Sub

    ''' <summary>
    ''' Creates one control for each operation and docks it to fill its tab page, so the fixed sizes
    ''' set here apply only until docking takes effect. The Merge control goes on its own tab page
    ''' even though it is created before the Copy control. Nothing else runs here, so the controls
    ''' stay unconnected to the form until the Editor property is set.
    ''' </summary>
    Public Sub initializeControls()

        Me.ControlDetectOpenSurfaces = New ControlDetectOpenSurfaces
        Me.ControlEditInSection = New ControlEditInSection
        Me.ControlBatchTrimAcrossSections = New ControlBatchTrimAcrossSections
        Me.ControlBatchExtendAcrossSections = New ControlBatchExtendAcrossSections
        Me.ControlBatchMergeAcrossSections = New ControlBatchMergeAcrossSections
        Me.ControlCopySurface = New ControlCopySurface

        TabPageDetectOpenSurfaces.Controls.Add(Me.ControlDetectOpenSurfaces)
        Me.ControlDetectOpenSurfaces.Location = New System.Drawing.Point(0, 0)
        Me.ControlDetectOpenSurfaces.Name = "ControlDetectOpenSurfaces"
        Me.ControlDetectOpenSurfaces.Size = New System.Drawing.Size(382, 368)
        Me.ControlDetectOpenSurfaces.TabIndex = 0
        Me.ControlDetectOpenSurfaces.Dock = DockStyle.Fill

        TabPageEditInSection.Controls.Add(Me.ControlEditInSection)
        Me.ControlEditInSection.Location = New System.Drawing.Point(0, 0)
        Me.ControlEditInSection.Name = "ControlEditInSection"
        Me.ControlEditInSection.Size = New System.Drawing.Size(382, 368)
        Me.ControlEditInSection.TabIndex = 0
        Me.ControlEditInSection.Dock = DockStyle.Fill

        TabPageBatchTrimAcrossSections.Controls.Add(Me.ControlBatchTrimAcrossSections)
        Me.ControlBatchTrimAcrossSections.Location = New System.Drawing.Point(0, 0)
        Me.ControlBatchTrimAcrossSections.Name = "ControlBatchTrimAcrossSections"
        Me.ControlBatchTrimAcrossSections.Size = New System.Drawing.Size(382, 368)
        Me.ControlBatchTrimAcrossSections.TabIndex = 0
        Me.ControlBatchTrimAcrossSections.Dock = DockStyle.Fill

        TabPageBatchExtendAcrossSections.Controls.Add(Me.ControlBatchExtendAcrossSections)
        ' Only the Extend control scrolls and sizes itself automatically. Its slightly taller size
        ' suggests more content than the other tabs.
        Me.ControlBatchExtendAcrossSections.AutoScroll = True
        Me.ControlBatchExtendAcrossSections.AutoSize = True
        Me.ControlBatchExtendAcrossSections.Location = New System.Drawing.Point(0, 0)
        Me.ControlBatchExtendAcrossSections.Name = "ControlBatchExtendAcrossSections"
        Me.ControlBatchExtendAcrossSections.Size = New System.Drawing.Size(382, 371)
        Me.ControlBatchExtendAcrossSections.TabIndex = 0
        Me.ControlBatchExtendAcrossSections.Dock = DockStyle.Fill

        TabPageCopySurface.Controls.Add(Me.ControlCopySurface)
        Me.ControlCopySurface.Location = New System.Drawing.Point(0, 0)
        Me.ControlCopySurface.Name = "ControlCopySurface"
        Me.ControlCopySurface.Size = New System.Drawing.Size(382, 368)
        Me.ControlCopySurface.TabIndex = 0
        Me.ControlCopySurface.Dock = DockStyle.Fill

        TabPageBatchMergeAcrossSections.Controls.Add(Me.ControlBatchMergeAcrossSections)
        Me.ControlBatchMergeAcrossSections.Location = New System.Drawing.Point(0, 0)
        Me.ControlBatchMergeAcrossSections.Name = "ControlBatchMergeAcrossSections"
        Me.ControlBatchMergeAcrossSections.Size = New System.Drawing.Size(382, 368)
        Me.ControlBatchMergeAcrossSections.TabIndex = 0
        Me.ControlBatchMergeAcrossSections.Dock = DockStyle.Fill

    End Sub

    ''' <summary>
    ''' The setter ignores Nothing. Only the first assignment made before the window handle exists
    ''' wires the tab controls back to this form. After that, a new value just replaces m_editor.
    ''' </summary>
    Public Property Editor() As Editor
        Get
            Return m_editor
        End Get
        Set(ByVal value As Editor)
            If value IsNot Nothing Then
                m_editor = value
                ' Reading Me.Handle forces the window handle to be created, so IsHandleCreated
                ' becomes True. The parent wiring therefore runs at most once.
                If Not Me.IsHandleCreated Then
                    Dim formHandle As IntPtr = Me.Handle
                    Me.ControlDetectOpenSurfaces.m_parent = Me
                    Me.ControlEditInSection.m_parent = Me
                    Me.ControlBatchTrimAcrossSections.m_parent = Me
                    Me.ControlBatchExtendAcrossSections.m_parent = Me
                    Me.ControlCopySurface.m_parent = Me
                    Me.ControlBatchMergeAcrossSections.m_parent = Me
                End If
            End If
        End Set
    End Property
#End Region

#Region "Form events"

    Private Sub FormEditSectionSurfaces_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Assigning the text raises m_tbPause_TextChanged, which already parses it. The next line
        ' sets the same one-second value directly, so the field is correct even if that event is
        ' not handled.
        m_tbPause.Text = "1.0"
        m_dPreviewSeconds = Math.Round(Convert.ToDouble(m_tbPause.Text), 1)
        InitializeChildren()
        'set progress bar

        m_dlgProgress = New ProgressDlg
        ' The progress dialog is parented to this form and set up with a zero range. Each preview
        ' run widens the range to match the station count.
        m_dlgProgress.setParent(Me)
        m_dlgProgress.showCancel(True)
        m_dlgProgress.setProgressType(0)
        m_dlgProgress.setMin(0)
        m_dlgProgress.setMax(0)

    End Sub

    ''' <summary>
    ''' Only user-initiated closes ask about pending section edits. Other close reasons skip the
    ''' prompt and go straight to restoring the view. When the close goes ahead, the saved viewport
    ''' and UCS are restored and Application.Exit ends the message loop.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Cancelling the dialog in CanContinueToExitEditing keeps the form open. Choosing Yes
            ' or No lets it close.
            e.Cancel = Not CanContinueToExitEditing()
        End If

        If Not e.Cancel Then
            'reset the CVPORT and the UCS back to what they were before launching this form
            Try
                ' A failure to restore the viewport or UCS is swallowed so that it cannot block
                ' the close.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CVPORT", m_currentCVPORT)
                Main.DocumentEditor.CurrentUserCoordinateSystem = m_saveUCS
            Catch ex As Autodesk.AutoCAD.Runtime.Exception

            End Try
            Application.Exit()
        End If
    End Sub

    Private Sub FormEditSectionSurfaces_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The title is refreshed only when the form gains focus and the editor's document name has
        ' changed since last time. The title is formed as editor name, " - ", document name.
        If ContainsFocus AndAlso m_docName <> m_editor.Document.Name Then
            m_docName = m_editor.Document.Name
            Me.Text = Editor.Name + " - " + m_docName
        End If
    End Sub

#End Region

#Region "Enable/Disable controls"
    ''' <summary>
    ''' Loading the alignment list selects the first alignment. That raises
    ''' ComboBoxAlignment_SelectedIndexChanged, which fills the station list and so triggers the
    ''' first zoom to a section view.
    ''' </summary>
    Private Sub InitializeChildren()
        LoadComboBoxAlignment(ComboBoxAlignment)

        ControlDetectOpenSurfaces.InitializeChildren()

        EnableChildren(True)
    End Sub

    ''' <summary>
    ''' Shared by the batch tabs so they all apply the same rules to their Apply-to option group.
    ''' </summary>
    Friend Sub EnableApplyOptionControls(ByVal enabled As Boolean, ByVal groupBoxApplyOption As GroupBox, ByVal radioButtonCurrentStation As RadioButton, ByVal radioButtonEndStation As RadioButton, ByVal radioButtonAllStations As RadioButton, ByVal comboBoxEndStation As ComboBox, ByVal currStationIsLastOne As Boolean)

        groupBoxApplyOption.Enabled = enabled
        radioButtonCurrentStation.Enabled = enabled
        radioButtonAllStations.Enabled = enabled

        ' The end-station option makes no sense at the last station, because there is no later
        ' station to end at. The end-station combo is usable only while that option is both
        ' enabled and checked.
        radioButtonEndStation.Enabled = enabled AndAlso Not currStationIsLastOne
        comboBoxEndStation.Enabled = radioButtonEndStation.Enabled AndAlso radioButtonEndStation.Checked

    End Sub
    ''' <summary>
    ''' Turns the form's own controls on or off as a group. On enable, it also hands off to the
    ''' active tab's control so that tab can set its own sub-controls. Disabling does not reach into
    ''' the tabs; the TabControl itself is disabled instead.
    ''' </summary>
    Private Sub EnableChildren(ByVal enabled As Boolean)
        'enable controls in this form
        ControlBox = enabled
        LabelAlignment.Enabled = enabled
        ComboBoxAlignment.Enabled = enabled
        LabelStation.Enabled = enabled
        ComboBoxStation.Enabled = enabled

        'enable tab control and operation tabs based on active tab selected
        TabControlOperations.Enabled = enabled

        ButtonClose.Enabled = enabled

        If enabled Then

            'the tab for an operation makes the edits in the section. The other tabs make aggregate edits through interface methods

            If IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Detect) Then
                ControlDetectOpenSurfaces.EnableChildren()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Edit) Then
                ControlEditInSection.EnableChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.Trim) Then
                ControlBatchTrimAcrossSections.EnableChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.Extend) Then
                ControlBatchExtendAcrossSections.EnableChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.Merge) Then
                ControlBatchMergeAcrossSections.EnableChildren()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.CopySurface) Then
                ControlCopySurface.EnableChildren()
            End If
        End If
    End Sub
#End Region

#Region "Validate child form inputs"
    ''' <summary>
    ''' The flag is set before Close so that the edit prompt offers no Cancel. It is cleared after
    ''' Close returns, in case the form stays alive.
    ''' </summary>
    Friend Sub ForceToClose()
        m_documentToBeClosed = True
        Me.Close()
        m_documentToBeClosed = False
    End Sub
    ''' <summary>
    ''' The station combo is checked only when the end-station option is chosen. With the other
    ''' options the check passes without looking at it.
    ''' </summary>
    Friend Function ValidateApplyOptionControls(ByVal radioButtonEndStation As RadioButton, ByVal comboBoxStation As ComboBox) As Boolean
        If radioButtonEndStation.Checked Then
            If Not ValidateComboBox(comboBoxStation, "No station selected", "Please select a station.") Then
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' The base validation runs first, then the alignment and then the station combo. Each check
    ''' stops at its first failure after showing a message and focusing the offending combo.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        If MyBase.ValidateChildren = False Then
            Return False
        End If

        If Not ValidateComboBox(ComboBoxAlignment, "No alignment selected", "Please select an alignment.") Then
            Return False
        End If

        If Not ValidateComboBox(ComboBoxStation, "No station selected", "Please select a station.") Then
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Manage single selected polyline"
    ''' <summary>
    ''' Relies on OperationTabIndex matching the tab page order.
    ''' </summary>
    Public Function IsTabPageSelected(ByVal opTabIndex As OperationTabIndex) As Boolean
        Return TabControlOperations.SelectedIndex = opTabIndex
    End Function

    ''' <summary>
    ''' The PolylineManager returns how many objects are selected and hands back the polyline
    ''' through its ByRef argument. There is one error message each for none selected, several
    ''' selected, and one selected that is not a section polyline. The polyline is returned as the
    ''' manager set it, so callers should check it for Nothing.
    ''' </summary>
    Friend Function GetSelectedPolyline() As Polyline
        Dim polyline As Polyline = Nothing
        Dim count As Integer = m_editor.PolylineManager.GetSelectedPolyline(polyline)

        If 0 = count Then
            MessageBox.Show("No polyline selected. Please select a polyline.", Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf 1 < count Then
            MessageBox.Show("More than one objects selected. Please select only one polyline.", Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf 1 = count AndAlso polyline Is Nothing Then
            MessageBox.Show("The selected object is not a section polyline. Please select a section polyline.", Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        Return polyline
    End Function

    ''' <summary>
    ''' Loops until a surface name is confirmed, the user gives up, or nothing is picked. It returns
    ''' the surface name, or an empty string, and the picked entity through selectedPolyline. A
    ''' lightweight polyline is resolved by its layer name. A section object is resolved by its
    ''' surface, but only when the SectionManager reports it as surface-based.
    ''' </summary>
    Private Function GetSelectedPolyline(ByVal selectBreakline As Boolean, ByRef selectedPolyline As AcadEntity) As String
        Dim result As String = String.Empty
        Dim bDone As Boolean = False
        ' The loop repeats when the user answers No to the confirmation, or when the picked object
        ' is not a section polyline. Both cases lead to a fresh pick.
        While (bDone = False)

            Dim polylineCount As Integer = m_editor.PolylineManager.GetSelectedPolyline(selectBreakline, selectedPolyline)
            result = String.Empty
            If polylineCount = 1 Then
                If Not selectedPolyline Is Nothing Then
                    If TypeOf selectedPolyline Is AcadLWPolyline Then
                        Dim layer As String = (CType(selectedPolyline, AcadLWPolyline)).Layer
                        UtilitySectionSurface.GetSectionBasedSurfaceName(layer, result)
                    ElseIf TypeOf selectedPolyline Is Autodesk.AECC.Interop.Land.AeccSection Then

                        Dim section As Autodesk.AECC.Interop.Land.AeccSection = CType(selectedPolyline, Autodesk.AECC.Interop.Land.AeccSection)
                        If (m_editor.SectionManager.IsSectionSurfaceBased(section)) Then
                            result = (CType(section.Surface, AeccSurface)).Name
                        End If

                    End If
                End If

                ' The name must pass IsSectionBasedSurfaceName before confirmation is offered. An
                ' empty result, from an unrecognised entity type, falls to the error branch.
                If UtilitySectionSurface.IsSectionBasedSurfaceName(result) Then
                    Dim dr As DialogResult
                    Dim dlg As New DialogConfirmAction()
                    dlg.ActionId = ActionId.PolylineHasBeenSelected
                    dlg.Message = "Select '" & result & "' ?"
                    dr = dlg.ShowDialog(Me)
                    If (dr = System.Windows.Forms.DialogResult.Yes) Then
                        'ok, selected a valid surface name
                        bDone = True
                    Else
                        ' No means pick again. Cancel or closing the dialog ends the loop with an
                        ' empty result, so the caller leaves its combo unchanged.
                        If (dr = System.Windows.Forms.DialogResult.No) Then
                            bDone = False
                        Else
                            'Cancel or Close
                            result = String.Empty
                            bDone = True

                        End If
                    End If
                Else
                    ' bDone stays False here, so after the message the user is asked to pick
                    ' again.
                    MessageBox.Show("The selected object is not a section polyline. Please select a section polyline.", Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    result = String.Empty
                End If
            Else
                ' Any count other than one ends the loop with an empty result, including several
                ' objects selected, even though the message says none was selected.
                MessageBox.Show("No object selected.", Editor.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                bDone = True

            End If

        End While
        Return result
    End Function
#End Region

#Region "Select station name"

    '/ <summary>
    '/ select an existing section-based surface name and set it in the surface combo box
    '/ </summary>

    Friend Sub SelectSurfaceName(ByVal selectBreakline As Boolean, ByVal comboBoxSurface As ComboBox)
        ' The form is disabled while the user picks in the drawing, so its controls cannot be used
        ' mid-pick. Focus moves to the drawing view so the pick can start there.
        EnableChildren(False)

        Try
            Utils.SetFocusToDwgView()

            Dim entity As AcadEntity = Nothing
            ' Only a confirmed section-based surface name reaches the combo box. An empty string
            ' from a cancelled pick fails the check and leaves the combo as it was.
            Dim entityName As String = GetSelectedPolyline(selectBreakline, entity)
            If UtilitySectionSurface.IsSectionBasedSurfaceName(entityName) Then

                If entityName <> comboBoxSurface.Text Then
                    comboBoxSurface.Text = entityName
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' AutoCAD runtime errors during picking are logged through the editor's event logger
            ' rather than shown. The form is re-enabled afterwards.
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "FormEditSectionSurfaces.SelectSurfaceName", ex.Message)
        End Try

        EnableChildren(True)
    End Sub
#End Region

#Region "Check if current surface has been modified"
    ''' <summary>
    ''' Returns False only when there are pending section edits and the user cancels. Yes rebuilds
    ''' the current section's surfaces from the edits, and No discards them. On any True result, the
    ''' current section surfaces are cleaned. Callers can therefore switch station, tab or file
    ''' knowing no edit state is left over.
    ''' </summary>
    Public Function CanContinueToExitEditing() As Boolean
        Dim res As Boolean = True
        If m_editor.SectionManager.SectionModified Then
            Dim dr As DialogResult
            Dim dlg As New DialogConfirmAction()
            ' During ForceToClose the dialog offers no Cancel, so the user must either keep or
            ' discard the edits.
            dlg.CancelAllowed = Not m_documentToBeClosed
            dr = dlg.ShowDialog(Me)
            If (dr = System.Windows.Forms.DialogResult.Yes) Then
                m_editor.SectionManager.RebuildCurrentSectionSurfaces()
                res = True
            ElseIf (dr = System.Windows.Forms.DialogResult.No) Then
                res = True
            Else
                res = False
            End If

        End If

        If res Then
            m_editor.SectionManager.CleanCurrentSectionSurfaces()
        End If

        Return res
    End Function
#End Region

#Region "Select alignment and load stations for the selected alignment"
    ''' <summary>
    ''' Ignores repeat events for the index already handled. A new alignment resets the current
    ''' section info with no sample line, then refills the station list for that alignment.
    ''' Selecting a station there drives the station handler.
    ''' </summary>
    Private Sub ComboBoxAlignment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxAlignment.SelectedIndexChanged
        If m_currAlignmentIndex = ComboBoxAlignment.SelectedIndex Then
            Exit Sub
        End If

        m_currAlignmentIndex = ComboBoxAlignment.SelectedIndex
        If m_currAlignmentIndex >= 0 Then

            Dim alignment As AeccAlignment = m_editor.GetAlignment(ComboBoxAlignment.Text)
            m_editor.SectionManager.CurrentSectionSurfaceInfo.Initialize(alignment, Nothing)
            LoadComboBoxStation(ComboBoxStation)
        End If


    End Sub
    ''' <summary>
    ''' Maps the selected station to the sample line at the same index. This assumes the main
    ''' station combo was loaded from index 0 onward. The handler then records that sample line,
    ''' zooms the view to its section view, applies the UCS choice and refreshes whichever tab is
    ''' active.
    ''' </summary>
    Private Sub ComboBoxStation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxStation.SelectedIndexChanged

        If m_currStationIndex = ComboBoxStation.SelectedIndex Then
            Exit Sub
        End If

        m_currStationIndex = ComboBoxStation.SelectedIndex

        If m_currStationIndex >= 0 Then
            Dim sampleLines As AeccSampleLines = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines
            Dim sampleLine As AeccSampleLine = sampleLines.Item(m_currStationIndex)
            m_editor.SectionManager.CurrentSectionSurfaceInfo.SetSampleLine(sampleLine)

            ' Outside section edit mode, surfaces left from the previous station are cleaned
            ' before the view moves.
            If Not m_editor.IsSectionEditMode Then
                m_editor.SectionManager.CleanCurrentSectionSurfaces()
            End If

            'Update view in plan
            If m_currentCVPORT Is Nothing Then
                ' The first station change records the viewport and UCS to restore on close. Later
                ' changes switch back to that viewport so each zoom happens there. If it can no
                ' longer be set, the current viewport and UCS are adopted as the new values to
                ' restore.
                m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")
                m_saveUCS = Main.DocumentEditor.CurrentUserCoordinateSystem
            Else
                Try
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CVPORT", m_currentCVPORT)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")
                    m_saveUCS = Main.DocumentEditor.CurrentUserCoordinateSystem
                End Try
            End If

            Dim p2MinPoint As Object = Nothing
            Dim p2MaxPoint As Object = Nothing

            ' The section view's bounding box comes back as two Object points. They are passed
            ' unchanged to ZoomWindow, so the view frames the whole section view.
            m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.GetBoundingBox(p2MinPoint, p2MaxPoint)

            m_editor.Document.Application.ZoomWindow(p2MinPoint, p2MaxPoint)

            SetSectionViewUCS()

            ' Only the Edit tab loads the section surfaces for editing. If loading leaves the
            ' section flagged as modified, the Edit tab's controls are re-enabled. The batch and
            ' copy tabs only need their end-station lists rebuilt from the new current station.
            If IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Edit) Then
                m_editor.SectionManager.LoadCurrentSectionSurfaces()
                If m_editor.SectionManager.SectionModified Then
                    m_editor.EditForm.ControlEditInSection.EnableChildren()
                End If
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Trim) Then
                ControlBatchTrimAcrossSections.LoadComboBoxEndStation()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Extend) Then
                ControlBatchExtendAcrossSections.LoadComboBoxEndStation()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Merge) Then
                ControlBatchMergeAcrossSections.LoadComboBoxEndStation()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.CopySurface) Then
                ControlCopySurface.LoadComboBoxEndStation()
            End If

            Utils.SetFocusToDwgView()
        End If
    End Sub

    ''' <summary>
    ''' Steps back with wraparound. With 5 stations, index 0 goes to 4 and index 3 goes to 2.
    ''' Setting SelectedIndex raises the station handler, which zooms to the new view.
    ''' </summary>
    Private Sub ButtonBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click
        If ComboBoxStation.SelectedIndex = 0 Then
            ComboBoxStation.SelectedIndex = ComboBoxStation.Items.Count - 1
        Else
            ComboBoxStation.SelectedIndex = ComboBoxStation.SelectedIndex - 1
        End If
        ' The Copy tab's end-station list is rebuilt here whichever tab is active.
        ControlCopySurface.LoadComboBoxEndStation()

    End Sub

    ''' <summary>
    ''' Steps forward with wraparound. With 5 stations, index 4 goes to 0.
    ''' </summary>
    Private Sub ButtonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        If ComboBoxStation.SelectedIndex = ComboBoxStation.Items.Count - 1 Then
            ComboBoxStation.SelectedIndex = 0
        Else
            ComboBoxStation.SelectedIndex = ComboBoxStation.SelectedIndex + 1
        End If
        ControlCopySurface.LoadComboBoxEndStation()

    End Sub

#End Region

#Region "Close button"
    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        ' The editor's Close flag is set before the prompt, and it stays set even when the user
        ' cancels.
        m_editor.Close = True
        If CanContinueToExitEditing() Then
            Me.Close()
        End If
    End Sub
#End Region

#Region "Switch tabs"

    ''' <summary>
    ''' When there are pending edits and the user cancels, the selection is forced back to the Edit
    ''' tab. When the user accepts, the surfaces are already cleaned by CanContinueToExitEditing.
    ''' With no pending edits, surfaces are cleaned and the newly selected tab is reinitialized and
    ''' has its end-station list reloaded. Focus then returns to the drawing in every case.
    ''' </summary>
    Private Sub TabControlOperations_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControlOperations.SelectedIndexChanged

        If m_preventRecursion Then
            Return
        End If

        If m_editor.SectionManager.SectionModified Then
            If Not CanContinueToExitEditing() Then
                ' The guard stops the forced reselection from re-entering this handler and
                ' prompting a second time.
                m_preventRecursion = True
                TabControlOperations.SelectedIndex = OperationTabIndex.Edit
                m_preventRecursion = False
            End If
        Else
            If IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Edit) Then
                m_editor.SectionManager.CleanCurrentSectionSurfaces()

                ControlEditInSection.InitializeChildren()

            Else
                m_editor.SectionManager.CleanCurrentSectionSurfaces()
                If IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Trim) Then
                    ControlBatchTrimAcrossSections.InitializeChildren()
                    ControlBatchTrimAcrossSections.LoadComboBoxEndStation()
                ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Extend) Then
                    ControlBatchExtendAcrossSections.InitializeChildren()
                    ControlBatchExtendAcrossSections.LoadComboBoxEndStation()
                ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Merge) Then
                    ControlBatchMergeAcrossSections.InitializeChildren()
                    ControlBatchMergeAcrossSections.LoadComboBoxEndStation()
                ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.CopySurface) Then
                    ' The Copy tab only reloads its end-station list here. Unlike the other batch
                    ' tabs, it is not reinitialized.
                    ControlCopySurface.LoadComboBoxEndStation()
                ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Detect) Then
                    ControlDetectOpenSurfaces.InitializeChildren()
                End If
            End If
        End If


        Utils.SetFocusToDwgView()
    End Sub

#End Region

#Region "Load combo boxes"

    ''' <summary>
    ''' Refills the combo with the names of the editor's alignments. The requested selection is
    ''' applied only when it is in range. Otherwise nothing is selected; for example, an empty list
    ''' with the default 0 ends at -1.
    ''' </summary>
    Public Sub LoadComboBoxAlignment(ByVal comboBoxAlignment As ComboBox, Optional ByVal selectedIndex As Integer = 0)
        comboBoxAlignment.Items.Clear()

        For Each alignment As AeccAlignment In m_editor.Alignments
            comboBoxAlignment.Items.Add(alignment.Name)
        Next

        Dim itemsCount As Integer = comboBoxAlignment.Items.Count

        If selectedIndex >= 0 AndAlso selectedIndex < itemsCount Then
            comboBoxAlignment.SelectedIndex = selectedIndex
        Else
            comboBoxAlignment.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Fills every combo with the same list: the names of the editor's surfaces that the
    ''' SectionManager reports as section-based. selectedIndices is read in parallel with
    ''' comboBoxSurfaces, so it needs at least as many entries. An AutoCAD runtime error stops
    ''' loading, and the boxes may then be left cleared.
    ''' </summary>
    Public Sub LoadSurfaceComboBoxes(ByVal comboBoxSurfaces As ComboBox(), ByVal selectedIndices As Integer())
        Try
            Dim sections As Autodesk.AECC.Interop.Land.AeccSections = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections
            Dim comboBoxCount As Integer = comboBoxSurfaces.Count

            For index As Integer = 0 To comboBoxCount - 1
                Dim comboBoxSurface As ComboBox = comboBoxSurfaces(index)
                comboBoxSurface.Items.Clear()
            Next

            For Each surfaceTmp As Autodesk.AECC.Interop.Land.AeccSurface In m_editor.Surfaces

                If m_editor.SectionManager.IsSurfaceSectionBased(surfaceTmp) Then

                    For index As Integer = 0 To comboBoxCount - 1
                        Dim comboBoxSurface As ComboBox = comboBoxSurfaces(index)
                        comboBoxSurface.Items.Add(surfaceTmp.Name)
                    Next
                End If
            Next
            For index As Integer = 0 To comboBoxCount - 1
                Dim comboBoxSurface As ComboBox = comboBoxSurfaces(index)
                Dim itemsCount As Integer = comboBoxSurface.Items.Count


                Dim indexMatched As Integer = -1

                If itemsCount > 0 Then
                    ' The requested index is clamped into range. With 3 items, a request of 7
                    ' selects 2 and a request of -1 selects 0. A box with no items gets -1.
                    Dim i As Integer = Math.Max(0, Math.Min(itemsCount - 1, selectedIndices(index)))
                    indexMatched = i
                End If

                comboBoxSurface.SelectedIndex = indexMatched
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the combo with formatted station names for the sample lines from startIndex onward.
    ''' Item i therefore stands for sample line startIndex + i. If the current section info has no
    ''' sample lines, the combo is left untouched.
    ''' </summary>
    Public Sub LoadComboBoxStation(ByVal comboBoxStation As ComboBox, Optional ByVal startIndex As Integer = 0, Optional ByVal selectedIndex As Integer = 0)
        Dim sectionInfo As SectionSurfaceInfo = m_editor.SectionManager.CurrentSectionSurfaceInfo
        Dim sampleLines As AeccSampleLines = sectionInfo.SampleLines
        If Not sampleLines Is Nothing Then
            comboBoxStation.Items.Clear()


            ' When startIndex is at or past the end, no items are added. The selection below then
            ' becomes itemsCount - 1, which is -1.
            For index As Integer = startIndex To sampleLines.Count - 1
                Dim sampleLine As AeccSampleLine = sampleLines.Item(index)
                Dim sampleLineStationName As String = m_editor.FormatStationNameWithUnit(sectionInfo.GetStationName(sampleLine.Station))
                comboBoxStation.Items.Add(sampleLineStationName)
            Next

            Dim itemsCount As Integer = comboBoxStation.Items.Count

            ' An out-of-range selectedIndex selects the last item. End-station lists pass -1 to
            ' get this, so the farthest station is preselected.
            If selectedIndex >= 0 AndAlso selectedIndex < itemsCount Then
                comboBoxStation.SelectedIndex = selectedIndex
            Else
                comboBoxStation.SelectedIndex = itemsCount - 1
            End If
        End If
    End Sub

#End Region

#Region "Load end station combo box"

    Friend Sub LoadComboBoxEndStation(ByVal optSta As ApplyOption.Style, ByVal comboBoxEndStation As ComboBox, ByRef currStationIsLastOne As Boolean, ByRef currEndStationIndex As Integer)
        If optSta = ApplyOption.Style.EndStation AndAlso currEndStationIndex <> ComboBoxStation.SelectedIndex Then
            currEndStationIndex = ComboBoxStation.SelectedIndex

            ' The list starts one past the current station, so an end station always lies after
            ' it. Passing -1 selects the last station.
            LoadComboBoxStation(comboBoxEndStation, currEndStationIndex + 1, -1)

            currStationIsLastOne = currEndStationIndex = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Count - 1

            If currStationIsLastOne Then
                currStationIsLastOne = True
            End If
        End If

        ' Recomputed on every call, rebuilt or not, so callers always get a current value for
        ' EnableApplyOptionControls.
        currStationIsLastOne = ComboBoxStation.SelectedIndex = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Count - 1
    End Sub
    ''' <summary>
    ''' Radio-button form of the same routine. It adds one step: when the current station turns out
    ''' to be the last one, the apply option falls back to the current station, since the
    ''' end-station list would be empty.
    ''' </summary>
    Friend Sub LoadComboBoxEndStation(ByVal radioButtonCurrentStation As RadioButton, ByVal radioButtonEndStation As RadioButton, ByVal comboBoxEndStation As ComboBox, ByRef currStationIsLastOne As Boolean, ByRef currEndStationIndex As Integer)
        If radioButtonEndStation.Checked AndAlso currEndStationIndex <> ComboBoxStation.SelectedIndex Then
            currEndStationIndex = ComboBoxStation.SelectedIndex

            LoadComboBoxStation(comboBoxEndStation, currEndStationIndex + 1, -1)

            currStationIsLastOne = currEndStationIndex = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Count - 1

            If currStationIsLastOne Then
                currStationIsLastOne = True
                radioButtonCurrentStation.Checked = True
            End If
        End If

        currStationIsLastOne = ComboBoxStation.SelectedIndex = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines.Count - 1
    End Sub

#End Region

#Region "Validate user inputs"
    ''' <summary>
    ''' A combo fails when nothing is selected. The failure shows the message and puts focus on that
    ''' combo.
    ''' </summary>
    Public Function ValidateComboBox(ByVal comboBox As ComboBox, ByVal title As String, ByVal message As String) As Boolean
        Dim res As Boolean = True

        If comboBox.SelectedIndex < 0 Then
            res = False
            MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            comboBox.Focus()
        End If

        Return res
    End Function

    ''' <summary>
    ''' Two combos fail when they hold the same index; this includes both being -1. Focus goes to
    ''' the second combo.
    ''' </summary>
    Public Function ValidateComboBoxes(ByVal comboBox1 As ComboBox, ByVal comboBox2 As ComboBox, ByVal title As String, ByVal message As String) As Boolean
        Dim res As Boolean = True

        If comboBox1.SelectedIndex = comboBox2.SelectedIndex Then
            res = False
            MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            comboBox2.Focus()
        End If

        Return res
    End Function
    ''' <summary>
    ''' Passes only when the first value is strictly less than the second. For example, 5 and 5
    ''' fail, and focus goes to the first control.
    ''' </summary>
    Public Function ValidateNumericUpDownControl(ByVal numericControl1 As NumericUpDown, ByVal numericControl2 As NumericUpDown, ByVal title As String, ByVal message As String) As Boolean
        Dim res As Boolean = True

        If numericControl1.Value >= numericControl2.Value Then
            res = False
            MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            numericControl1.Focus()
        End If

        Return res
    End Function

#End Region

#Region "Show messages"
    ''' <summary>
    ''' Lets the private ShowMessage be re-invoked on the form's UI thread.
    ''' </summary>
    Private Delegate Sub ShowMessageDelegate(ByVal messageInfo As MessageInfo)

    ''' <summary>
    ''' Called from another thread, it marshals itself onto the UI thread with Invoke, which waits
    ''' until the message box is closed. On the UI thread it shows the box directly.
    ''' </summary>
    Private Sub ShowMessage(ByVal messageInfo As MessageInfo)
        If Me.InvokeRequired Then
            Me.Invoke(New ShowMessageDelegate(AddressOf ShowMessage), messageInfo)
        Else
            MessageBox.Show(messageInfo.Text, messageInfo.Caption, messageInfo.Buttons, messageInfo.Icon)
        End If
    End Sub

    ''' <summary>
    ''' Takes Object so it can be passed as a parameterized thread start. Anything that is not a
    ''' MessageInfo, or that has empty text, is ignored, and every exception is swallowed. The call
    ''' below resolves to the private MessageInfo overload, not back to this one.
    ''' </summary>
    Public Sub ShowMessage(ByVal param As Object)
        Try
            If Not param Is Nothing AndAlso TypeOf param Is MessageInfo Then

                Dim messageInfo As MessageInfo = param

                If messageInfo.Text.Length > 0 Then
                    ' A fixed one-second wait before the message appears. It blocks whichever
                    ' thread calls this method.
                    Thread.Sleep(1000)
                    ShowMessage(messageInfo)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Import button"
    Private Sub ButtonExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonExport.Click
        ExportSurfaceData()
    End Sub

    Private Sub ButtonImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImport.Click
        ImportSurfaceData()
    End Sub

    ''' <summary>
    ''' Pending edits must be resolved first. The form stays disabled while the surface selector and
    ''' the save dialog are open. Only the first selected surface is exported. Afterwards the
    ''' current station is reloaded, and the Finally block re-enables the form on every path,
    ''' including cancel and exceptions.
    ''' </summary>
    Public Sub ExportSurfaceData()
        Try
            If CanContinueToExitEditing() Then
                Me.Enabled = False
                EnableChildren(False)

                Dim frm As New FormSurfaceSelector(Me.Editor)
                If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim sfd = New SaveFileDialog()
                    sfd.Title = "Export Surface File"
                    sfd.Filter = "Text files (*.txt)|*.txt|All files|*.*"
                    sfd.ValidateNames = True

                    If sfd.ShowDialog() = DialogResult.OK Then
                        m_editor.FileManager.ExportSurfaceData(frm.SelectedSurfaces(0), sfd.FileName)
                        LoadCurrentSectionSurfaces()
                        Me.Enabled = True
                        EnableChildren(True)
                    End If
                End If
            End If

        Finally
            EnableChildren(True)
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Keeps reopening the file dialog until a file passes validation with at least one station and
    ''' is applied, or until the user cancels the dialog. The file is read into m_editor.ImportData
    ''' before validation, so a rejected file still replaces the previously loaded data.
    ''' </summary>
    Public Sub ImportSurfaceData()
        Try
            If CanContinueToExitEditing() Then
                Me.Enabled = False
                EnableChildren(False)

                Dim ofd = New OpenFileDialog
                ofd.Title = "Import File"
                ofd.Filter = "Text files (*.txt)|*.txt|All files|*.*"
                ofd.ValidateNames = True
                Dim continueImportLoop As Boolean = True
                While continueImportLoop
                    If ofd.ShowDialog() = DialogResult.OK Then
                        'get data from file
                        m_editor.ImportData = m_editor.FileManager.GetImportData(ofd.FileName)

                        ' A file that fails validation has already shown its own message, so the
                        ' loop simply opens the dialog again.
                        If ValidateImportData() Then
                            If m_editor.ImportData.Keys.Count > 0 Then
                                continueImportLoop = False

                                'apply import data
                                m_editor.ImportSurfaceName = Path.GetFileNameWithoutExtension(ofd.FileName)
                                ' The import surface name is the file name without its folder or
                                ' extension; for example, Pond.txt gives Pond. It is set before
                                ' the operation runs. Temporary polylines are then cleared and the
                                ' current station is reloaded, so the drawing shows the imported
                                ' result.
                                Dim op As New OperationApplyImportData(m_editor)
                                op.Execute()
                                m_editor.SectionManager.ClearPolylines()
                                LoadCurrentSectionSurfaces()
                            Else
                                MessageBox.Show("The file did not contain valid data. Please select another file.", "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            End If
                        End If
                        Me.Enabled = True
                        EnableChildren(True)
                    Else
                        continueImportLoop = False
                    End If
                End While

            End If
        Finally

            EnableChildren(True)
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies the station currently selected in the combo without relying on
    ''' SelectedIndexChanged. It is needed after import or export, when the index has not changed.
    ''' It mirrors the station handler, but always cleans the section surfaces and does not refresh
    ''' the Copy tab.
    ''' </summary>
    Private Sub LoadCurrentSectionSurfaces()

        m_currStationIndex = ComboBoxStation.SelectedIndex
        If m_currStationIndex >= 0 Then
            Dim sampleLines As AeccSampleLines = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines
            Dim sampleLine As AeccSampleLine = sampleLines.Item(m_currStationIndex)
            m_editor.SectionManager.CurrentSectionSurfaceInfo.SetSampleLine(sampleLine)
            m_editor.SectionManager.CleanCurrentSectionSurfaces()


            'Update view in plan
            If m_currentCVPORT Is Nothing Then
                m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")
                m_saveUCS = Main.DocumentEditor.CurrentUserCoordinateSystem
            Else
                Try
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CVPORT", m_currentCVPORT)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")
                    m_saveUCS = Main.DocumentEditor.CurrentUserCoordinateSystem
                End Try
            End If

            Dim p2MinPoint As Object = Nothing
            Dim p2MaxPoint As Object = Nothing

            m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.GetBoundingBox(p2MinPoint, p2MaxPoint)

            m_editor.Document.Application.ZoomWindow(p2MinPoint, p2MaxPoint)

            SetSectionViewUCS()

            If IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Edit) Then
                m_editor.SectionManager.LoadCurrentSectionSurfaces()

            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Trim) Then
                ControlBatchTrimAcrossSections.LoadComboBoxEndStation()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Extend) Then
                ControlBatchExtendAcrossSections.LoadComboBoxEndStation()
            ElseIf IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Merge) Then
                ControlBatchMergeAcrossSections.LoadComboBoxEndStation()
            End If

            Utils.SetFocusToDwgView()

        End If
    End Sub

    Private Function ValidateImportData() As Boolean
        Dim res As Boolean = True
        'First assume the file contained data on a single surface.
        Dim selectedAlignment As Autodesk.AECC.Interop.Land.AeccAlignment = m_editor.GetAlignment(ComboBoxAlignment.Text)

        ' Empty data passes here. The caller then reports that the file had no valid data.
        If m_editor.ImportData.Keys.Count = 0 Then
            Return res
        End If
        Dim firstStationInFile As Double = m_editor.ImportData.Keys.First()
        ' The surface name of the first point at the first station is the reference that every
        ' other point must match. The first station therefore needs at least one point.
        Dim firstSurfaceNameInFile As String = m_editor.ImportData.Item(firstStationInFile).StationDataPoints.Item(0).SurfaceName

        For Each currentStation As Double In m_editor.ImportData.Keys
            ' The inner loop's Exit For leaves only the point loop. This check stops the station
            ' loop on the next pass.
            If Not res Then
                Exit For
            End If
            ' Each station must lie within the selected alignment's start and end stations. For
            ' example, with an alignment running from 0 to 500, a station of 520 is rejected with
            ' its own message.
            If currentStation < selectedAlignment.StartingStation Then
                MessageBox.Show("The file contained a station, '" & currentStation.ToString & "', that was smaller than the starting station for the alignment", "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                res = False
                Exit For

            End If

            If currentStation > selectedAlignment.EndingStation Then
                MessageBox.Show("The file contained a station, '" & currentStation.ToString & "',  that was larger than the ending station for the alignment", "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                res = False
                Exit For

            End If

            Dim importStationData As StationData = m_editor.ImportData.Item(currentStation)
            For Each importPoint As StationDataPoint In importStationData.StationDataPoints
                If (importPoint.SurfaceName <> firstSurfaceNameInFile) Then
                    MessageBox.Show("More than one surface name was found in the file. The import data must contain only one surface.", "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    res = False
                    Exit For
                End If
            Next
        Next currentStation
        Return res

    End Function
#End Region

#Region "Form and toolstrip events"
    Private Sub m_btnEventViewer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnEventViewer.Click
        ' The trailing space acts as Enter for the command line.
        Editor.Document.SendCommand("_AeccShowEventViewer ")
    End Sub

    ''' <summary>
    ''' Selects the current section view by its handle through a LISP (command "_select" (handent
    ''' "...")) expression. The sources command then runs on that selection through the _previous
    ''' option. The two trailing spaces end the selection prompt and the command.
    ''' </summary>
    Private Sub m_btnSectionSources_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnSectionSources.Click
        Dim sectionSurfaceInfo As SectionSurfaceInfo = Editor.SectionManager.CurrentSectionSurfaceInfo
        Dim handS As String = sectionSurfaceInfo.SectionView.Handle.ToString
        Dim cmdSrting As String = "(command " & Chr(34) & "_select" & Chr(34) & " (handent" & Space(1) & Chr(34) & handS & Chr(34) & "))  "
        Editor.Document.SendCommand(cmdSrting)
        Editor.Document.SendCommand("_AeccSampleSectionSources _previous  ")
    End Sub

    ''' <summary>
    ''' Same select-by-handle technique, applied to the current sample line before the group
    ''' properties command.
    ''' </summary>
    Private Sub m_btnSampleLineGroupProps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnSampleLineGroupProps.Click
        Dim sectionSurfaceInfo As SectionSurfaceInfo = Editor.SectionManager.CurrentSectionSurfaceInfo
        Dim handS As String = sectionSurfaceInfo.SampleLine.Handle.ToString
        Dim cmdSrting As String = "(command " & Chr(34) & "_select" & Chr(34) & " (handent" & Space(1) & Chr(34) & handS & Chr(34) & "))  "
        Editor.Document.SendCommand(cmdSrting)
        Editor.Document.SendCommand("_AeccEditSamplelineGroupProps _previous  ")
    End Sub

    ''' <summary>
    ''' Reapplies the section view display order and reloads the alignments. The station list is
    ''' reloaded while keeping the current station index. Then every tab's surface combos are
    ''' refreshed. On an AutoCAD runtime error the station list is reloaded from the start with
    ''' default selection.
    ''' </summary>
    Private Sub m_btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnRefresh.Click
        Try
            Main.SetSectionViewDisplayOrder()
            LoadComboBoxAlignment(ComboBoxAlignment)
            Dim startIndex As Integer = 0
            Dim selectedIndex As Integer = ComboBoxStation.SelectedIndex
            LoadComboBoxStation(ComboBoxStation, startIndex, selectedIndex)

            ControlBatchExtendAcrossSections.UpdateSurfaceComboBoxes()
            ControlBatchMergeAcrossSections.UpdateSurfaceComboBoxes()
            ControlBatchTrimAcrossSections.UpdateSurfaceComboBoxes()
            ControlCopySurface.UpdateSurfaceComboBoxes()
            ControlDetectOpenSurfaces.UpdateSurfaceComboBoxes()
            ControlEditInSection.UpdateSurfaceComboBoxes()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            LoadComboBoxStation(ComboBoxStation)
        End Try
    End Sub

    'DisplayInfo
    Private Sub m_btnInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnInfo.Click
        Dim form As New FormAbout()
        form.ShowDialog(Me)
    End Sub

    'buttonEventViewer_MouseEnter
    Private Sub m_btnEventViewer_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnEventViewer.MouseEnter
        ' Each toolstrip MouseEnter handler takes focus back from the drawing view, which gets
        ' focus whenever the mouse leaves the form.
        m_toolstrip.Focus()
    End Sub

    'MouseEnter
    Private Sub m_btnSectionSources_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnSectionSources.MouseEnter
        m_toolstrip.Focus()
    End Sub

    'buttonSampleLineGroupProps_MouseEnter
    Private Sub m_btnSampleLineGroupProps_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnSampleLineGroupProps.MouseEnter
        m_toolstrip.Focus()
    End Sub

    'buttonRefresh_MouseEnter
    Private Sub m_btnRefresh_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnRefresh.MouseEnter
        m_toolstrip.Focus()
    End Sub

    'buttonInfo_MouseEnter
    Private Sub m_btnInfo_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnInfo.MouseEnter
        m_toolstrip.Focus()
    End Sub

    'buttonUCS_MouseEnter
    Private Sub m_btnUCS_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnUCS.MouseEnter
        m_toolstrip.Focus()
    End Sub

    ''' <summary>
    ''' Does nothing until the first station change has saved a UCS. With the toggle off, it
    ''' restores the saved UCS. With the toggle on, it asks the current section view for the offset
    ''' and elevation at drawing point (0,0). It then rewrites only the translation of the current
    ''' UCS, keeping its rotation, so that point reads as that offset and elevation. For example, an
    ''' offset of 25 and an elevation of 100 give a translation of (-25, -100).
    ''' </summary>
    Private Sub SetSectionViewUCS()
        If m_saveUCS = Nothing Then
            Exit Sub
        End If

        If Not m_bUseSectionViewUCS Then
            Main.DocumentEditor.CurrentUserCoordinateSystem = m_saveUCS
            Exit Sub
        End If

        Dim currSectionView As AeccSectionView = m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView

        Dim currX As Double = 0.0
        Dim currY As Double = 0.0

        Dim currStation As Double
        Dim currOffset As Double
        Dim currElev As Double

        Dim outObject As Object = Nothing
        Call currSectionView.FindStationOffsetAndElevationAtXY(currX, currY, currStation, currOffset, currElev, outObject)
        'Y elev has to be revesed since Y increases up in section views and down in plan views

        Dim ucs As Matrix3d = Main.DocumentEditor.CurrentUserCoordinateSystem
        Dim matrixBuilder As New Matrix3dBuilder(ucs)
        ' Matrix elements (0,3) and (1,3) are the X and Y translation. The station and the
        ' returned object are not used.
        matrixBuilder.ElementAt(0, 3) = -1 * currOffset
        matrixBuilder.ElementAt(1, 3) = -1 * currElev

        Main.DocumentEditor.CurrentUserCoordinateSystem = matrixBuilder.ToMatrix3d

    End Sub
    ''' <summary>
    ''' The flag follows the toggle, and the UCS is applied at once, so turning it off restores the
    ''' saved UCS straight away.
    ''' </summary>
    Private Sub m_btnUCS_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnUCS.CheckedChanged
        If Not m_btnUCS.Checked Then
            m_bUseSectionViewUCS = False
        Else
            If m_btnUCS.Checked Then
                m_bUseSectionViewUCS = True
            End If
        End If
        SetSectionViewUCS()

    End Sub

    ''' <summary>
    ''' Focus is handed to the drawing view when the mouse leaves. AutoCAD runtime errors from that
    ''' call are ignored.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Try
            Utils.SetFocusToDwgView()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        End Try
    End Sub

#End Region

#Region "Pause, Preview the section views "
    ''' <summary>
    ''' Blocks the calling thread for the given time, rounded to a tenth of a second; 1.26 seconds
    ''' becomes 1300 ms. The event is never signalled, so WaitOne returns only when the timeout
    ''' ends.
    ''' </summary>
    Public Sub pause(ByVal dSeconds As Double)
        Dim iMilliseconds As Integer
        Dim hEvent As AutoResetEvent
        iMilliseconds = CInt(1000 * Math.Round(dSeconds, 1))
        hEvent = New AutoResetEvent(False)
        hEvent.WaitOne(iMilliseconds, False)
        hEvent.Dispose()
    End Sub

    ''' <summary>
    ''' Steps forward through every station, wrapping from last to first, until the progress dialog
    ''' is cancelled. Each SelectedIndex change raises the station handler, which zooms and
    ''' refreshes the active tab. The progress dialog mirrors the station index and name.
    ''' </summary>
    Private Sub m_btnPreviewForward_Click(sender As Object, e As EventArgs) Handles m_btnPreviewForward.Click
        m_dlgProgress.setCaption("Preview Section Views")
        m_dlgProgress.setMin(0)
        ' The progress range is the station index range, so the bar position equals the selected
        ' station index.
        m_dlgProgress.setMax(ComboBoxStation.Items.Count - 1)
        m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
        m_dlgProgress.setTaskText(ComboBoxStation.SelectedItem.ToString)
        m_dlgProgress.setLocation(Me)

        m_dlgProgress.startProgress()
        m_dlgProgress.Focus()
        m_dlgProgress.increment(1)

        Try
            Do While Not m_dlgProgress.IsCancelled
                If m_dlgProgress.IsCancelled Then
                    m_dlgProgress.stopProgress()
                End If

                pause(m_dPreviewSeconds)

                ' On wraparound the station returns to index 0 and the progress value is reset to
                ' match.
                If ComboBoxStation.SelectedIndex = ComboBoxStation.Items.Count - 1 Then
                    ComboBoxStation.SelectedIndex = 0
                    m_dlgProgress.setTaskText(ComboBoxStation.SelectedItem.ToString)
                    m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
                    m_dlgProgress.increment(1)
                Else
                    ComboBoxStation.SelectedIndex = ComboBoxStation.SelectedIndex + 1
                    m_dlgProgress.setTaskText(ComboBoxStation.SelectedItem.ToString)
                    m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
                End If
                ' The Copy tab's end-station list is rebuilt after every step, whichever tab is
                ' active.
                ControlCopySurface.LoadComboBoxEndStation()
            Loop
            If Not m_dlgProgress.IsCancelled Then
                m_dlgProgress.stopProgress()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            m_dlgProgress.stopProgress()
        End Try

    End Sub

    Private Sub m_btnPreview_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnPreviewForward.MouseEnter
        m_toolstrip.Focus()
    End Sub
    'tbPause_MouseEnter
    Private Sub m_tbPause_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_tbPause.MouseEnter
        m_toolstrip.Focus()
    End Sub
    'tbpause_TextChanged
    Private Sub m_tbPause_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_tbPause.TextChanged
        ' A bare "." or an empty box is left alone, so a value such as ".5" can be typed one
        ' character at a time.
        Dim sPause As String
        sPause = m_tbPause.Text
        If sPause = "." Or sPause = "" Then
            Exit Sub
        End If
        Try
            m_dPreviewSeconds = Math.Round(Convert.ToDouble(sPause), 1)
        Catch ex As Exception
            ' Unparseable text is replaced with the last good value, so "1a" becomes "1". That
            ' assignment raises this handler again, this time with valid text.
            m_tbPause.Text = Math.Round(m_dPreviewSeconds, 1).ToString()
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the forward preview. It steps backwards and wraps from the first station to the
    ''' last until the dialog is cancelled.
    ''' </summary>
    Private Sub m_btnPreviewBack_Click(sender As Object, e As EventArgs) Handles m_btnPreviewBack.Click
        m_dlgProgress.setCaption("Preview Section Views")
        m_dlgProgress.setMin(0)
        m_dlgProgress.setMax(ComboBoxStation.Items.Count - 1)
        m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
        m_dlgProgress.setTaskText(ComboBoxStation.SelectedItem.ToString)
        m_dlgProgress.setLocation(Me)

        m_dlgProgress.startProgress()
        m_dlgProgress.Focus()

        m_dlgProgress.increment(1)
        Try
            Do While Not m_dlgProgress.IsCancelled
                If m_dlgProgress.IsCancelled Then
                    m_dlgProgress.stopProgress()
                End If

                pause(m_dPreviewSeconds)

                ' On wraparound the station jumps to the last index, and the progress value is
                ' moved to match.
                If ComboBoxStation.SelectedIndex = 0 Then
                    ComboBoxStation.SelectedIndex = ComboBoxStation.Items.Count - 1
                    m_dlgProgress.setTaskText(ComboBoxStation.SelectedItem.ToString)
                    m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
                    m_dlgProgress.increment(-1)
                Else
                    ComboBoxStation.SelectedIndex = ComboBoxStation.SelectedIndex - 1
                    m_dlgProgress.setTaskText(ComboBoxStation.SelectedItem.ToString)
                    m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
                End If
                ControlCopySurface.LoadComboBoxEndStation()

            Loop
            If Not m_dlgProgress.IsCancelled Then
                m_dlgProgress.stopProgress()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            m_dlgProgress.stopProgress()

        End Try
    End Sub

    Private Sub m_btnPreviewBack_MouseEnter(sender As Object, e As EventArgs) Handles m_btnPreviewBack.MouseEnter
        m_toolstrip.Focus()
    End Sub
#End Region

End Class
