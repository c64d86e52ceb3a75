Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand


''' <summary>
''' Adds the source polyline, or a copy of a source surface's breakline at the same station, to
''' the destination surface as a section breakline at the current station. Result holds the last
''' error or warning text, which is also sent to the event log.
''' </summary>
Public Class OperationAddToSection
    Inherits OperationEdit

    ''' <summary>
    ''' Stays empty unless a step fails or is skipped.
    ''' </summary>
    Private m_result As String


    ' ======================================
    '             Constuctor
    ' ======================================

    ' Default constructor
    Public Sub New(ByVal sectionSurfaceEditor As TalveRia.Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Add To Section"
        m_result = ""
    End Sub


    ' ======================================
    '                Properties
    ' ======================================

    Public ReadOnly Property Result As String
        Get
            Result = m_result
        End Get
    End Property


    ' ======================================
    '             Public functions
    ' ======================================

    ' Initialize the source polyline and edit option
    Public Function Initialize(ByVal sourcePolyline As Polyline,
                               ByVal editOption As EditOption) As Boolean
        ' OrElse means the base Initialize is not called when the polyline is Nothing, and on
        ' failure m_sourcePolyline is not assigned.
        If sourcePolyline Is Nothing OrElse Not MyBase.Initialize(editOption) Then
            Return False
        Else
            m_sourcePolyline = sourcePolyline
            Return True
        End If
    End Function

    ' Initialize the source and destination surfaces
    Protected Overrides Function InitializeSurfaces() As Boolean
        ' An empty source surface name means polyline mode, so no source surface is looked up
        ' and elevations come from the polyline itself.
        If m_editOption.SourceSurface.Length > 0 Then
            m_sourceSurface = m_editor.Surfaces.Item(m_editOption.SourceSurface)
            If m_sourceSurface Is Nothing Then
                m_result = "The source surface '" & m_editOption.SourceSurface & "' does not exist."
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aecMessageError, m_name, m_result)
                Return False
            End If
        End If

        m_destinationSurface = m_editor.Surfaces.Item(m_editOption.DestinationSurface)
        If m_destinationSurface Is Nothing Then
            m_result = "The destination surface '" & m_editOption.DestinationSurface & "' does not exist."
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aecMessageError, m_name, m_result)
            Return False
        End If

        ' A surface without section breaklines gets an empty dictionary, so later assignment
        ' and Remove by station need no null check.
        m_destinationBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_destinationSurface)
        If m_destinationBreaklines Is Nothing Then m_destinationBreaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)
        Return True
    End Function


    ' Check if the destination surface already has an existing breakline at the current station
    Protected Overrides Function IsExistingBreakline() As Boolean
        ' The station has to be set first because the error text and the breakline lookup both
        ' depend on it.
        Call InitializeStation()

        ' A single vertex cannot form a breakline, and returning False stops the operation
        ' before anything is written.
        If (m_sourcePolyline.NumberOfVertices < 2) Then
            m_result = "No breakline has been added as the source polyline '" & m_sourcePolyline.Layer & "' has only " & m_sourcePolyline.NumberOfVertices & " vertex at station '" & GetStationNameWithUnit() & "'"
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aecMessageError, m_name, m_result)
            Return False
        End If

        ' Each surface keeps only one section breakline per station, so an existing one is
        ' kept and reported as a warning rather than replaced.
        m_destinationBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_destinationBreaklines)
        If Not m_destinationBreakline Is Nothing Then
            m_result = "No breakline has been added as the destination surface '" & m_destinationSurface.Name & "' already has an existing breakline at station '" & GetStationNameWithUnit() & "'"
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aecMessageWarning, m_name, m_result)
            Return False
        End If

        Return True
    End Function

    ' Execute the operation
    Protected Overloads Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean
        UtilityGeometry.SetSSEOperation = SSE_Operation.Edit
        Dim dataLink As AeccSampledSurface = Nothing
        Dim sampleLineGroup As AeccSampleLineGroup = m_ssInfo.SampleLineGroup

        ' Initialize dataLink, sampleLineGroup, sourceBreakline and destinationBreakline
        breakline = Nothing

        Try
            Dim new3DPolylinePoints() As Double = Nothing
            If m_sourceSurface Is Nothing Then
                ' If there is no source surface, create a new 3D polyline. 
                ' Intersect the source polyline with source surface and destination surface to get elevations
                new3DPolylinePoints = m_editor.PolylineManager.Generate3dCoordinates(m_ssInfo, m_sourcePolyline)
            Else
                ' If there is a source surface, get the existing 3D polyline from the source surface
                Dim sourceBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, m_sourceSurface.Name)

                ' Set the source breakline
                Dim sourceBreaklineIndex As Integer
                m_sourceBreakline = Nothing
                ' The source breakline is found by the same station-based name format used for
                ' the destination, so copying only works if the source surface already has a
                ' section breakline at this station.
                sourceBreaklineIndex = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_sourceSurface, sourceBreaklineName, m_sourceBreakline)
                ' A negative index or a missing breakline leaves the points as Nothing, so
                ' nothing is added and Execute returns False.
                If sourceBreaklineIndex >= 0 AndAlso Not m_sourceBreakline Is Nothing Then
                    new3DPolylinePoints = DirectCast(m_sourceBreakline, Autodesk.AutoCAD.Interop.Common.IAcad3DPolyline).Coordinates
                Else
                    m_result = "No breakline has been added as the source surface '" & m_sourceSurface.Name & "' has no breakline at station '" & GetStationNameWithUnit() & "'"
                    m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aecMessageError, m_name, m_result)
                End If
            End If

            If Not new3DPolylinePoints Is Nothing Then
                ' Get the breakline name for destination breakline
                Dim breaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, m_destinationSurface.Name)

                ' Add the breakline to the destination surface
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_destinationSurface, breaklineName, new3DPolylinePoints, True, m_editOption.SectionStyle)
            End If
        Catch ex As System.Exception
            ' Any exception is logged and turned into a False result, so the caller takes its
            ' removal branch.
            m_result = "Unable to add polyline '" & m_sourcePolyline.Layer & "' to surface '" & m_editOption.DestinationSurface & "' at station '" & GetStationNameWithUnit() & "' - Reason: " & ex.Message
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aecMessageError, m_name, m_result)
            breakline = Nothing
        End Try

        ' Success depends only on a breakline having been returned.
        Execute = (Not breakline Is Nothing)
    End Function

    ' Execute the operation
    Public Overrides Sub Execute()
        UtilityGeometry.SetSSEOperation = SSE_Operation.Edit
        Dim sampleLineGroup As AeccSampleLineGroup = m_ssInfo.SampleLineGroup

        ' Initialize m_destinationSurface, m_destinationBreaklines and m_destinationBreakline
        If Not InitializeSurfaces() Then Exit Sub

        ' Check if the destination surface has an existing breakline at the current station
        If Not IsExistingBreakline() Then Exit Sub

        ' Execute the operation
        Dim breakline As AeccSurfaceBreakline = Nothing
        ' On failure the else branch removes any breakline with this station's name and drops
        ' the station key, so a partial add does not stay on the surface.
        ' SortedDictionary.Remove on a missing key only returns False.
        If Execute(breakline) Then
            ' Add the breakline to the dictionary of breaklines for the destination surface
            m_destinationBreaklines.Item(m_stationNumber) = breakline

            ' If there is no source surface, create a new source section polyline
            If m_sourceSurface Is Nothing Then
                ' Add a section polyline
                m_editor.SectionManager.AddSectionPolyline(m_sourcePolyline, False)
                ' Create temporary breaklines on touching surfaces
                Dim bRemoveTempBreaklines As Boolean = False
                ' Temporary breaklines are rebuilt only while this is the surface's sole
                ' section breakline. Removing before creating keeps old temporary breaklines
                ' from being duplicated.
                bRemoveTempBreaklines = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
                If bRemoveTempBreaklines Then
                    ' First remove any temporary breaklines
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)

                    ' Then create temporary breaklines
                    m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)
                Else
                    ' If other section breaklines have existed then remove the temp breaklines
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                End If
            End If

            ' Move surface boundaries to match the surface breaklines
            m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(m_destinationSurface, m_destinationBreaklines, True)

            ' Sample the sand create section 
            sampleLineGroup.CreateSectionsAtSampleLines()
            m_editor.SectionManager.CleanCurrentSectionSurfaces(m_addpolydestinationsurfaceName, True, False)
        Else
            ' Remove the 3D breakline from the destination surface
            Dim breaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, m_destinationSurface.Name)
            m_editor.SurfaceBreaklineManager.RemoveSurfaceBreakline(m_destinationSurface, breaklineName, False)

            ' Remove the breakline from the dictionary of destination surface
            m_destinationBreaklines.Remove(m_stationNumber)

            ' Move surface boundaries to match the surface breaklines
            m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(m_destinationSurface, m_destinationBreaklines, True)
        End If
    End Sub
End Class
