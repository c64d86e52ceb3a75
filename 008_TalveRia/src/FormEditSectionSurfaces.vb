' Hosts the window for editing section-based surfaces. The user picks an alignment, a sample line
' group and a station, and five tab pages (detect, edit, extend, copy, merge) share the surface
' combo boxes and station-range controls hosted here. Changing station zooms the drawing to that
' station's section view, can shift the UCS, and on the Edit tab loads the section surfaces.
' Switching tabs away from pending edits, importing, exporting and closing all first run
' OkayToLeaveEdit, so pending edits are rebuilt or discarded. The CVPORT and UCS captured on the
' first station change are restored on close, and the zoom and preview speed persist in the VB
' settings store.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Geometry
Imports ACAD_Runtime = Autodesk.AutoCAD.Runtime

Partial Public Class FormEditSectionSurfaces
#Region " Private and Public Fields "
    ''' <summary>
    ''' Design-time Y positions of the source, second-source, destination and apply rows, captured
    ''' in Load. EnableSurfaceControls always lays rows out from these originals, never from
    ''' positions a previous tab left behind.
    ''' </summary>
    Private SourceTop As Integer
    Private SourceTwoTop As Integer
    Private DestinationTop As Integer
    Private ApplyTop As Integer

    Private m_editor As Editor = Nothing
    Private m_docName As String = String.Empty

    ''' <summary>
    ''' Set once the unsaved-edit prompt has run for the current close attempt, so FormClosing does
    ''' not ask a second time after ButtonClose already did. It is cleared again when the close is
    ''' cancelled.
    ''' </summary>
    Private m_exitCheckDone As Boolean = False
    ''' <summary>
    ''' True while the progress dialog steps through stations. The station handler then leaves focus
    ''' alone instead of sending it to the drawing.
    ''' </summary>
    Private m_PreviewMode As Boolean = False
    ''' <summary>
    ''' Set only for the duration of ForceToClose, so the confirm dialog shown by OkayToLeaveEdit
    ''' offers no Cancel button.
    ''' </summary>
    Private m_documentToBeClosed As Boolean = False

    ''' <summary>
    ''' Last alignment and station indices acted on, starting at -1. The change handlers compare
    ''' against these to skip repeat events. LoadComboBoxStation resets the station value to -1 so
    ''' that reselecting the same index still reloads.
    ''' </summary>
    Private m_currAlignmentIndex As Integer = -1
    Private m_currStationIndex As Integer = -1
    ''' <summary>
    ''' CVPORT value and UCS captured the first time a station is shown. Later station changes
    ''' reapply the viewport before zooming, and FormClosing restores both. The value stays Nothing
    ''' until a station has been displayed.
    ''' </summary>
    Private m_currentCVPORT As Object = Nothing
    Private m_saveUCS As Matrix3d = New Matrix3d
    ''' <summary>
    ''' Toggled by m_btnUCS. When True, SetSectionViewUCS shifts the UCS origin to the section view
    ''' instead of restoring the saved document UCS.
    ''' </summary>
    Private m_bUseSectionViewUCS As Boolean = False
    Private m_formNewSurface As FormNewSurface = Nothing
    Private m_formPickSampleLineGroup As FormPickSampleLineGroup = Nothing
    ''' <summary>
    ''' Relative zoom factor applied after zooming to a section view, kept within 0.5 to 5.0 on load
    ''' and on edit.
    ''' </summary>
    Private m_svZoom As Double = 1.0

#End Region

#Region " Friend and Public properties "
#Region " Public Enum "
    ''' <summary>
    ''' The numeric values match the page positions in TabControlOperations, because
    ''' IsTabPageSelected compares them directly with SelectedIndex.
    ''' </summary>
    Public Enum OperationTabIndex
        Detect = 0
        Edit = 1
        Extend = 2
        CopySurface = 3          '  Copy surface
        Merge = 4                ' Merge surfaces
    End Enum
#End Region

    Friend WithEvents ControlDetectOpenSurfaces As ControlDetectOpenSurfaces
    Friend WithEvents ControlEditInSection As ControlEditInSection
    Friend WithEvents ControlBatchExtendAcrossSections As ControlBatchExtendAcrossSections
    Friend WithEvents ControlBatchMergeAcrossSections As ControlBatchMergeAcrossSections
    Friend WithEvents ControlCopySurface As ControlCopySurface
    Private m_dlgProgress As ProgressDlg = Nothing

#End Region

#Region " Friend and Public methods "
    ''' <summary>
    ''' Win32 call returning the active window of the calling thread. The mouse and timer handlers
    ''' compare it with this form's handle to decide whether focus must move.
    ''' </summary>
    Private Declare Function GetActiveWindow Lib "user32" () As IntPtr

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        initializeControls()

    End Sub

    ''' <summary>
    ''' Controls added directly to the form, including the designer's controls during
    ''' InitializeComponent, get the recursive mouse and add/remove hooks. Controls removed from the
    ''' form lose them.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        SubscribeEvents(e.Control)
        MyBase.OnControlAdded(e)
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)
        UnsubscribeEvents(e.Control)
        MyBase.OnControlRemoved(e)
    End Sub

    ''' <summary>
    ''' Recursively hooks MouseEnter on the control and every descendant, and hooks
    ''' ControlAdded/ControlRemoved so that controls inserted later are covered as well. ToolStrip
    ''' items are not Controls and are not reached by the recursion, so when the form's own
    ''' toolstrip is met its items are hooked one by one.
    ''' </summary>
    Private Sub SubscribeEvents(ByVal control As Control)


        AddHandler control.MouseEnter, AddressOf control_MouseEnter
        AddHandler control.ControlAdded, AddressOf control_ControlAdded
        AddHandler control.ControlRemoved, AddressOf control_ControlRemoved

        For Each childControl As Control In control.Controls
            SubscribeEvents(childControl)
        Next

        If (control.Name = "m_toolstrip") Then
            For Each toolItem As ToolStripItem In m_toolstrip.Items
                AddHandler toolItem.MouseEnter, AddressOf control_MouseEnter
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of SubscribeEvents: walks the same tree and detaches the same handlers, so that a
    ''' removed subtree no longer calls back into this form.
    ''' </summary>
    Private Sub UnsubscribeEvents(ByVal control As Control)

        RemoveHandler control.MouseEnter, AddressOf control_MouseEnter
        RemoveHandler control.ControlAdded, AddressOf control_ControlAdded
        RemoveHandler control.ControlRemoved, AddressOf control_ControlRemoved

        For Each childControl As Control In control.Controls
            UnsubscribeEvents(childControl)
        Next

        If (control.Name = "m_toolstrip") Then
            For Each toolItem As ToolStripItem In m_toolstrip.Items
                RemoveHandler toolItem.MouseEnter, AddressOf control_MouseEnter
            Next
        End If
    End Sub

    Private Sub control_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        SubscribeEvents(e.Control)
    End Sub

    Private Sub control_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        UnsubscribeEvents(e.Control)
    End Sub

    ''' <summary>
    ''' Hovering over any hooked control activates this form if another window is active, so input
    ''' can go to the form without a click. Toolstrip buttons and text boxes also pull focus onto
    ''' the toolstrip.
    ''' </summary>
    Private Sub control_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not GetActiveWindow.Equals(Me.Handle) Then
            Me.Activate()
        End If

        If TypeOf sender Is ToolStripButton OrElse TypeOf sender Is ToolStripTextBox Then
            m_toolstrip.Focus()
        End If
    End Sub

    Private Sub FormEditSectionSurfaces_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        If Not GetActiveWindow.Equals(Me.Handle) Then
            Me.Activate()
        End If
    End Sub

    'Return focus to the drawing when the cursor leaves the edit form.
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' A hidden form is skipped. Focus goes back to the drawing only when this form is active
        ' and the cursor sits outside its desktop bounds; together with the MouseEnter handlers
        ' this makes focus follow the mouse between form and drawing.
        If Me.Visible.Equals(False) Then Return
        If GetActiveWindow.Equals(Me.Handle) Then


            If Me.DesktopBounds.Contains(Control.MousePosition).Equals(False) Then
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Creates the five tab-page user controls in code, docks each to fill its page, and hooks
    ''' their mouse events. Their m_parent back-reference is set later, in the Editor property
    ''' setter.
    ''' </summary>
    Sub initializeControls()
        ControlDetectOpenSurfaces = New ControlDetectOpenSurfaces()
        ControlEditInSection = New ControlEditInSection()
        ControlBatchExtendAcrossSections = New ControlBatchExtendAcrossSections()
        ControlBatchMergeAcrossSections = New ControlBatchMergeAcrossSections()
        ControlCopySurface = New ControlCopySurface()

        TabPageDetectOpenSurfaces.Controls.Add(ControlDetectOpenSurfaces)
        ControlDetectOpenSurfaces.Location = New Point(0, 0)
        ControlDetectOpenSurfaces.Name = "ControlDetectOpenSurfaces"
        ControlDetectOpenSurfaces.Size = New Size(382, 368)
        ControlDetectOpenSurfaces.TabIndex = 0
        ControlDetectOpenSurfaces.Dock = DockStyle.Fill
        ControlDetectOpenSurfaces.Parent = Me.TabPageDetectOpenSurfaces

        TabPageEditInSection.Controls.Add(ControlEditInSection)
        ControlEditInSection.Location = New Point(0, 0)
        ControlEditInSection.Name = "ControlEditInSection"
        ControlEditInSection.Size = New Size(382, 368)
        ControlEditInSection.TabIndex = 0
        ControlEditInSection.Dock = DockStyle.Fill
        ControlEditInSection.Parent = Me.TabPageEditInSection

        TabPageBatchExtendAcrossSections.Controls.Add(ControlBatchExtendAcrossSections)
        ControlBatchExtendAcrossSections.AutoScroll = True
        ControlBatchExtendAcrossSections.AutoSize = True
        ControlBatchExtendAcrossSections.Location = New Point(0, 0)
        ControlBatchExtendAcrossSections.Name = "ControlBatchExtendAcrossSections"
        ControlBatchExtendAcrossSections.Size = New Size(382, 368)
        ControlBatchExtendAcrossSections.TabIndex = 0
        ControlBatchExtendAcrossSections.Dock = DockStyle.Fill
        ControlBatchExtendAcrossSections.Parent = Me.TabPageBatchExtendAcrossSections

        TabPageCopySurface.Controls.Add(ControlCopySurface)
        ControlCopySurface.Location = New Point(0, 0)
        ControlCopySurface.Name = "ControlCopySurface"
        ControlCopySurface.Size = New Size(382, 368)
        ControlCopySurface.TabIndex = 0
        ControlCopySurface.Dock = DockStyle.Fill
        ControlCopySurface.Parent = Me.TabPageCopySurface

        TabPageBatchMergeAcrossSections.Controls.Add(ControlBatchMergeAcrossSections)
        ControlBatchMergeAcrossSections.Location = New Point(0, 0)
        ControlBatchMergeAcrossSections.Name = "ControlBatchMergeAcrossSections"
        ControlBatchMergeAcrossSections.Size = New Size(382, 368)
        ControlBatchMergeAcrossSections.TabIndex = 0
        ControlBatchMergeAcrossSections.Dock = DockStyle.Fill
        ControlBatchMergeAcrossSections.Parent = Me.TabPageBatchMergeAcrossSections

        SubscribeEvents(ControlDetectOpenSurfaces)
        SubscribeEvents(ControlEditInSection)
        SubscribeEvents(ControlBatchExtendAcrossSections)
        SubscribeEvents(ControlBatchMergeAcrossSections)
        SubscribeEvents(ControlCopySurface)

    End Sub

    ''' <summary>
    ''' Centers the wait panel horizontally and places its top two panel heights above the tab
    ''' control's bottom edge. For example, a tab control at Top 100 with Height 400 and a 50-pixel
    ''' panel gives Top 400. The panel then shows "initializing" while Load runs.
    ''' </summary>
    Private Sub InitWaitDisplay()
        PanelWait.Left = 0.5 * (Me.Width - PanelWait.Width)
        PanelWait.Top = TabControlOperations.Top + TabControlOperations.Height - PanelWait.Height - PanelWait.Height
        PanelWait.BringToFront()
        SetWaitDisplay(True, "initializing")
    End Sub

    ''' <summary>
    ''' Shows or hides the wait panel and switches the cursor between wait and default. When
    ''' CheckVisible is True the call only updates a panel that is already visible, so a label
    ''' change cannot pop the panel up.
    ''' </summary>
    Public Sub SetWaitDisplay(ByVal Show As Boolean, _
                            ByVal Label As String, _
                            Optional ByVal CheckVisible As Boolean = False)
        If CheckVisible Then If PanelWait.Visible.Equals(False) Then Return
        Me.Cursor = If(Show, Cursors.WaitCursor, Cursors.Default)
        If Show.Equals(False) Then
            PanelWait.Visible = False
            PanelWait.Refresh()
            Return
        End If
        LabelWait.Text = "... " + Label + " ..."
        LabelWait.Refresh()
        If Show Then
            PanelWait.Visible = True
            PanelWait.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Lays out the apply-to row. For option 1 (a station range) the end-station combo is shown and
    ''' the options combo shrinks to end 6 pixels before it. For every other option the end combo is
    ''' hidden and the options combo widens to reach the end combo's right edge. An end station
    ''' earlier than the current station is moved up to match it, but only while both lists hold the
    ''' same stations.
    ''' </summary>
    Private Sub EnableStationRange()

        If cbStationOptions.SelectedIndex = 0 Then
            cbStationEnd.Visible = False
            cbStationOptions.Width = cbStationEnd.Location.X - cbStationOptions.Location.X + cbStationEnd.Width
        ElseIf cbStationOptions.SelectedIndex = 1 Then
            cbStationOptions.Width = cbStationEnd.Location.X - cbStationOptions.Location.X - 6
            If cbStationEnd.Items.Count = ComboBoxStation.Items.Count AndAlso cbStationEnd.Items.Count > 0 AndAlso cbStationEnd.SelectedIndex < ComboBoxStation.SelectedIndex Then
                cbStationEnd.SelectedIndex = ComboBoxStation.SelectedIndex
            End If
            cbStationEnd.Visible = True
        Else
            cbStationEnd.Visible = False
            cbStationOptions.Width = cbStationEnd.Location.X - cbStationOptions.Location.X + cbStationEnd.Width
        End If
    End Sub

    ''' <summary>
    ''' Stores the editor only when not Nothing. On the first assignment before the form has a
    ''' window handle, reading Handle forces the handle into existence and each tab control gets
    ''' this form as its parent. Load later relies on m_editor through
    ''' InitializeChildren_ParentForm, so the property must be set before the form is shown.
    ''' </summary>
    Public Property Editor() As Editor
        Get
            Return m_editor
        End Get
        Set(ByVal value As Editor)
            If (value IsNot Nothing) Then
                m_editor = value
                If Not Me.IsHandleCreated Then
                    Dim p As IntPtr = Me.Handle
                    Me.ControlDetectOpenSurfaces.m_parent = Me
                    Me.ControlEditInSection.m_parent = Me
                    Me.ControlBatchExtendAcrossSections.m_parent = Me
                    Me.ControlCopySurface.m_parent = Me
                    Me.ControlBatchMergeAcrossSections.m_parent = Me
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property NewSurfaceForm() As FormNewSurface
        Get
            Return m_formNewSurface
        End Get
    End Property


    Public Property PreviewMode() As Boolean
        Get
            Return m_PreviewMode
        End Get
        Set(ByVal Value As Boolean)
            m_PreviewMode = Value
        End Set
    End Property
#End Region

#Region " Private methods "

    ''' <summary>
    ''' Order matters here. Row positions are captured before any layout change, helper forms are
    ''' created before InitializeChildren_ParentForm can use them, and the stored zoom (clamped to
    ''' 0.5 through 5.0) and preview delay (clamped to 0.1 through 10.0) are read from the settings
    ''' store. For example, a stored zoom of "7" becomes 5.00.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitWaitDisplay()

        SourceTop = cbSourceSurface.Location.Y
        SourceTwoTop = cbSourceTwoSurface.Location.Y
        DestinationTop = cbDestinationSurface.Location.Y
        ApplyTop = cbStationOptions.Location.Y
        m_formNewSurface = New FormNewSurface(Me)

        m_formPickSampleLineGroup = New FormPickSampleLineGroup(Me)
        m_svZoom = Math.Max(Math.Min(CDbl(GetSetting("BC_SSE", "Defaults", "SectionViewZoomScale", "1.0")), 5.0), 0.5)
        m_txtZoom.Text = m_svZoom.ToString("0.00")
        InitializeChildren_ParentForm()
        m_dlgProgress = New ProgressDlg()
        m_dlgProgress.setParent(Me)
        m_dlgProgress.setMin(0)
        m_dlgProgress.setMax(0)
        m_dlgProgress.setDelay = Math.Max(Math.Min(CDbl(GetSetting("BC_SSE", "Defaults", "PreviewSpeed", "1.0")), 10.0), 0.1)
        SetWaitDisplay(False, "...")
    End Sub

    ''' <summary>
    ''' Re-centers the wait panel now that the final size is known, and starts the focus timer only
    ''' once the form is on screen.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        PanelWait.Left = 0.5 * (Me.Width - PanelWait.Width)
        PanelWait.Top = TabControlOperations.Top + TabControlOperations.Height - PanelWait.Height - PanelWait.Height
        Timer.Enabled = True
    End Sub


    ''' <summary>
    ''' Runs the unsaved-edit check only for a user-initiated close that has not already been
    ''' checked. A Cancel answer sets e.Cancel. Zoom and preview speed are saved either way.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not m_exitCheckDone Then
            SetWaitDisplay(True, "cleaning up")

            Timer.Enabled = False
            If e.CloseReason = CloseReason.UserClosing Then
                m_editor.EditorClose = True

                If m_exitCheckDone = False Then
                    e.Cancel = Not OkayToLeaveEdit()
                    m_exitCheckDone = True
                End If
            End If

        End If
        SetWaitDisplay(True, "exiting")

        SaveSetting("BC_SSE", "Defaults", "SectionViewZoomScale", m_svZoom.ToString("0.00"))
        SaveSetting("BC_SSE", "Defaults", "PreviewSpeed", m_dlgProgress.setDelay.ToString("0.0"))

        ' A cancelled close undoes the closing state and re-arms the check for the next attempt. A
        ' real close puts back the CVPORT and UCS captured on the first station change, ignoring
        ' AutoCAD errors if that viewport no longer exists.
        If e.Cancel Then
            m_editor.EditorClose = False
            SetWaitDisplay(False, "")
            Timer.Enabled = True
            m_exitCheckDone = False
        Else
            'reset to last cvport
            Try
                If m_currentCVPORT IsNot Nothing Then
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CVPORT", m_currentCVPORT)
                    DocumentEditor.CurrentUserCoordinateSystem = m_saveUCS
                End If
            Catch ex As ACAD_Runtime.Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts the active document's name in the caption whenever the form gains focus for a different
    ''' drawing than last time.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If Me.ContainsFocus Then

            If m_docName <> m_editor.Document.Name Then
                m_docName = m_editor.Document.Name
                Me.Text = FriendlyAppName & " - " & m_docName

            End If
        End If
    End Sub

    ''' <summary>
    ''' The alignment combo is loaded first because selecting index 0 fires
    ''' ComboBoxAlignment_SelectedIndexChanged. That handler initializes the current section surface
    ''' info and station list, and the sample line's section count read on the next lines depends on
    ''' it. The three surface combos request indices 0, 1 and the last section's index;
    ''' LoadSurfaceComboBoxes clamps each to the list size.
    ''' </summary>
    Private Sub InitializeChildren_ParentForm()

        LoadComboBoxAlignment(ComboBoxAlignment, 0)

        Me.ControlDetectOpenSurfaces.InitializeChildren()
        Dim comboBoxSurfaces = New ComboBox() {cbSourceSurface, cbSourceTwoSurface, cbDestinationSurface}
        Dim selectedIndicies = New Integer() {0, 1, Me.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections.Count - 1}
        LoadSurfaceComboBoxes(comboBoxSurfaces, selectedIndicies)

        cbStationOptions.SelectedIndex = 0
        EnableStationRange()

        EnableChildren(True)
        EnableSurfaceControls(OperationTabIndex.Detect)

    End Sub

    ''' <summary>
    ''' Disables or re-enables the shared controls and the form's control box around long
    ''' operations. On enabling, only the selected tab's control refreshes its own enabled state.
    ''' </summary>
    Private Sub EnableChildren(ByVal enabled As Boolean)
        Me.ControlBox = enabled

        LabelAlignment.Enabled = enabled
        ComboBoxAlignment.Enabled = enabled
        cbSLG.Enabled = enabled
        LabelStation.Enabled = enabled
        ComboBoxStation.Enabled = enabled
        TabControlOperations.Enabled = enabled
        ButtonClose.Enabled = enabled
        If enabled Then
            If IsTabPageSelected(OperationTabIndex.Detect) Then
                Me.ControlDetectOpenSurfaces.EnableChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.Edit) Then
                Me.ControlEditInSection.EnableEditChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.Extend) Then
                Me.ControlBatchExtendAcrossSections.EnableChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.Merge) Then
                Me.ControlBatchMergeAcrossSections.EnableChildren()
            ElseIf IsTabPageSelected(OperationTabIndex.CopySurface) Then
                Me.ControlCopySurface.EnableChildren()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Closes with the Cancel choice removed from the unsaved-edit prompt, because the flag is read
    ''' by OkayToLeaveEdit during Close. The flag is cleared again afterwards.
    ''' </summary>
    Friend Sub ForceToClose()
        m_documentToBeClosed = True
        Me.Close()
        m_documentToBeClosed = False
    End Sub

    ''' <summary>
    ''' Only the range option (index 1) requires an end station. For other options the row needs no
    ''' check.
    ''' </summary>
    Friend Function ValidateApplyOptionControls() As Boolean

        If cbStationOptions.SelectedIndex = 1 Then
            If ValidateComboBox(cbStationEnd, "No station selected, please select a station.") = False Then Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Runs the base validation first, then requires both an alignment and a station to be chosen.
    ''' The first failure shows its message, focuses that combo and stops.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean

        If Not MyBase.ValidateChildren Then Return False

        If ValidateComboBox(ComboBoxAlignment, _
                                     "No alignment selected, " + _
                                     "please select an alignment.") = False Then Return False

        If ValidateComboBox(ComboBoxStation, _
                                     "No station selected, " + _
                                     "please select a station.") = False Then Return False
        Return True


    End Function

    Public Function IsTabPageSelected(ByVal opTabIndex As OperationTabIndex) As Boolean
        Return opTabIndex = TabControlOperations.SelectedIndex
    End Function

    ''' <summary>
    ''' Takes the current selection from the polyline manager. A result of 0 means nothing valid,
    ''' more than 1 means several objects, and 1 counts only with a polyline. For any failure the
    ''' user is asked to pick one polyline (not a breakline) in the drawing. The return can still be
    ''' Nothing if that pick also fails, and objId is updated only by a successful pick.
    ''' </summary>
    Friend Function GetSelectedPolyline(ByVal Unselect As Boolean, ByRef objId As Autodesk.AutoCAD.DatabaseServices.ObjectId) As Autodesk.AutoCAD.DatabaseServices.Polyline

        ' Select a polyline or breakline in the section view
        '  if more than one in selection set, clean it up
        ' and let user select only one
        Dim sResultId As Integer
        Dim sPoly As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing
        sResultId = m_editor.PolylineManager.GetSelectedPolyline(sPoly, objId, Unselect)

        Dim sResultMessage As String = " - select a single polyline in the section view."

        If sResultId = 0 Then
            sResultMessage = "No valid selection" + sResultMessage
        ElseIf sResultId > 1 Then
            sResultMessage = "Multiple objects selected" + sResultMessage
        ElseIf sResultId = 1 Then
            If sPoly Is Nothing Then
                sResultMessage = "No polyline selected" + sResultMessage
            Else
                sResultMessage = ""
            End If
        Else
            sResultMessage = ""
        End If

        ' prompt user to select a polyline
        '  escape by now or if no or multiple polylines selected
        If sResultMessage.Length > 0 Then
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
            Dim sTempResultId As Integer
            Dim sTempAcadEntity As Autodesk.AutoCAD.Interop.Common.AcadEntity = Nothing
            Dim sTempEntity As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing
            sTempResultId = m_editor.PolylineManager.SelectSectionPolylineOrBreaklineByPick(False, sTempAcadEntity, sTempEntity)
            If sTempResultId = 1 Then
                sPoly = CType(sTempEntity, Autodesk.AutoCAD.DatabaseServices.Polyline)
                objId = sPoly.ObjectId
            ElseIf sTempResultId = 0 Then
                Dim NoSelectionMessage As String = "No valid selection - select a single polyline in the section view."
                ShowMessageOkError(NoSelectionMessage, Nothing)
            End If
        End If

        Return sPoly

    End Function

    ''' <summary>
    ''' Repeats picks until the user settles. A layer name on a lightweight polyline, or the surface
    ''' of a section-based section, yields a surface name, which is accepted only if it looks
    ''' section-based. Yes to the confirm dialog returns it, No picks again, and any other answer
    ''' returns an empty string. A failed pick also returns an empty string.
    ''' </summary>
    Public Function SelectSurfacePolylineOrBreakline(ByVal selectBreakline As Boolean, ByRef selectedAcadEntity As Autodesk.AutoCAD.Interop.Common.AcadEntity, ByRef selectedEntity As Autodesk.AutoCAD.DatabaseServices.Entity) As String
        Dim selectionDone As Boolean
        Dim selectedSurfaceName As String = String.Empty

        selectionDone = False
        Dim promptedIndex As Integer
        Dim dlgResult As DialogResult

        ' The loop continues while selectionDone is False. Yes returns the name, No picks again, and
        ' any other answer returns an empty name.
        While selectionDone = False

            promptedIndex = m_editor.PolylineManager.SelectSectionPolylineOrBreaklineByPick(selectBreakline, _
                        selectedAcadEntity, selectedEntity)
            selectedSurfaceName = String.Empty

            If promptedIndex = 1 Then

                ' check what object was picked from the callback
                '  is passed back in selectedObject
                If selectedAcadEntity IsNot Nothing Then
                    If TypeOf selectedAcadEntity Is Autodesk.AutoCAD.Interop.Common.AcadLWPolyline Then

                        ' section polyline 
                        UtilitySectionSurface.GetSectionBasedSurfaceName(selectedAcadEntity.Layer, selectedSurfaceName)

                    ElseIf TypeOf selectedAcadEntity Is AeccSection Then

                        ' user picked a section breakline
                        '  get the surface name from the section
                        Dim picksection As AeccSection = selectedAcadEntity
                        If m_editor.SectionManager.IsSectionSurfaceBased(picksection) Then
                            selectedSurfaceName = picksection.Surface.Name
                        Else
                            ShowMessageOkError(picksection.Surface.Name & " is not a section based surface.", Nothing)
                        End If

                    End If
                End If

                If UtilitySectionSurface.IsSectionBasedSurfaceName(selectedSurfaceName) = True Then
                    Dim confirmAction As New DialogConfirmAction
                    confirmAction.ActionId = ActionId.PolylineHasBeenSelected
                    confirmAction.Message = "Select '" + selectedSurfaceName + "' ?"
                    dlgResult = confirmAction.ShowDialog(Me)

                    If dlgResult = DialogResult.Yes Then
                        selectionDone = True
                    ElseIf dlgResult = DialogResult.No Then
                        selectionDone = False
                    Else
                        selectedSurfaceName = String.Empty
                        selectionDone = True
                    End If
                Else
                    ' An unrecognized object clears the name and leaves selectionDone False, so
                    ' the loop prompts for another pick.
                    ShowMessageOkError("No valid object selected, please select a section " + If(selectBreakline, "breakline.", " polyline."), Nothing)
                    selectedSurfaceName = String.Empty
                End If
            Else
                ' no polyline selected
                ShowMessageOkError("No object selected.", Nothing)
                selectionDone = True
            End If

        End While


        Return selectedSurfaceName
    End Function

    ''' <summary>
    ''' Disables the form while the user picks in the drawing. The combo text changes only for a
    ''' valid section-based name that differs from the current text, which avoids a needless change
    ''' event. AutoCAD errors are logged rather than raised, and the form is re-enabled either way.
    ''' </summary>
    Friend Sub SelectSurfaceByPick(ByVal selectBreakline As Boolean, ByVal comboBoxSurface As System.Windows.Forms.ComboBox)

        EnableChildren(False)
        Try

            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

            Dim selectedAcadEntity As Autodesk.AutoCAD.Interop.Common.AcadEntity = Nothing
            Dim selectedEntity As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing
            Dim selectedSurfaceName As String

            selectedSurfaceName = SelectSurfacePolylineOrBreakline(selectBreakline, selectedAcadEntity, selectedEntity)
            If (UtilitySectionSurface.IsSectionBasedSurfaceName(selectedSurfaceName) = True) Then
                If selectedSurfaceName <> comboBoxSurface.Text Then
                    comboBoxSurface.Text = selectedSurfaceName
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.eMessageTypeError, "FormEditSectionSurfaces.SelectSurfaceName", ex.Message)
        End Try

        EnableChildren(True)

    End Sub

    ''' <summary>
    ''' With no pending modifications it returns True at once. Otherwise Yes rebuilds the section
    ''' surfaces, No discards the edits, and Cancel (allowed unless ForceToClose is running) returns
    ''' False. Whenever leaving is allowed, the temporary section polylines are removed and a regen
    ''' is sent so the drawing shows the cleaned state.
    ''' </summary>
    Public Function OkayToLeaveEdit() As Boolean


        OkayToLeaveEdit = True ' true = all ok

        If m_editor.SectionManager.SectionModified Then

            Dim dlgConfirm As New DialogConfirmAction()
            dlgConfirm.CancelAllowed = Not m_documentToBeClosed

            Dim dlgResult As DialogResult = dlgConfirm.ShowDialog(Me)
            If dlgResult = Windows.Forms.DialogResult.Yes Then
                m_editor.SectionManager.RebuildCurrentSectionSurfaces()
                OkayToLeaveEdit = True
            ElseIf dlgResult = Windows.Forms.DialogResult.No Then
                OkayToLeaveEdit = True
            Else
                OkayToLeaveEdit = False
            End If
        End If

        ' Done, delete all polylines in this section
        If OkayToLeaveEdit = True Then
            m_editor.SectionManager.CleanCurrentSectionSurfaces("", False, True)
            m_editor.Document.SendCommand("_regen ")
        End If

    End Function
#End Region

#Region "Form Control"
    ''' <summary>
    ''' Repeat events for the same index are ignored. The sample line and section view group names
    ''' come back through the ByRef arguments, and section views are adjusted for the chosen
    ''' alignment. Only for a real selection (index 0 or more) is the current section surface info
    ''' re-initialized and the station list reloaded, which selects station 0.
    ''' </summary>
    Private Sub ComboBoxAlignment_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxAlignment.SelectedIndexChanged

        If m_currAlignmentIndex = ComboBoxAlignment.SelectedIndex Then Exit Sub

        m_currAlignmentIndex = ComboBoxAlignment.SelectedIndex


        Dim SampleLineGroupName As String = ""
        Dim SectionViewGroupName As String = ""
        Dim LastGroups As List(Of String) = Me.Editor.SectionManager.GetSampleLineGroups(ComboBoxAlignment.Text, SampleLineGroupName, SectionViewGroupName)


        m_editor.SectionManager.ModifySectionViews(ComboBoxAlignment.Text)


        If m_currAlignmentIndex >= 0 Then

            Dim sectSurfInfoAlignment As AeccAlignment = m_editor.GetAlignment(ComboBoxAlignment.Text)

            m_editor.SectionManager.CurrentSectionSurfaceInfo.Initialize(sectSurfInfoAlignment, Nothing, SampleLineGroupName, SectionViewGroupName)
            ' The tooltip names the sample line group and adds a second line for the section view
            ' group only when that name is not empty.
            Dim AlignmentToolTip As String = " sample line group = " & SampleLineGroupName & If(SectionViewGroupName.Equals(""), SectionViewGroupName, vbLf & " section view group = " & SectionViewGroupName)

            ToolTipSSE.SetToolTip(ComboBoxAlignment, AlignmentToolTip)
            LoadComboBoxStation(0, 0)

        End If
    End Sub

    ''' <summary>
    ''' Moving to a new station sets it as the current sample line. Outside edit mode the old
    ''' section polylines are cleaned. The first visit records CVPORT and UCS; later visits reapply
    ''' that viewport, re-capturing if it fails. The view then zooms to the section view's bounding
    ''' box, applies the relative zoom (2.0 shows features twice as large), and sets the UCS.
    ''' </summary>
    Private Sub ComboBoxStation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxStation.SelectedIndexChanged
        ' Station selection index changed, reload section surfaces

        If m_currStationIndex = ComboBoxStation.SelectedIndex Then Exit Sub
        m_currStationIndex = ComboBoxStation.SelectedIndex
        If m_currStationIndex < 0 Then Exit Sub
        Dim sectSurfInfoSampleLines As AeccSampleLines = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines
        Dim sampleLine As AeccSampleLine = sectSurfInfoSampleLines.Item(m_currStationIndex)
        If m_editor.SectionManager.CurrentSectionSurfaceInfo.SetSampleLine(sampleLine) Then

            If m_editor.IsSectionEditMode = False Then
                m_editor.SectionManager.CleanCurrentSectionSurfaces("", False, False)
            End If

            If m_currentCVPORT Is Nothing Then
                m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")  'save cvport for now
                m_saveUCS = DocumentEditor.CurrentUserCoordinateSystem
            Else
                'set cvport so that we can do the zoomwindow
                Try
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CVPORT", m_currentCVPORT)
                Catch ex As ACAD_Runtime.Exception
                    m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")  'save cvport for now
                    m_saveUCS = DocumentEditor.CurrentUserCoordinateSystem
                End Try

            End If

            Dim point1 As Object = Nothing
            Dim point2 As Object = Nothing
            m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.GetBoundingBox(point1, point2)
            m_editor.Document.Application.ZoomWindow(point1, point2)
            If Not m_svZoom = 1 Then
                m_editor.Document.Application.ZoomScaled(m_svZoom, Autodesk.AutoCAD.Interop.Common.AcZoomScaleType.acZoomScaledRelative)
            End If
            SetSectionViewUCS()

        Else
            ' move forward or skip this rec

            If m_currStationIndex < ComboBoxStation.Items.Count - 1 Then
                ComboBoxStation.SelectedIndex = m_currStationIndex + 1
                Exit Sub
            Else
                Dim smIdx As Integer = sectSurfInfoSampleLines.Count - 1
                While smIdx >= 0
                    If sectSurfInfoSampleLines.Item(smIdx).SectionViews.Count > 0 Then
                        ComboBoxStation.SelectedIndex = smIdx
                        Exit While
                    End If
                    smIdx = smIdx - 1
                End While
                If smIdx < 0 Then
                    ShowMessageOkError("No valid stations, no section views found.", Nothing)
                    Exit Sub
                End If
            End If
        End If

        ' Only the Edit tab loads the station's section surfaces as editable polylines and
        ' refreshes its buttons when edits are pending. The other tabs need nothing per station.
        If IsTabPageSelected(OperationTabIndex.Edit) Then
            m_editor.SectionManager.LoadCurrentSectionSurfaces("")
            If m_editor.SectionManager.SectionModified Then
                m_editor.EditForm.ControlEditInSection.EnableEditChildren()
            End If

        ElseIf IsTabPageSelected(OperationTabIndex.Extend) Then


        ElseIf IsTabPageSelected(OperationTabIndex.Merge) Then

        ElseIf IsTabPageSelected(OperationTabIndex.CopySurface) Then

        End If


        ' Keeps the range end from falling before the new start station while both combos list the
        ' same stations.
        If cbStationEnd.Items.Count = ComboBoxStation.Items.Count AndAlso cbStationEnd.SelectedIndex < ComboBoxStation.SelectedIndex Then
            cbStationEnd.SelectedIndex = ComboBoxStation.SelectedIndex
        End If


        If PreviewMode = False Then
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        End If


    End Sub

    ''' <summary>
    ''' Steps backward with wraparound: with 5 stations, Back from index 0 selects 4. Next mirrors
    ''' this, so index 4 wraps to 0. Each change runs the full station handler.
    ''' </summary>
    Private Sub ButtonBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click

        If ComboBoxStation.SelectedIndex = 0 Then
            ComboBoxStation.SelectedIndex = ComboBoxStation.Items.Count - 1
        Else
            ComboBoxStation.SelectedIndex = ComboBoxStation.SelectedIndex - 1
        End If

    End Sub

    Private Sub ButtonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        'Next click from Station combobox

        If ComboBoxStation.SelectedIndex = ComboBoxStation.Items.Count - 1 Then
            ComboBoxStation.SelectedIndex = 0
        Else
            ComboBoxStation.SelectedIndex = ComboBoxStation.SelectedIndex + 1
        End If

    End Sub

    ''' <summary>
    ''' Asks about unsaved edits before closing. On success the flag tells FormClosing not to ask
    ''' again. On refusal the closing state, wait panel and focus timer are restored.
    ''' </summary>
    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonClose.Click


        Timer.Enabled = False
        SetWaitDisplay(True, "cleaning up")
        m_editor.EditorClose = True

        If OkayToLeaveEdit() Then
            m_exitCheckDone = True
            Me.Close()

        Else

            m_editor.EditorClose = False
            SetWaitDisplay(False, "")
            Timer.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' A tab switch is refused when section edits are pending and the user cancels the save prompt.
    ''' Yes or No lets it proceed after cleanup.
    ''' </summary>
    Private Sub TabControlOperations_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControlOperations.Deselecting

        TabControlOperations.Refresh()
        If (m_editor.SectionManager.SectionModified AndAlso Not OkayToLeaveEdit()) Then
            e.Cancel = True
        End If
        Return
    End Sub

    ''' <summary>
    ''' Each tab switch clears the section polylines left by the previous tab, re-initializes the
    ''' new tab's control (the copy tab has no initializer here) and lays out the shared surface
    ''' rows for it. Focus then returns to the drawing.
    ''' </summary>
    Private Sub TabControlOperations_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlOperations.SelectedIndexChanged

        TabControlOperations.Refresh()
        If IsTabPageSelected(OperationTabIndex.Edit) Then

            EnableSurfaceControls(OperationTabIndex.Edit)
            'refresh
            Me.ControlEditInSection.Refresh()
            m_editor.SectionManager.CleanCurrentSectionSurfaces("", False, False)
            Me.ControlEditInSection.InitializeChildren()

        Else

            m_editor.SectionManager.CleanCurrentSectionSurfaces("", False, False)
            If IsTabPageSelected(OperationTabIndex.Extend) Then
                Me.ControlBatchExtendAcrossSections.InitializeChildren()
                EnableSurfaceControls(OperationTabIndex.Extend)
            ElseIf IsTabPageSelected(OperationTabIndex.Merge) Then
                Me.ControlBatchMergeAcrossSections.InitializeChildren()
                EnableSurfaceControls(OperationTabIndex.Merge)
            ElseIf IsTabPageSelected(OperationTabIndex.CopySurface) Then
                EnableSurfaceControls(OperationTabIndex.CopySurface)
            ElseIf IsTabPageSelected(OperationTabIndex.Detect) Then
                Me.ControlDetectOpenSurfaces.InitializeChildren()
                EnableSurfaceControls(OperationTabIndex.Detect)
            End If

        End If

        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
    End Sub

    ''' <summary>
    ''' Relabels and repositions the shared surface rows for a tab. Detect hides destination and
    ''' apply rows. Edit also hides the source row. Extend and Copy move the destination row up to
    ''' the second-source row and put the apply row 8 pixels below the original destination row.
    ''' Merge shows the second source. All positions start from the row Tops captured in Load, so
    ''' repeated calls do not drift.
    ''' </summary>
    Public Sub EnableSurfaceControls(ByVal TabIndex As OperationTabIndex)

        Dim EnableSourcesAndDestination As Boolean = False
        Dim EnableDestination As Boolean = True
        Dim EnableApply As Boolean = True

        Dim broader As Integer
        Dim destinationLeft As Integer
        Dim irow As Integer
        Dim sProperty As String = "Source surface:"
        Dim dProperty As String = "Destination surface:"
        Dim EnableSourceTwo As Boolean = False
        EnableDestination = True
        EnableApply = True
        sProperty = "Source surface:"
        dProperty = "Destination surface:"
        broader = cbDestinationSurface.Width
        irow = SourceTop
        Dim irowsecondsource As Integer = SourceTwoTop
        destinationLeft = DestinationTop
        Dim destinationrow As Integer = DestinationTop
        Dim applyrow As Integer = ApplyTop
        ' Lets pending paint and input messages run before and after the relayout.
        Application.DoEvents()

        Select Case TabIndex

            Case OperationTabIndex.Detect

                sProperty = "Original ground surface:"
                EnableDestination = False
                EnableApply = False

            Case OperationTabIndex.Edit

                sProperty = "Selected surface:"
                EnableDestination = False
                EnableApply = False
                EnableSourcesAndDestination = True

            Case OperationTabIndex.Extend

                sProperty = "Trim/extend/repair:"
                dProperty = "Boundary surface:"
                applyrow = destinationrow + 8
                destinationrow = irowsecondsource
                destinationLeft = destinationrow

            Case OperationTabIndex.CopySurface

                applyrow = destinationrow + 8
                destinationrow = irowsecondsource
                destinationLeft = destinationrow

            Case OperationTabIndex.Merge

                EnableSourceTwo = True
                sProperty = "Source surface 1:"
                dProperty = "Merged surface:"

        End Select

        LabelSource.Text = sProperty
        LabelSource.Visible = EnableSourcesAndDestination.Equals(False)
        cbSourceSurface.Visible = EnableSourcesAndDestination.Equals(False)
        ButtonSourcePick.Visible = EnableSourcesAndDestination.Equals(False)
        LabelSourceTwo.Visible = EnableSourceTwo
        cbSourceTwoSurface.Visible = EnableSourceTwo
        ButtonSourceTwoPick.Visible = EnableSourceTwo

        LabelDestination.Visible = EnableDestination
        cbDestinationSurface.Visible = EnableDestination
        ButtonDestinationPick.Visible = EnableDestination
        ButtonDestinationNew.Visible = EnableDestination
        LabelDestination.Text = dProperty
        LabelDestination.Enabled = True
        cbDestinationSurface.Enabled = True
        ButtonDestinationPick.Enabled = True
        ButtonDestinationNew.Enabled = True
        LabelDestination.Location = New Point(LabelDestination.Location.X, destinationrow + 3)
        cbDestinationSurface.Location = New Point(cbDestinationSurface.Location.X, destinationrow)
        ButtonDestinationPick.Location = New Point(ButtonDestinationPick.Location.X, destinationrow - 1)
        ' destinationLeft holds a Y coordinate. It equals the destination row's Top except for
        ' Extend and Copy, where both move to the second-source row.
        ButtonDestinationNew.Location = New Point(ButtonDestinationNew.Location.X, destinationLeft - 1)


        LabelApply.Visible = EnableApply
        cbStationOptions.Visible = EnableApply
        ' The end-station combo is shown only when the apply row is visible and the range option
        ' (index 1) is chosen.
        cbStationEnd.Visible = EnableApply And cbStationOptions.SelectedIndex = 1

        LabelApply.Location = New Point(LabelApply.Location.X, applyrow + 3)
        cbStationOptions.Location = New Point(cbStationOptions.Location.X, applyrow)
        cbStationEnd.Location = New Point(cbStationEnd.Location.X, applyrow)

        Application.DoEvents()
        Return
    End Sub


    ''' <summary>
    ''' Refreshes the editor's sampled-source data before listing the valid alignments. A requested
    ''' index outside the list selects nothing (-1). Setting SelectedIndex fires the alignment
    ''' change handler whenever the index differs from the last one handled.
    ''' </summary>
    Public Sub LoadComboBoxAlignment(ByVal comboBoxAlignment As ComboBox, Optional ByVal selectedIndex As Integer = 0)

        comboBoxAlignment.Items.Clear()

        m_editor.CheckSampledSources()

        For Each aligName As String In m_editor.ValidAlignments
            comboBoxAlignment.Items.Add(aligName)
        Next


        Dim numAlignments As Integer = comboBoxAlignment.Items.Count
        If selectedIndex >= 0 AndAlso selectedIndex < numAlignments Then
            comboBoxAlignment.SelectedIndex = selectedIndex
        Else
            comboBoxAlignment.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Every combo receives the same list of section-based surface names. Each requested index is
    ''' clamped into range: with 2 surfaces, a request of 4 becomes 1 and -1 becomes 0. An empty
    ''' list leaves the combo at -1. AutoCAD errors are swallowed, which can leave the combos
    ''' cleared.
    ''' </summary>
    Public Sub LoadSurfaceComboBoxes(ByVal comboBoxSurfaces() As ComboBox, ByVal selectedIndices() As Integer)
        Try
            Dim sections As AeccSections = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections
            Dim numSurfaceComboBoxes As Integer = comboBoxSurfaces.Count()
            Dim surfaceComboBoxIndex As Integer

            For surfaceComboBoxIndex = 0 To numSurfaceComboBoxes - 1
                Dim comboBoxSurface As ComboBox = comboBoxSurfaces(surfaceComboBoxIndex)
                comboBoxSurface.Items.Clear()
            Next

            For Each surface As AeccSurface In m_editor.Surfaces
                If m_editor.SectionManager.IsSurfaceSectionBased(surface) Then
                    For surfaceComboBoxIndex = 0 To numSurfaceComboBoxes - 1
                        Dim comboBoxSurface As ComboBox = comboBoxSurfaces(surfaceComboBoxIndex)
                        comboBoxSurface.Items.Add(surface.Name)
                    Next
                End If
            Next

            For surfaceComboBoxIndex = 0 To numSurfaceComboBoxes - 1
                Dim comboBoxSurface As ComboBox = comboBoxSurfaces(surfaceComboBoxIndex)
                Dim numSurfaces As Integer = comboBoxSurface.Items.Count
                Dim selectedIndex As Integer = -1
                If (numSurfaces > 0) Then
                    selectedIndex = Math.Max(0, Math.Min(numSurfaces - 1, selectedIndices(surfaceComboBoxIndex)))
                End If
                comboBoxSurface.SelectedIndex = selectedIndex
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try

    End Sub

    ''' <summary>
    ''' Fills the station and end-station combos with the formatted station names of sample lines
    ''' from startIndex onward. m_currStationIndex is reset so that the selection below always runs
    ''' the station handler. An out-of-range selectedIndex picks the last station, or -1 when the
    ''' list is empty. The end combo starts equal to the start.
    ''' </summary>
    Public Sub LoadComboBoxStation(Optional ByVal startIndex As Integer = 0, Optional ByVal selectedIndex As Integer = 0)
        Dim ssi As SectionSurfaceInfo = m_editor.SectionManager.CurrentSectionSurfaceInfo
        Dim sectSurfInfoSampleLines As AeccSampleLines = ssi.SampleLines

        If sectSurfInfoSampleLines Is Nothing Then Exit Sub
        ComboBoxStation.Items.Clear()
        cbStationEnd.Items.Clear()

        Dim stationIndex As Integer

        For stationIndex = startIndex To sectSurfInfoSampleLines.Count - 1
            Dim sampleLine As AeccSampleLine = sectSurfInfoSampleLines.Item(stationIndex)
            Dim stationName As String = m_editor.FormatStationNameWithUnit(ssi.GetStationTextName(sampleLine.Station))
            ComboBoxStation.Items.Add(stationName)
            cbStationEnd.Items.Add(stationName)
        Next

        Dim numStations As Integer = ComboBoxStation.Items.Count
        m_currStationIndex = -1
        If selectedIndex >= 0 AndAlso selectedIndex < numStations Then
            ComboBoxStation.SelectedIndex = selectedIndex
        Else
            ComboBoxStation.SelectedIndex = numStations - 1
        End If
        cbStationEnd.SelectedIndex = ComboBoxStation.SelectedIndex

    End Sub

    ''' <summary>
    ''' Reports an unselected combo (index below 0) with a stop message and moves focus to it so the
    ''' user can fix it.
    ''' </summary>
    Public Function ValidateComboBox(ByVal comboBox As ComboBox, ByVal message As String) As Boolean
        Dim retVal As Boolean = True
        If comboBox.SelectedIndex < 0 Then
            retVal = False
            ShowMessageOkStop(message)
            comboBox.Focus()
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Rejects two combos with the same selected index, such as one surface chosen as both source
    ''' and destination, and focuses the second combo.
    ''' </summary>
    Public Function ValidateComboBoxes(ByVal comboBox1 As ComboBox, ByVal comboBox2 As ComboBox, ByVal message As String) As Boolean
        Dim retVal As Boolean = True
        If comboBox1.SelectedIndex = comboBox2.SelectedIndex Then
            retVal = False
            ShowMessageOkStop(message)
            comboBox2.Focus()
        End If
        Return retVal
    End Function
#End Region



#Region " Import Export buttons"

    Private Sub ButtonExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExport.Click
        ExportSurfaceData()
    End Sub

    Private Sub ButtonImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonImport.Click
        ImportSurfaceData()
    End Sub

    ''' <summary>
    ''' Pending edits are settled first. The user then chooses surfaces and a target file, and only
    ''' the first selected surface is written. The current station is redisplayed afterwards. The
    ''' Finally block re-enables the form even when a dialog is cancelled or an error escapes.
    ''' </summary>
    Public Sub ExportSurfaceData()

        Try
            If Me.OkayToLeaveEdit Then
                Me.Enabled = False
                EnableChildren(False)

                Dim surfaceSelectorForm As New FormSurfaceSelector(Me.Editor)
                Dim dialogResult As DialogResult

                dialogResult = surfaceSelectorForm.ShowDialog()
                If dialogResult = DialogResult.OK Then

                    Dim savedialog As New SaveFileDialog
                    savedialog.Title = "Export Surface File"
                    savedialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                    savedialog.ValidateNames = True

                    dialogResult = savedialog.ShowDialog()
                    If dialogResult = DialogResult.OK Then

                        m_editor.FileManager.ExportSurfaceData(surfaceSelectorForm.SelectedSurfaces(0), savedialog.FileName)

                        ' reload the loaded polyline after import or export
                        LoadCurrentSectionSurfacesAfterImportExport()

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
    ''' Keeps offering the file dialog until a file passes ValidateImportData and contains stations,
    ''' or the user cancels. A valid file is applied as a surface named after the file without its
    ''' extension; the temporary polylines are then cleared and the current station redisplayed. An
    ''' empty file shows a message and the dialog reopens.
    ''' </summary>
    Public Sub ImportSurfaceData()
        Try

            If Me.OkayToLeaveEdit Then
                Me.Enabled = False
                EnableChildren(False)

                Dim openfiledialog As New OpenFileDialog
                openfiledialog.Title = "Import File"
                openfiledialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                openfiledialog.ValidateNames = True

                Dim keepTrying As Boolean = True
                While keepTrying

                    Dim dialogResult As DialogResult
                    dialogResult = openfiledialog.ShowDialog
                    If dialogResult = DialogResult.OK Then
                        ' User chose file, read and parse it

                        m_editor.ImportData = m_editor.FileManager.GetImportData(openfiledialog.FileName)
                        If ValidateImportData() Then

                            If m_editor.ImportData.Keys.Count > 0 Then
                                keepTrying = False
                                m_editor.ImportSurfaceName = IO.Path.GetFileNameWithoutExtension(openfiledialog.FileName)
                                ' Apply
                                Dim applyImportDataOp As New OperationApplyImportData(m_editor)
                                applyImportDataOp.Execute()
                                m_editor.SectionManager.ClearPolylines()

                                ' reload the loaded polyline after import or export
                                LoadCurrentSectionSurfacesAfterImportExport()
                            Else
                                ShowMessageOkError("The file did not contain valid data, please select another file.", Nothing)
                            End If
                        End If

                        Me.Enabled = True
                        EnableChildren(True)
                    Else
                        keepTrying = False
                    End If

                End While

            End If

        Finally
            EnableChildren(True)
            Me.Enabled = True
        End Try

    End Sub


    ''' <summary>
    ''' Re-applies the station currently selected without going through the change handler, whose
    ''' repeat-index guard would skip it. The cleanup, viewport, zoom, UCS and Edit-tab load steps
    ''' repeat the station handler, except that the relative zoom factor is not applied here.
    ''' </summary>
    Private Sub LoadCurrentSectionSurfacesAfterImportExport()

        m_currStationIndex = ComboBoxStation.SelectedIndex
        If m_currStationIndex < 0 Then Exit Sub
        Dim sectSurfInfoSampleLines As AeccSampleLines = m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLines
        Dim sampleLine As AeccSampleLine = sectSurfInfoSampleLines.Item(m_currStationIndex)
        m_editor.SectionManager.CurrentSectionSurfaceInfo.SetSampleLine(sampleLine)

        ' This is called before load polylines so this is a good time to clean up
        m_editor.SectionManager.CleanCurrentSectionSurfaces("", False, False)

        If m_currentCVPORT Is Nothing Then
            m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")  'save cvport for now
            m_saveUCS = DocumentEditor.CurrentUserCoordinateSystem
        Else
            'set cvport so that we can do the zoomwindow
            Try
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CVPORT", m_currentCVPORT)
            Catch ex As ACAD_Runtime.Exception
                m_currentCVPORT = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")  'save cvport for now
                m_saveUCS = DocumentEditor.CurrentUserCoordinateSystem
            End Try

        End If

        Dim point1 As Object = Nothing
        Dim point2 As Object = Nothing
        m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.GetBoundingBox(point1, point2)
        m_editor.Document.Application.ZoomWindow(point1, point2)
        SetSectionViewUCS()

        ' load polylines in view, maybe not need since imported data is
        '  displayed in the next view
        If IsTabPageSelected(OperationTabIndex.Edit) Then

            m_editor.SectionManager.LoadCurrentSectionSurfaces("")
        ElseIf IsTabPageSelected(OperationTabIndex.Extend) Then
        ElseIf IsTabPageSelected(OperationTabIndex.Merge) Then
        End If

        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
    End Sub

#End Region

#Region "Event Handler"
    ''' <summary>
    ''' Accepts empty data. Otherwise every station key must lie within the selected alignment's
    ''' starting and ending stations, and every data point must carry the surface name of the first
    ''' station's first point. The first failure shows its message and stops. Exit For in the inner
    ''' loop leaves only that loop, so the outer loop checks retVal at its top.
    ''' </summary>
    Private Function ValidateImportData() As Boolean
        Dim retVal As Boolean = True

        ' verify import data
        Dim ai As AeccAlignment = m_editor.GetAlignment(ComboBoxAlignment.Text)
        If m_editor.ImportData.Keys.Count = 0 Then Return True
        Dim first As Double = System.Linq.Enumerable.First(Of Double)(m_editor.ImportData.Keys)
        Dim surfaceName As String = m_editor.ImportData(first).StationDataPoints(0).SurfaceName


        For Each sta As Double In m_editor.ImportData.Keys
            If retVal = False Then Exit For
            If sta < ai.StartingStation Then
                ShowMessageOkError("The file contained a station, '" & sta.ToString() & "', that was smaller than the starting station for the alignment.", Nothing)
                retVal = False
                Exit For
            End If
            If sta > ai.EndingStation Then
                ShowMessageOkError("The file contained a station, '" & sta.ToString() & "', " & " that was larger than the ending station for the alignment.", Nothing)
                retVal = False
                Exit For
            End If
            For Each spt As StationDataPoint In m_editor.ImportData(sta).StationDataPoints
                If spt.SurfaceName <> surfaceName Then
                    ShowMessageOkError("More than one surface name was found in the file, the import data must contain only one surface.", Nothing)
                    retVal = False
                    Exit For
                End If
            Next
        Next
        Return retVal
    End Function

#End Region


    Private Sub m_btnEventViewer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnEventViewer.Click
        'To launch the Event viewer dialog
        Me.Editor.Document.SendCommand("_AeccShowEventViewer ")

    End Sub

    ''' <summary>
    ''' Selects the current section view by handle through an AutoLISP (command "_select" (handent
    ''' ...)) expression, then starts the section sources command on that previous selection. The
    ''' trailing spaces act as Enter for the command line.
    ''' </summary>
    Private Sub m_btnSectionSources_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnSectionSources.Click
        Dim ssi As SectionSurfaceInfo = Me.Editor.SectionManager.CurrentSectionSurfaceInfo
        Dim sectionViewHandleId As String = ssi.SectionView.Handle.ToString()
        Dim commandstring As String = "(command " & Chr(34) & "_select" & Chr(34) & " (handent " & Chr(34) & sectionViewHandleId & Chr(34) & "))  "

        ' To launch the Section Sources dialog
        Me.Editor.Document.SendCommand(commandstring)
        Me.Editor.Document.SendCommand("_AeccSampleSectionSources _previous  ")
    End Sub

    ''' <summary>
    ''' Selects the current sample line by handle in the same way, then opens the sample line group
    ''' properties command on that previous selection.
    ''' </summary>
    Private Sub m_btnSampleLineGroupProps_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnSampleLineGroupProps.Click
        Dim ssi As SectionSurfaceInfo = Me.Editor.SectionManager.CurrentSectionSurfaceInfo
        Dim sampleLineHandleId As String = ssi.SampleLine.Handle.ToString()
        Dim commandstring As String = "(command " & Chr(34) & "_select" & Chr(34) & " (handent " & Chr(34) & sampleLineHandleId & Chr(34) & "))  "

        ' To launch the Sample Line Group Properties dialog
        Me.Editor.Document.SendCommand(commandstring)
        Me.Editor.Document.SendCommand("_AeccEditSamplelineGroupProps _previous  ")
    End Sub


    ''' <summary>
    ''' Resets section view display order, reloads alignments and re-requests the current station.
    ''' ComboBoxStation.SelectionStart is passed as the first sample line to list. Surface combos
    ''' are then reloaded while keeping their indices. On an AutoCAD error the station list is
    ''' rebuilt from the first station instead.
    ''' </summary>
    Private Sub m_btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnRefresh.Click

        ' set section view display order before reload section view group
        Try
            Call Main.SetSectionViewDisplayOrder()

            LoadComboBoxAlignment(ComboBoxAlignment, 0)
            Dim selectionStart As Integer = ComboBoxStation.SelectionStart
            Dim selectedIndex As Integer = ComboBoxStation.SelectedIndex
            LoadComboBoxStation(selectionStart, selectedIndex)
            UpdateSurfaceComboBoxes()
        Catch ex As ACAD_Runtime.Exception
            LoadComboBoxStation(0, 0)
            Return
        End Try


    End Sub

    Private Sub m_btnInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnInfo.Click
        Dim aboutform As New FormAbout
        aboutform.ShowDialog(Me)

    End Sub


    ''' <summary>
    ''' Returns without change while m_saveUCS still holds the value it was initialized with. When
    ''' the section view UCS is off, the saved document UCS is restored. When it is on, the section
    ''' view's offset and elevation at world (0,0) are found, and the UCS origin moves to (-offset,
    ''' -elevation). With unrotated unit axes, world (0,0) then reads as (offset, elevation).
    ''' </summary>
    Private Sub SetSectionViewUCS()
        If m_saveUCS = Nothing Then Exit Sub
        Dim dX As Double
        Dim dY As Double
        Dim dStation As Double
        Dim dOffset As Double
        Dim dElev As Double
        Dim objID As Object

        If m_bUseSectionViewUCS = False Then
            ' use document ucs
            DocumentEditor.CurrentUserCoordinateSystem = m_saveUCS
        Else
            Dim sv As AeccSectionView = m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView
            dX = 0.0
            dY = 0.0
            objID = Nothing

            sv.FindStationOffsetAndElevationAtXY(dX, dY, dStation, dOffset, dElev, objID)

            Dim ucs As Matrix3d = DocumentEditor.CurrentUserCoordinateSystem
            Dim m As New Matrix3dBuilder(ucs)
            m.ElementAt(0, 3) = -dOffset
            m.ElementAt(1, 3) = -dElev
            DocumentEditor.CurrentUserCoordinateSystem = m.ToMatrix3d
        End If

    End Sub

    ''' <summary>
    ''' Records the toggle state and applies it at once to the current view.
    ''' </summary>
    Private Sub m_btnUCS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnUCS.CheckedChanged

        If Not m_btnUCS.Checked Then
            m_bUseSectionViewUCS = False

        ElseIf m_btnUCS.Checked Then
            m_bUseSectionViewUCS = True

        End If

        SetSectionViewUCS()

    End Sub

    Private Delegate Sub ShowMessageDelegate(ByVal messageInfo As MessageInfo)

    ''' <summary>
    ''' Blocks the calling thread for the given time, rounded to tenths of a second. For example,
    ''' 1.26 seconds rounds to 1.3 and waits 1300 milliseconds.
    ''' </summary>
    Sub SSE_Pause(ByVal dSeconds As Double)
        Dim m_pause As System.Threading.AutoResetEvent
        Dim m_milliseconds As Integer = (1000.0R * Math.Round(dSeconds, 1))

        m_pause = New System.Threading.AutoResetEvent(False)
        m_pause.WaitOne(m_milliseconds, False)
        m_pause.Close()


    End Sub

    ''' <summary>
    ''' Selects a station by index, ignoring indices outside the list. The station handler then
    ''' zooms to it without taking focus while PreviewMode is True.
    ''' </summary>
    Public Sub StationPreview(ByVal Index As Integer)
        If Index >= 0 And Index < ComboBoxStation.Items.Count Then
            ComboBoxStation.SelectedIndex = Index
        End If
    End Sub

    ''' <summary>
    ''' Pauses and stops the progress dialog's stepping, clears PreviewMode so station changes send
    ''' focus to the drawing again, and restarts the focus timer.
    ''' </summary>
    Public Sub EndStationPreview()

        m_dlgProgress.PlayMode = ProgressDlg.Modetype.Pause
        m_dlgProgress.Timer.Enabled = False

        Me.Focus()


        PreviewMode = False

        Timer.Enabled = True


    End Sub

    ''' <summary>
    ''' Allows digits, control keys and the decimal point, and discards other keys. Enter moves
    ''' focus to the dummy picture box, which raises LostFocus and commits the value.
    ''' </summary>
    Private Sub m_txtZoom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles m_txtZoom.KeyPress
        If Not (Char.IsNumber(e.KeyChar) OrElse Char.IsControl(e.KeyChar)) Then
            If Not e.KeyChar.Equals("."c) Then
                e.Handled = True
            End If
        End If

        If e.KeyChar = Chr(13) Then
            Me.ActiveControl = PictureBoxDummy
        End If

    End Sub

    ''' <summary>
    ''' Text that parses is clamped to 0.5 through 5.0, so "7" becomes 5.00 and "0.2" becomes 0.50.
    ''' Unparseable text is replaced by the previous zoom, and the box always shows two decimals.
    ''' </summary>
    Private Sub m_txtZoom_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_txtZoom.LostFocus
        Dim zoomValue As Double
        If Double.TryParse(m_txtZoom.Text, zoomValue) Then
            m_svZoom = Math.Max(Math.Min(zoomValue, 5.0), 0.5)
        End If
        m_txtZoom.Text = m_svZoom.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Not allowed on the Edit tab. The progress dialog is set to span station indices 0 through
    ''' Count - 1, starting at the current station with its name as text. The focus timer is stopped
    ''' so it does not pull focus back while the preview runs.
    ''' </summary>
    Private Sub m_btnPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnPreview.Click
        If IsTabPageSelected(OperationTabIndex.Edit) Then
            MsgBox("The preview function is not available in the Edit tab.", MsgBoxStyle.Information, "Preview Section Views")
            Exit Sub
        End If
        Timer.Enabled = False
        m_dlgProgress.setCaption("Preview Section Views")
        m_dlgProgress.setMin(0)
        m_dlgProgress.setMax(ComboBoxStation.Items.Count - 1)
        m_dlgProgress.setValue(ComboBoxStation.SelectedIndex)
        m_dlgProgress.setText(ComboBoxStation.SelectedItem.ToString())


        m_dlgProgress.setLocation(Me)
        m_dlgProgress.startProgress()
        m_dlgProgress.Focus()


        PreviewMode = True

    End Sub

    ''' <summary>
    ''' Lets the selected tab's control re-evaluate its buttons after a source change. On the copy
    ''' tab, Copy is enabled only while the source and destination names differ.
    ''' </summary>
    Private Sub cbSourceSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSourceSurface.SelectedIndexChanged

        If Me.IsTabPageSelected(OperationTabIndex.Merge) Then
            ControlBatchMergeAcrossSections.EnableChildren()
        End If

        If Me.IsTabPageSelected(OperationTabIndex.Detect) Then
            ControlDetectOpenSurfaces.EnableChildren()
        End If

        If Me.IsTabPageSelected(OperationTabIndex.Edit) Then
            ControlEditInSection.EnableEditChildren()
        End If

        If Me.IsTabPageSelected(OperationTabIndex.CopySurface) Then
            Me.ControlCopySurface.ButtonCopy.Enabled = cbSourceSurface.Text <> cbDestinationSurface.Text
        End If

        If Me.IsTabPageSelected(OperationTabIndex.Extend) Then
            Me.ControlBatchExtendAcrossSections.EnableChildren()
        End If


    End Sub

    Private Sub cbSourceTwoSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSourceTwoSurface.SelectedIndexChanged

        If Me.IsTabPageSelected(OperationTabIndex.Merge) Then

            ControlBatchMergeAcrossSections.EnableChildren()

        End If
    End Sub

    Private Sub cbDestinationSurface_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDestinationSurface.SelectedIndexChanged

        If Me.IsTabPageSelected(OperationTabIndex.Merge) Then

            ControlBatchMergeAcrossSections.EnableChildren()

        End If

        If Me.IsTabPageSelected(OperationTabIndex.CopySurface) Then
            Me.ControlCopySurface.ButtonCopy.Enabled = cbSourceSurface.Text <> cbDestinationSurface.Text
        End If
        If Me.IsTabPageSelected(OperationTabIndex.Extend) Then

            Me.ControlBatchExtendAcrossSections.EnableChildren()

        End If

    End Sub

    ''' <summary>
    ''' Moves focus off the combos before picking. The Edit tab picks a section polyline and every
    ''' other tab picks a breakline. Merge and Copy then re-check that source and destination
    ''' differ.
    ''' </summary>
    Private Sub ButtonSourcePick_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSourcePick.Click
        Me.ActiveControl = PictureBoxDummy
        SetWaitDisplay(True, "pick surface")

        If IsTabPageSelected(OperationTabIndex.Edit) Then
            SelectSurfaceByPick(False, cbSourceSurface)
        Else
            SelectSurfaceByPick(True, cbSourceSurface)
        End If

        If Me.IsTabPageSelected(OperationTabIndex.Merge) Then
            Me.ControlBatchMergeAcrossSections.ButtonMerge.Enabled = cbSourceSurface.Text <> cbDestinationSurface.Text
        End If
        If Me.IsTabPageSelected(OperationTabIndex.CopySurface) Then
            Me.ControlCopySurface.ButtonCopy.Enabled = cbSourceSurface.Text <> cbDestinationSurface.Text

        End If
        SetWaitDisplay(False, "")
    End Sub

    Private Sub ButtonSourceTwoPick_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSourceTwoPick.Click

        Me.ActiveControl = PictureBoxDummy
        SetWaitDisplay(True, "pick surface")

        SelectSurfaceByPick(True, cbSourceTwoSurface)
        SetWaitDisplay(False, "")
    End Sub


    ''' <summary>
    ''' Only the Merge, Copy and Extend tabs show the destination row, so only they pick here. Merge
    ''' and Copy then recompute whether their action button may run.
    ''' </summary>
    Private Sub ButtonDestinationPick_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDestinationPick.Click
        Me.ActiveControl = PictureBoxDummy
        SetWaitDisplay(True, "pick surface")

        If Me.IsTabPageSelected(OperationTabIndex.Merge) Then

            SelectSurfaceByPick(True, cbDestinationSurface)
            Me.ControlBatchMergeAcrossSections.ButtonMerge.Enabled = cbSourceSurface.Text <> cbDestinationSurface.Text

        End If

        If Me.IsTabPageSelected(OperationTabIndex.CopySurface) Then

            SelectSurfaceByPick(True, cbDestinationSurface)
            Me.ControlCopySurface.ButtonCopy.Enabled = cbSourceSurface.Text <> cbDestinationSurface.Text
        End If


        If Me.IsTabPageSelected(OperationTabIndex.Extend) Then


            SelectSurfaceByPick(True, cbDestinationSurface)

        End If
        SetWaitDisplay(False, "")


    End Sub

    ''' <summary>
    ''' Reloads all three surface combos while asking each to keep its current index. The index is
    ''' clamped when the list size has changed.
    ''' </summary>
    Public Sub UpdateSurfaceComboBoxes()
        Dim comboBoxSurfaces = New ComboBox() {cbSourceSurface, cbDestinationSurface, cbSourceTwoSurface}
        Dim selectedIndicies = New Integer() {cbSourceSurface.SelectedIndex, cbDestinationSurface.SelectedIndex, cbSourceTwoSurface.SelectedIndex}

        LoadSurfaceComboBoxes(comboBoxSurfaces, selectedIndicies)

    End Sub

    ''' <summary>
    ''' Selected names are captured before the combos are reloaded and then reselected by name,
    ''' because reloading can shift indices. In the Edit tab the new surface becomes the source,
    ''' elsewhere the destination. On the copy tab, the new surface and its chosen styles are also
    ''' passed to the copy control.
    ''' </summary>
    Private Sub ButtonDestinationNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDestinationNew.Click

        Me.ActiveControl = PictureBoxDummy
        SetWaitDisplay(True, "create surface")
        Dim selsource As String = Convert.ToString(cbSourceSurface.SelectedItem)
        Dim selsource2 As String = Convert.ToString(cbSourceTwoSurface.SelectedItem)
        Dim newSurfaceName As String = Convert.ToString(cbDestinationSurface.SelectedItem)

        m_formNewSurface.NewOnly = True
        m_formNewSurface.Text = "Create Surface"
        'created surface is passed back in m_formNewSurface.NewSurface

        If m_formNewSurface.ShowDialog() = DialogResult.OK Then

            If IsTabPageSelected(OperationTabIndex.CopySurface) Then
                m_formNewSurface.LoadStyles()
                Me.ControlCopySurface.DestinationSurface = m_formNewSurface.NewSurface
                Me.ControlCopySurface.DestinationSurfaceStyle = m_formNewSurface.SurfaceStyle
                'saved style name
                Me.ControlCopySurface.DestinationSurfaceSectionStyle = m_formNewSurface.SectionStyle
                'saved style name

            End If

            ' need to update comboboxes for all operation tabs because
            '  the created surface is not section based
            UpdateSurfaceComboBoxes()

            If IsTabPageSelected(OperationTabIndex.Edit) Then
                selsource = m_formNewSurface.NewSurface.Name
                'work with surface
            Else
                'set the new surface to be the selected in comboboxes
                newSurfaceName = m_formNewSurface.NewSurface.Name
            End If
            cbSourceSurface.SelectedItem = selsource
            cbSourceTwoSurface.SelectedItem = selsource2
            cbDestinationSurface.SelectedItem = newSurfaceName

        End If

        SetWaitDisplay(False, "")


    End Sub

    ''' <summary>
    ''' Every change of range option relays out the apply row. On the copy tab the control also
    ''' re-validates its offsets for the new station span.
    ''' </summary>
    Private Sub cbStationOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStationOptions.SelectedIndexChanged
        EnableStationRange()
        If Me.IsTabPageSelected(OperationTabIndex.CopySurface) Then
            ControlCopySurface.ValidateOffsets()
        End If

    End Sub


    Private Sub cbStationEnd_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStationEnd.SelectedIndexChanged
        If Me.IsTabPageSelected(OperationTabIndex.CopySurface) Then
            ControlCopySurface.ValidateOffsets()
        End If
    End Sub

    ''' <summary>
    ''' Opens the sample line group picker and re-initializes the current alignment with the chosen
    ''' groups. The tooltip is updated and the station list reloaded from the first station.
    ''' </summary>
    Private Sub cbSLG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSLG.Click
        Dim SampleLineGroupName As String = ""
        Dim SectionGroupName As String = ""
        Dim LastGroups As List(Of String) = Me.Editor.SectionManager.GetSampleLineGroups(ComboBoxAlignment.Text, SampleLineGroupName, SectionGroupName)
        m_formPickSampleLineGroup.ShowDialog()
        SampleLineGroupName = m_formPickSampleLineGroup.SLG
        SectionGroupName = m_formPickSampleLineGroup.SVG
        m_editor.SectionManager.CurrentSectionSurfaceInfo.Initialize(m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment, Nothing, SampleLineGroupName, SectionGroupName)
        Dim AlignmentToolTip As String = " sample line group = " & SampleLineGroupName & If(SectionGroupName.Equals(""), "", vbLf & " section view group = " & SectionGroupName)

        ToolTipSSE.SetToolTip(ComboBoxAlignment, AlignmentToolTip)
        LoadComboBoxStation(0, 0)

    End Sub

    ''' <summary>
    ''' Re-centers the wait panel after a resize, using the same placement as InitWaitDisplay.
    ''' </summary>
    Private Sub FormEditSectionSurfaces_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        PanelWait.Left = 0.5 * (Me.Width - PanelWait.Width)
        PanelWait.Top = TabControlOperations.Top + TabControlOperations.Height - PanelWait.Height - PanelWait.Height
    End Sub

End Class
