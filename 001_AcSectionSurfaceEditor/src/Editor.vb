' Editor ties one AutoCAD document to its Civil document and database, and to a set of manager
' objects that each get a back-reference to this instance. It exposes the collections, managers
' and edit form to them. The constructor reads the application's active Civil document, creates
' FormEditSectionSurfaces, records a short drawing-unit suffix and subscribes to document
' activation changes. That subscription removes itself the first time the bound document is seen
' closing, which also forces the visible form to close. The Check functions scan surfaces and
' alignment sample lines to report whether section-based data exists.
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Land

Public Class Editor
    Private m_aeccApp As AeccApplication = Nothing
    Private m_asvcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Private m_aeccDoc As AeccDocument = Nothing
    Private m_aeccDb As AeccDatabase = Nothing
    Private m_editForm As FormEditSectionSurfaces = Nothing
    ''' <summary>
    ''' Set once the bound document is seen closing, after which the activation handler does
    ''' nothing.
    ''' </summary>
    Private m_documentClosedEventHandled As Boolean = False
    ''' <summary>
    ''' Stays empty when the unit is none of the six handled below, so FormatStationNameWithUnit
    ''' then appends nothing.
    ''' </summary>
    Private m_drawingUnit As String = String.Empty            ' Current drawing unit
    ''' <summary>
    ''' Field initializers run before the constructor body, so these managers are created while
    ''' m_aeccDoc and m_aeccDb are still Nothing, and any Editor property they read during
    ''' construction returns Nothing.
    ''' </summary>
    Private m_operationManager As New ManagerOperation(Me)
    Private m_layerManager As New ManagerLayer(Me)
    Private m_polylineManager As New ManagerPolyline(Me)
    Private m_sectionManager As New ManagerSection(Me)
    Private m_surfaceManager As New ManagerSurface(Me)
    Private m_surfaceBreaklineManager As New ManagerSurfaceBreakline(Me)
    Private m_surfaceBoundaryManager As New ManagerSurfaceBoundary(Me)
    Private m_eventMessageLogger As New EventMessageLogger(Me)
    Private m_performanceTracker As New PerformanceTracker(Me)
    Private m_fileManager As New ManagerFiles(Me)
    'The following data are created when importing sections from a LandXML file:
    Private m_importData As IDictionary(Of Double, StationData)
    Private m_importSurfaceName As String
    ''' <summary>
    ''' Exposed only through Close; nothing in this class reads it.
    ''' </summary>
    Private m_bClose As Boolean = False

    Public Property Close() As Boolean
        Get
            Return m_bClose
        End Get
        Set(ByVal value As Boolean)
            m_bClose = value
        End Set
    End Property

    Public Function IsSectionEditMode() As Boolean
        ' Relies on m_editForm, which the constructor always sets, so this is valid at any time
        ' after construction.
        If m_editForm.IsTabPageSelected(FormEditSectionSurfaces.OperationTabIndex.Edit) Then
            Return True
        End If
        Return False
    End Function

    Public Sub New(ByVal aeccApp As AeccApplication, ByVal asvcDoc As Autodesk.AutoCAD.ApplicationServices.Document)
        m_aeccApp = aeccApp
        m_asvcDoc = asvcDoc
        ' Until the handler removes itself on CLOSE or QUIT, the DocumentManager event keeps a
        ' reference to this Editor.
        AddHandler DocumentManager.DocumentActivationChanged, AddressOf HandleDocumentActivationChangedEvent

        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument = m_aeccApp.ActiveDocument
        ' The same COM object is viewed through the Civil interfaces, and CType throws if it does
        ' not implement them.
        m_aeccDoc = CType(acadDoc, AeccDocument)
        m_aeccDb = CType(acadDoc.Database, AeccDatabase)

        ' Create the form for editing section surfaces
        m_editForm = New FormEditSectionSurfaces
        m_editForm.Editor = Me

        ' Retrieves the drawing unit
        Dim unit As AeccDrawingUnitType = m_aeccDoc.Settings.DrawingSettings.UnitZoneSettings.DrawingUnits
        ' For example, aeccFeet gives "ft", so FormatStationNameWithUnit("100") returns "100ft".
        If unit = AeccDrawingUnitType.aeccCentimeters Then
            m_drawingUnit = "cm"
        ElseIf unit = AeccDrawingUnitType.aeccDecimeters Then
            m_drawingUnit = "dm"
        ElseIf unit = AeccDrawingUnitType.aeccFeet Then
            m_drawingUnit = "ft"
        ElseIf unit = AeccDrawingUnitType.aeccInches Then
            m_drawingUnit = "in"
        ElseIf unit = AeccDrawingUnitType.aeccMeters Then
            m_drawingUnit = "m"
        ElseIf unit = AeccDrawingUnitType.aeccMillimeters Then
            m_drawingUnit = "mm"
        End If
    End Sub

    Public Shared ReadOnly Property Name() As String
        Get
            ' Taken from the assembly information and used as the title of every error message
            ' box.
            Return My.Application.Info.ProductName
        End Get
    End Property

    Public ReadOnly Property Database() As AeccDatabase
        Get
            Return m_aeccDb
        End Get
    End Property

    Public ReadOnly Property CivilDocument() As AeccDocument
        Get
            Return m_aeccDoc
        End Get
    End Property

    Public ReadOnly Property Surfaces() As AeccSurfaces
        Get
            Return m_aeccDb.Surfaces
        End Get
    End Property

    Public ReadOnly Property Alignments() As AeccAlignmentsSiteless
        Get
            Return m_aeccDoc.AlignmentsSiteless
        End Get
    End Property

    Public ReadOnly Property SectionStyles() As AeccSectionStyles
        Get
            Return m_aeccDoc.SectionStyles
        End Get
    End Property

    Public ReadOnly Property SurfaceStyles() As AeccSurfaceStyles
        Get
            Return m_aeccDoc.SurfaceStyles
        End Get
    End Property

    Public ReadOnly Property EditForm() As FormEditSectionSurfaces
        Get
            Return m_editForm
        End Get
    End Property

    Public ReadOnly Property OperationManager As ManagerOperation
        Get
            Return m_operationManager
        End Get
    End Property

    Public ReadOnly Property LayerManager As ManagerLayer
        Get
            Return m_layerManager
        End Get
    End Property

    Public ReadOnly Property PolylineManager As ManagerPolyline
        Get
            Return m_polylineManager
        End Get
    End Property

    Public ReadOnly Property SectionManager As ManagerSection
        Get
            Return m_sectionManager
        End Get
    End Property

    Public ReadOnly Property SurfaceManager As ManagerSurface
        Get
            Return m_surfaceManager
        End Get
    End Property

    Public ReadOnly Property SurfaceBreaklineManager As ManagerSurfaceBreakline
        Get
            Return m_surfaceBreaklineManager
        End Get
    End Property

    Public ReadOnly Property SurfaceBoundaryManager As ManagerSurfaceBoundary
        Get
            Return m_surfaceBoundaryManager
        End Get
    End Property

    Public ReadOnly Property EventMessageLogger As EventMessageLogger
        Get
            Return m_eventMessageLogger
        End Get
    End Property

    Public ReadOnly Property PerformanceTracker As PerformanceTracker
        Get
            Return m_performanceTracker
        End Get
    End Property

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

    Public ReadOnly Property FileManager As ManagerFiles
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

    Public Function GetAlignment(ByVal name As String) As AeccAlignment
        Dim align As AeccAlignment = Nothing
        Try
            ' Item throws when no alignment has the given name.
            align = Alignments.Item(name)
        Catch ex As Exception
            ' One COM error code is treated as an expected miss and is not logged, while any other
            ' failure is logged with its message; both paths return Nothing.
            If &H80200014 <> GetComExceptionErrorCode(ex) Then
                m_eventMessageLogger.LogMessage(CType(3, AeccEventMessageType), "Editor.GetAlignment", "Unable to get alignment '" & name & "' - Reason: " & ex.Message)
            End If
            align = Nothing
        End Try
        Return align
    End Function

    Public Function FormatStationNameWithUnit(ByVal stationName As String) As String
        ' No separator is added, so "0+00" with unit "m" becomes "0+00m".
        Return stationName & DrawingUnit
    End Function

    Private Sub HandleDocumentActivationChangedEvent(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentActivationChangedEventArgs)
        If Not m_documentClosedEventHandled Then
            If TypeOf sender Is Autodesk.AutoCAD.ApplicationServices.DocumentCollection Then
                ' Only activation changes that happen during a CLOSE or QUIT of the bound document
                ' count, compared without regard to case; a Nothing CommandInProgress matches
                ' neither.
                If 0 = String.Compare(m_asvcDoc.CommandInProgress, "CLOSE", True) OrElse _
                   0 = String.Compare(m_asvcDoc.CommandInProgress, "QUIT", True) Then
                    Dim docs As Autodesk.AutoCAD.ApplicationServices.DocumentCollection = CType(sender, Autodesk.AutoCAD.ApplicationServices.DocumentCollection)
                    ' Activation changes fire for every document, so the reference check limits
                    ' the close handling to the moment the bound document is still the active one.
                    If Object.ReferenceEquals(docs.MdiActiveDocument, m_asvcDoc) Then
                        m_documentClosedEventHandled = True
                        ' Removing the handler inside itself, together with the flag, keeps the
                        ' close handling to a single run.
                        RemoveHandler DocumentManager.DocumentActivationChanged, AddressOf HandleDocumentActivationChangedEvent
                        If m_editForm.Visible Then
                            m_editForm.ForceToClose()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public Function CheckSectionBasedSurfaces() As Boolean
        ' Returns True at the first surface name that IsSectionBasedSurfaceName accepts, and False
        ' for an empty collection.
        For Each surface As AeccSurface In Surfaces
            If UtilitySectionSurface.IsSectionBasedSurfaceName(surface.Name) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function CheckSampledSources() As Boolean
        ' One SectionSurfaceInfo is reused for the whole scan: it is initialized per alignment,
        ' and ssi.SampleLine is read only after SetSampleLine has chosen the current line.
        Dim ssi As New SectionSurfaceInfo()
        For Each align As AeccAlignment In Alignments
            ssi.Initialize(align, Nothing)
            For Each sl As AeccSampleLine In ssi.SampleLines
                ssi.SetSampleLine(sl)
                For Each sect As AeccSection In ssi.SampleLine.Sections
                    If m_sectionManager.IsSectionSurfaceBased(sect) Then
                        Return True
                    End If
                Next
            Next
        Next
        Return False
    End Function

    Public Function CheckSectionViews() As Boolean
        Dim ssi As New SectionSurfaceInfo()
        For Each align As AeccAlignment In Alignments
            ssi.Initialize(align, Nothing)
            For Each sl As AeccSampleLine In ssi.SampleLines
                ' Any sample line with no section views ends the whole scan with False, even if
                ' later lines hold section-based sections; for example, line A with views and no
                ' section-based sections followed by line B with none gives False.
                If 0 = sl.SectionViews.Count Then
                    Return False
                End If
                ssi.SetSampleLine(sl)
                For Each sect As AeccSection In ssi.SampleLine.Sections
                    If m_sectionManager.IsSectionSurfaceBased(sect) Then
                        Return True
                    End If
                Next
            Next
        Next
        ' Also reached when there are no alignments or no sample lines at all.
        Return False
    End Function

End Class
