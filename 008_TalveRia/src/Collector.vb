' Editor ties one drawing's civil database and document to an edit form and a set of manager
' objects. Each manager receives the Editor, so it can reach the database, styles, alignments and
' the other managers through the Editor's properties. The constructor reads the active document,
' creates the form and hooks document-activation events, so that when the tracked drawing is
' closed or quit the form is forced shut once. The check methods scan surfaces, alignments and
' sample-line sections to decide whether section-based data exists, and CheckSampledSources
' records the names of the alignments that qualify. EventMessageLogger writes events to the
' database event log and keeps the last non-information event, which GetLastMessage turns into a
' MessageInfo for a message box.
Imports Autodesk.AECC.Interop.Land
Imports System.Windows.Forms

Public Class Editor
    Private m_aeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication = Nothing
    Private m_asvcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Private m_aeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument = Nothing
    ''' <summary>
    ''' The civil document and the database are both cast from the same ActiveDocument in the
    ''' constructor, so they describe one drawing for the Editor's lifetime.
    ''' </summary>
    Private m_aeccDb As Autodesk.AECC.Interop.Land.AeccDatabase = Nothing

    Private m_editForm As FormEditSectionSurfaces = Nothing

    ''' <summary>
    ''' Set once, by the activation handler, when the tracked document is being closed; after that
    ''' the handler does nothing more.
    ''' </summary>
    Private m_documentClosedEventHandled As Boolean = False

    ''' <summary>
    ''' Stays empty when the drawing unit is none of the six handled in the constructor.
    ''' </summary>
    Private m_drawingUnit As String = String.Empty

    ''' <summary>
    ''' Field initializers run before the constructor body, so these managers are built while
    ''' m_aeccApp, m_aeccDoc and m_aeccDb are still Nothing, and they cannot reach the drawing
    ''' during their own construction.
    ''' </summary>
    Private m_operationManager As ManagerOperation = New ManagerOperation(Me)
    Private m_layerManager As ManagerLayer = New ManagerLayer(Me)
    Private m_polylineManager As ManagerPolyline = New ManagerPolyline(Me)
    Private m_sectionManager As ManagerSection = New ManagerSection(Me)
    Private m_surfaceManager As ManagerSurface = New ManagerSurface(Me)
    Private m_surfaceBreaklineManager As ManagerSurfaceBreakline = New ManagerSurfaceBreakline(Me)
    Private m_surfaceBoundaryManager As ManagerSurfaceBoundary = New ManagerSurfaceBoundary(Me)
    Private m_eventMessageLogger As EventMessageLogger = New EventMessageLogger(Me)
    Private m_performanceTracker As PerformanceTracker = New PerformanceTracker(Me)
    Private m_fileManager As ManagerFiles = New ManagerFiles(Me)

    Private m_importData As IDictionary(Of Double, StationData)
    Private m_importSurfaceName As String
    Private m_bClose As Boolean = False
    ''' <summary>
    ''' Filled only by CheckSampledSources, which clears it first; each alignment name appears at
    ''' most once per run.
    ''' </summary>
    Private m_ValidAlignments As New List(Of String)

    Public Property EditorClose() As Boolean
        Get
            Return m_bClose
        End Get
        Set(ByVal value As Boolean)
            m_bClose = value
        End Set
    End Property
    ''' <summary>
    ''' Relies on m_editForm, which the constructor always creates; the result is True only while
    ''' the form's Edit tab is selected.
    ''' </summary>
    Public Function IsSectionEditMode() As Boolean
        If (Me.m_editForm.IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Edit)) Then
            Return True
        End If
        Return False
    End Function

    Public Sub New(aeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication, asvcDoc As Autodesk.AutoCAD.ApplicationServices.Document)
        m_aeccApp = aeccApp
        m_asvcDoc = asvcDoc

        ' Connect to AutoCAD document activation event so that we can give the form
        ' window focus when the user switches back to AutoCAD.
        AddHandler Main.DocumentManager.DocumentActivationChanged, AddressOf HandleDocumentActivationChangedEvent

        ' The database and civil document come from the application's active document, while
        ' asvcDoc is kept separately for close detection; the two refer to the same drawing only
        ' if asvcDoc is active when this runs.
        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument = m_aeccApp.ActiveDocument
        m_aeccDoc = DirectCast(acadDoc, Autodesk.AECC.Interop.UiLand.AeccDocument)
        m_aeccDb = DirectCast(acadDoc.Database, Autodesk.AECC.Interop.Land.AeccDatabase)

        m_editForm = New FormEditSectionSurfaces
        m_editForm.Editor = Me
        ' The close handler removes the activation subscription made above and the Shown handler
        ' restores it, so activation changes are tracked only while the form is open.
        AddHandler m_editForm.FormClosed, AddressOf HandleEditFormClosedEvent
        AddHandler m_editForm.Shown, AddressOf HandleEditFormShownEvent
        ' Maps the drawing unit to a short suffix, for example meters gives "m"; any other unit
        ' leaves m_drawingUnit empty.
        Select Case m_aeccDoc.Settings.DrawingSettings.UnitZoneSettings.DrawingUnits
            Case Autodesk.AECC.Interop.Land.AeccDrawingUnitType.AeccDrawingUnitCentimeter
                m_drawingUnit = "cm"
            Case Autodesk.AECC.Interop.Land.AeccDrawingUnitType.AeccDrawingUnitDecimeter
                m_drawingUnit = "dm"
            Case Autodesk.AECC.Interop.Land.AeccDrawingUnitType.AeccDrawingUnitFoot
                m_drawingUnit = "ft"
            Case Autodesk.AECC.Interop.Land.AeccDrawingUnitType.AeccDrawingUnitInch
                m_drawingUnit = "in"
            Case Autodesk.AECC.Interop.Land.AeccDrawingUnitType.AeccDrawingUnitMeter
                m_drawingUnit = "m"
            Case Autodesk.AECC.Interop.Land.AeccDrawingUnitType.AeccDrawingUnitMillimeter
                m_drawingUnit = "mm"
        End Select
    End Sub

    Public Shared ReadOnly Property Name As String
        Get
            Return My.Application.Info.ProductName
        End Get
    End Property

    ''' <summary>
    ''' Looks up the running AutoCAD instance on each call and returns its current active document,
    ''' which after the user switches drawings can differ from the drawing held in m_aeccDoc.
    ''' </summary>
    Public ReadOnly Property Document() As Autodesk.AutoCAD.Interop.AcadDocument
        Get
            Return CType(GetObject(Nothing, "Autocad.Application"), Autodesk.AutoCAD.Interop.AcadApplication).ActiveDocument
        End Get
    End Property

    Public ReadOnly Property Database() As Autodesk.AECC.Interop.Land.AeccDatabase
        Get
            Return m_aeccDb
        End Get
    End Property

    Public ReadOnly Property CivilDocument() As Autodesk.AECC.Interop.UiLand.AeccDocument
        Get
            Return m_aeccDoc
        End Get
    End Property

    Public ReadOnly Property Surfaces() As Autodesk.AECC.Interop.Land.AeccSurfaces
        Get
            Return m_aeccDb.Surfaces
        End Get
    End Property

    Public ReadOnly Property Alignments() As Autodesk.AECC.Interop.Land.AeccAlignmentsSiteless
        Get
            Return m_aeccDoc.AlignmentsSiteless
        End Get
    End Property
    ''' <summary>
    ''' Returns the list itself, not a copy, so callers see the results of the latest
    ''' CheckSampledSources run, and any change they make alters the Editor's list.
    ''' </summary>
    Public ReadOnly Property ValidAlignments() As List(Of String)
        Get
            Return m_ValidAlignments
        End Get

    End Property
    Public ReadOnly Property SectionStyles() As Autodesk.AECC.Interop.Land.AeccSectionStyles
        Get
            Return m_aeccDoc.SectionStyles
        End Get
    End Property

    Public ReadOnly Property SurfaceStyles() As Autodesk.AECC.Interop.Land.AeccSurfaceStyles
        Get
            Return m_aeccDoc.SurfaceStyles
        End Get
    End Property

    Public ReadOnly Property EditForm() As FormEditSectionSurfaces
        Get
            Return m_editForm
        End Get
    End Property

    Public ReadOnly Property OperationManager() As ManagerOperation
        Get
            Return m_operationManager
        End Get
    End Property
    Public ReadOnly Property LayerManager() As ManagerLayer
        Get
            Return m_layerManager
        End Get
    End Property

    Public ReadOnly Property PolylineManager() As ManagerPolyline
        Get
            Return m_polylineManager
        End Get
    End Property

    Public ReadOnly Property SectionManager() As ManagerSection
        Get
            Return m_sectionManager
        End Get
    End Property

    Public ReadOnly Property SurfaceManager() As ManagerSurface
        Get
            Return m_surfaceManager
        End Get
    End Property

    Public ReadOnly Property SurfaceBreaklineManager() As ManagerSurfaceBreakline
        Get
            Return m_surfaceBreaklineManager
        End Get
    End Property
    Public ReadOnly Property SurfaceBoundaryManager() As ManagerSurfaceBoundary
        Get
            Return m_surfaceBoundaryManager
        End Get
    End Property

    Public ReadOnly Property EventMessageLogger() As EventMessageLogger
        Get
            Return m_eventMessageLogger
        End Get
    End Property

    Public ReadOnly Property PerformanceTracker() As PerformanceTracker
        Get
            Return m_performanceTracker
        End Get
    End Property

    ''' <summary>
    ''' True once the activation handler has started forcing the form shut because the tracked
    ''' drawing is closing.
    ''' </summary>
    Public ReadOnly Property DocumentClosedEventHandled() As Boolean
        Get
            Return m_documentClosedEventHandled
        End Get
    End Property

    Public ReadOnly Property DrawingUnit() As String
        Get
            Return m_drawingUnit
        End Get
    End Property

    Public ReadOnly Property FileManager() As ManagerFiles
        Get
            Return m_fileManager
        End Get
    End Property

    Public Property ImportData() As IDictionary(Of Double, StationData)
        Get
            Return m_importData
        End Get
        Set(ByVal value As IDictionary(Of Double, StationData))
            m_importData = value
        End Set
    End Property

    Public Property ImportSurfaceName() As String
        Get
            Return m_importSurfaceName
        End Get
        Set(ByVal value As String)
            m_importSurfaceName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the lookup throws; failures are logged as errors except for one
    ''' specific COM error code, which is passed over without a log entry.
    ''' </summary>
    Public Function GetAlignment(name As String) As AeccAlignment
        Dim alignment As AeccAlignment = Nothing
        Try
            alignment = Me.Alignments.Item(name)
        Catch ex As Exception
            If -2145386476 <> GetComExceptionErrorCode(ex) Then
                m_eventMessageLogger.LogMessage(AeccEventMessageType.AeccEventError, "Editor.GetAlignment", "Unable to get alignment '" & name & "' - Reason: " & ex.Message)
            End If
            alignment = Nothing
        End Try

        Return alignment
    End Function

    ''' <summary>
    ''' Appends DrawingUnit with no separator, for example "12+50" in a meter drawing gives
    ''' "12+50m"; with an unhandled unit the name comes back unchanged.
    ''' </summary>
    Public Function FormatStationNameWithUnit(stationName As String) As String
        Return stationName + Me.DrawingUnit
    End Function

    Private Sub HandleEditFormClosedEvent(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        RemoveHandler Main.DocumentManager.DocumentActivationChanged, AddressOf HandleDocumentActivationChangedEvent
    End Sub

    Private Sub HandleEditFormShownEvent(ByVal sender As Object, ByVal e As EventArgs)
        ' Removing first keeps a single subscription when the form is shown again.
        RemoveHandler Main.DocumentManager.DocumentActivationChanged, AddressOf HandleDocumentActivationChangedEvent
        AddHandler Main.DocumentManager.DocumentActivationChanged, AddressOf HandleDocumentActivationChangedEvent
    End Sub

    ''' <summary>
    ''' Closes the form only when the switch happens during a CLOSE or QUIT command (compared
    ''' without regard to case) and the collection's active document is still the tracked one.
    ''' </summary>
    Private Sub HandleDocumentActivationChangedEvent(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentActivationChangedEventArgs)
        If Not (m_asvcDoc Is Nothing) AndAlso Not (m_documentClosedEventHandled) AndAlso TypeOf sender Is Autodesk.AutoCAD.ApplicationServices.DocumentCollection Then
            ' Any exception from reading the command or closing the form is swallowed, so this
            ' handler never throws back into the document manager.
            Try
                If 0 = String.Compare(m_asvcDoc.CommandInProgress, "CLOSE", True) OrElse 0 = String.Compare(m_asvcDoc.CommandInProgress, "QUIT", True) Then
                    Dim col As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = CType(sender, Autodesk.AutoCAD.ApplicationServices.DocumentCollection)
                    If Object.ReferenceEquals(col.MdiActiveDocument, m_asvcDoc) Then
                        ' Set before closing, so that later activation events during the same
                        ' close do not force the form shut a second time.
                        m_documentClosedEventHandled = True
                        If (m_editForm.Visible) Then
                            m_editForm.ForceToClose()
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Decides by surface name alone through UtilitySectionSurface; the first match returns True,
    ''' and an empty surface collection gives False.
    ''' </summary>
    Public Function CheckSectionBasedSurfaces() As Boolean
        For Each surface As AeccSurface In Surfaces
            If UtilitySectionSurface.IsSectionBasedSurfaceName(surface.Name) Then
                Return True
            End If
        Next

        Return False

    End Function
    ''' <summary>
    ''' Visits every alignment and looks only at sample lines that have at least one section view;
    ''' an alignment is recorded as soon as one of those lines has a section that passes
    ''' IsSectionSurfaceBased.
    ''' </summary>
    Public Function CheckSampledSources() As Boolean
        Dim sectionSurfaceInfo As New SectionSurfaceInfo
        m_ValidAlignments.Clear()
        For Each alignment As AeccAlignment In Alignments
            sectionSurfaceInfo.Initialize(alignment, Nothing, String.Empty, String.Empty)
            ' The While runs at most once because of the Exit While below; it only serves to skip
            ' alignments whose SampleLines is Nothing.
            While (sectionSurfaceInfo.SampleLines IsNot Nothing)
                For Each sampleLine As AeccSampleLine In sectionSurfaceInfo.SampleLines
                    If sampleLine.SectionViews.Count > 0 Then
                        sectionSurfaceInfo.SetSampleLine(sampleLine)

                        If sectionSurfaceInfo.SampleLine.Sections.Count > 0 Then
                            For Each section As AeccSection In sectionSurfaceInfo.SampleLine.Sections
                                If m_sectionManager.IsSectionSurfaceBased(section) Then
                                    m_ValidAlignments.Add(alignment.Name)
                                    ' Leaves both inner loops for this alignment, so its name is
                                    ' added only once, and carries on with the next alignment.
                                    GoTo endloop
                                End If
                            Next
                        End If
                    End If
                Next
                Exit While
            End While
endloop:
        Next

        ' For example, with three alignments of which one has a surface-based section, the list
        ' holds one name and the result is True.
        Return m_ValidAlignments.Count > 0
    End Function
    ''' <summary>
    ''' Runs the same search as CheckSampledSources, but returns True at the first qualifying
    ''' section and leaves ValidAlignments untouched.
    ''' </summary>
    Public Function CheckSectionViews() As Boolean
        Dim sectionSurfaceInfo As New SectionSurfaceInfo
        For Each alignment As AeccAlignment In Alignments
            sectionSurfaceInfo.Initialize(alignment, Nothing, String.Empty, String.Empty)
            If sectionSurfaceInfo.SampleLines IsNot Nothing Then
                For Each sampleLine As AeccSampleLine In sectionSurfaceInfo.SampleLines
                    If sampleLine.SectionViews.Count > 0 Then
                        sectionSurfaceInfo.SetSampleLine(sampleLine)

                        If sectionSurfaceInfo.SampleLine.Sections.Count > 0 Then
                            For Each section As AeccSection In sectionSurfaceInfo.SampleLine.Sections
                                If m_sectionManager.IsSectionSurfaceBased(section) Then
                                    Return True
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Next

        Return False
    End Function
End Class

''' <summary>
''' Holds the settings for a message box; a default instance has Nothing as caption and text, so
''' Initialize is called before the fields are filled.
''' </summary>
Public Structure MessageInfo
    Public Caption As String
    Public Text As String
    Public Buttons As MessageBoxButtons
    Public Icon As MessageBoxIcon

    Public Sub Initialize()
        Me.Caption = FriendlyAppName
        Me.Text = String.Empty
        Me.Buttons = MessageBoxButtons.OK
        Me.Icon = MessageBoxIcon.Information
    End Sub
End Structure

''' <summary>
''' Counts every logged message and remembers the most recent non-information one, so callers can
''' clear it before an operation and read a summary afterwards.
''' </summary>
Public Class EventMessageLogger
    ''' <summary>
    ''' Messages whose level is below this value are not written to the event log but are still
    ''' counted.
    ''' </summary>
    Private m_logLevel As Integer = AeccEventMessageType.AeccEventInformation

    Private m_messageNumber As Integer = 0
    Private m_lastEventLevel As AeccEventMessageType = AeccEventMessageType.AeccEventInformation
    Private m_lastEventSource As String = String.Empty
    Private m_lastEventDescription As String = String.Empty
    Private m_editor As Editor = Nothing

    Public Sub New(sectionSurfaceEditor As Editor)
        m_editor = sectionSurfaceEditor
    End Sub

    Public Property LogLevel() As Integer
        Get
            Return m_logLevel
        End Get
        Set(ByVal value As Integer)
            m_logLevel = value
        End Set
    End Property

    Public Sub LogMessage(eventLevel As AeccEventMessageType, eventSource As String, eventDescription As String)
        ' Information messages never replace the remembered last event, so a warning followed by
        ' an information message still reports the warning.
        If AeccEventMessageType.AeccEventInformation <> eventLevel Then
            m_lastEventLevel = eventLevel
            m_lastEventSource = eventSource
            m_lastEventDescription = eventDescription
        End If

        ' A Nothing description is replaced with an empty string before it is passed to the
        ' database event log.
        If eventLevel >= m_logLevel Then
            If eventDescription Is Nothing Then
                eventDescription = String.Empty
            End If
            m_editor.Database.AddEvent(eventLevel, eventSource, eventDescription)
        End If

        ' Counted whether or not the level filter wrote the message.
        m_messageNumber += 1
    End Sub

    ''' <summary>
    ''' Resets the state to what GetLastMessage treats as no event, and zeroes the counter that
    ''' controls the batch hint.
    ''' </summary>
    Public Sub ClearLastMessage()
        m_lastEventLevel = AeccEventMessageType.AeccEventInformation
        m_lastEventSource = String.Empty
        m_lastEventDescription = String.Empty
        m_messageNumber = 0
    End Sub

    ''' <summary>
    ''' Batch operations get a generic completion text, with a hint to check the event log if any
    ''' message was logged since the last clear; otherwise the last non-information event becomes
    ''' the caption and text, and if there is none the initialized defaults remain.
    ''' </summary>
    Public Function GetLastMessage(op As OperationBase) As MessageInfo
        Dim info As MessageInfo

        info.Initialize()

        If op.IsBatchOperation Then
            info.Caption = FriendlyAppName
            info.Text = String.Format("{0} - operation completed!", op.Name)
            If m_messageNumber > 0 Then
                info.Text = info.Text & " Check the event log for more information."
            End If
        ElseIf m_lastEventLevel <> AeccEventMessageType.AeccEventInformation Then
            info.Caption = m_lastEventSource
            info.Text = m_lastEventDescription
            ' Errors and warnings get matching icons; any other non-information level keeps the
            ' Information icon set by Initialize.
            If (AeccEventMessageType.AeccEventError = m_lastEventLevel) Then
                info.Icon = MessageBoxIcon.Error
            ElseIf (AeccEventMessageType.AeccEventWarning = m_lastEventLevel) Then
                info.Icon = MessageBoxIcon.Warning
            End If
        End If

        Return info
    End Function

    ''' <summary>
    ''' The number of LogMessage calls since construction or the last ClearLastMessage.
    ''' </summary>
    Public Function GetMessageNumber() As Integer
        Return m_messageNumber
    End Function
End Class
