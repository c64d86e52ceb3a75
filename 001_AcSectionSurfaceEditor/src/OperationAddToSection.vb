' Adds a section-based breakline to a destination TIN surface at the current station, taking its
' 3D coordinates either from a source polyline or from the matching breakline of a named source
' surface. Initialize stores the polyline. The no-argument Execute then runs InitializeSurfaces,
' IsExistingBreakline and the ByRef Execute in that order, and they share the station, the
' surfaces and a station-keyed breakline dictionary through inherited fields. On success the
' dictionary, the surface boundary and the sample line sections are refreshed. On failure the
' station's breakline is removed from the destination surface and the boundary is rebuilt.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.DatabaseServices

Public Class OperationAddToSection
    Inherits OperationEdit

    Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Add To Section"
    End Sub

    ''' <summary>
    ''' Returns False without touching m_sourcePolyline when the polyline is Nothing or the base
    ''' initialization fails, so the polyline is stored only after the edit option has been
    ''' accepted.
    ''' </summary>
    Public Overloads Function Initialize(ByVal sourcePolyline As Polyline,
                                         ByVal editOption As EditOption) As Boolean

        If sourcePolyline Is Nothing Then
            Return False
        End If
        If Not Initialize(editOption) Then
            Return False
        End If
        m_sourcePolyline = sourcePolyline
        Return True
    End Function

    ''' <summary>
    ''' An empty SourceSurface name is allowed and leaves m_sourceSurface as it was; while it stays
    ''' Nothing, Execute takes its coordinates from the polyline. The destination surface is always
    ''' required.
    ''' </summary>
    Protected Overrides Function InitializeSurfaces() As Boolean

        If m_editOption.SourceSurface.Length > 0 Then
            m_sourceSurface = m_editor.Surfaces.Item(m_editOption.SourceSurface)
            If m_sourceSurface Is Nothing Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError _
                                                       , m_name _
                                                       , "The source surface '" + m_editOption.SourceSurface + "' does not exist.")
                Return False
            End If
        End If

        m_destinationSurface = m_editor.Surfaces.Item(m_editOption.DestinationSurface)
        If m_destinationSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError _
                                                   , m_name _
                                                   , "The destination surface '" + m_editOption.DestinationSurface + "' does not exist.")
            Return False
        End If

        ' Holds the destination's breaklines keyed by station number. An empty dictionary replaces
        ' Nothing, so the later lookup, indexer assignment and Remove never need a null check.
        m_destinationBreaklines = m_editor.SurfaceBreaklineManager().GetSortedSurfaceBreaklines(m_destinationSurface)
        If m_destinationBreaklines Is Nothing Then
            m_destinationBreaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True only when the edit may proceed: the polyline has at least two vertices and the
    ''' destination has no breakline at the current station. A breakline already present at the
    ''' station gives False with a warning.
    ''' </summary>
    Protected Overrides Function IsExistingBreakline() As Boolean

        ' Runs before both checks, which read m_stationNumber and GetStationNameWithUnit.
        InitializeStation()

        ' For example, a polyline with NumberOfVertices = 1 logs an error saying it has only 1
        ' vertex and returns False.
        If m_sourcePolyline.NumberOfVertices < 2 Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError _
                                                   , m_name _
                                                   , "No breakline has been added as the source polyline '" _
                                                     & m_sourcePolyline.Layer & "' has only " _
                                                     & CStr(m_sourcePolyline.NumberOfVertices) _
                                                     & " vertex at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If

        m_destinationBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, _
                                                                                      m_destinationBreaklines)
        If Not (m_destinationBreakline Is Nothing) Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeWarning _
                                                   , m_name _
                                                   , "No breakline has been added as the destination surface '" _
                                                     & m_destinationSurface.Name _
                                                     & "' already has an existing breakline at station '" _
                                                     & GetStationNameWithUnit() & "'")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the new destination breakline through the ByRef argument; the Boolean result is True
    ''' exactly when that argument ends up non-Nothing.
    ''' </summary>
    Protected Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean

        UtilityGeometry.SetSSEOperation = SSE_Operation.Edit

        Dim sampleLineGroup As AeccSampleLineGroup = m_ssInfo.SampleLineGroup
        Dim sampledSurface As AeccSampledSurface = Nothing

        ' Cleared up front so that a failed lookup or a caught exception leaves the caller with
        ' Nothing.
        breakline = Nothing
        Try
            Dim coords() As Double = Nothing
            ' With no source surface, the coordinates are generated from the polyline together
            ' with m_ssInfo.
            If m_sourceSurface Is Nothing Then
                coords = m_editor.PolylineManager.Generate3dCoordinates(m_ssInfo, m_sourcePolyline)
            Else
                ' In copy mode the source breakline is found by the same station-plus-surface
                ' naming scheme used for the new name, so a station the source surface has no
                ' breakline for leaves coords as Nothing and the method returns False without
                ' raising.
                Dim oldBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, _
                                                                                                       m_sourceSurface.Name)
                Dim index As Integer
                m_sourceBreakline = Nothing
                index = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_sourceSurface, _
                                                                             oldBreaklineName, _
                                                                             m_sourceBreakline)
                ' A negative index and a Nothing breakline are both treated as not found.
                If index >= 0 AndAlso Not (m_sourceBreakline Is Nothing) Then
                    coords = CType(m_sourceBreakline, IAcad3DPolyline).Coordinates
                End If
            End If
            If Not coords Is Nothing Then
                ' Pairs the station with the destination surface name, which is the same name the
                ' failure branch of Execute() removes.
                Dim newBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, _
                                                                                                       m_destinationSurface.Name)
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_destinationSurface, _
                                                                                   newBreaklineName, _
                                                                                   coords, _
                                                                                   True)
            End If
        Catch ex As System.Exception
            ' Any exception is logged with its message and turned into a False result, so the
            ' caller goes to its cleanup branch instead of seeing the exception.
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageTypeError _
                                            , m_name _
                                            , "Unable to add polyline '" & m_sourcePolyline.Layer _
                                              & "' to surface '" & m_editOption.DestinationSurface _
                                              & "' at station '" & GetStationNameWithUnit() & "' - Reason: " _
                                              & ex.Message)
            breakline = Nothing
        End Try

        Return Not (breakline Is Nothing)

    End Function

    Public Overrides Sub Execute()

        UtilityGeometry.SetSSEOperation = SSE_Operation.Edit

        Dim sampleLineGroup As AeccSampleLineGroup = m_ssInfo.SampleLineGroup

        ' AndAlso runs IsExistingBreakline only after the surfaces have resolved, so it never
        ' reads a missing destination surface.
        If InitializeSurfaces() AndAlso IsExistingBreakline() Then
            Dim breakline As AeccSurfaceBreakline = Nothing
            If Execute(breakline) Then
                ' The indexer adds or replaces the station entry, and this happens before
                ' UpdateSurfaceBoundary so the boundary is computed with the new breakline
                ' included.
                m_destinationBreaklines(m_stationNumber) = breakline

                ' Only the polyline path registers the polyline and reworks the temporary
                ' breaklines; copying from a source surface skips this.
                If m_sourceSurface Is Nothing Then
                    m_editor.SectionManager.AddSectionPolyline(m_sourcePolyline)
                    Dim updateSSorSoundingOnly As Boolean = False
                    updateSSorSoundingOnly = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
                    ' Temporary breaklines are removed in both branches and recreated only when
                    ' IsOnlyOneSectionBreakline returned True.
                    If updateSSorSoundingOnly Then
                        m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                        m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)
                    Else
                        m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                    End If
                End If
                m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(m_destinationSurface, m_destinationBreaklines, True)

                ' The sample line sections are regenerated first, and the current section surfaces
                ' are then cleaned and reloaded.
                sampleLineGroup.CreateSectionsAtSampleLines()
                m_editor.SectionManager.CleanCurrentSectionSurfaces()
                m_editor.SectionManager.LoadCurrentSectionSurfaces()

            Else
                ' Failure cleanup removes any breakline under this station's destination name and
                ' drops the station key (Remove on a missing key just returns False), then
                ' rebuilds the boundary from the remaining breaklines.
                Dim oldBreaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(m_stationName, _
                                                                                                       m_destinationSurface.Name)
                m_editor.SurfaceBreaklineManager.RemoveSurfaceBreakline(m_destinationSurface, _
                                                                       oldBreaklineName, _
                                                                       False)
                m_destinationBreaklines.Remove(m_stationNumber)
                m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(m_destinationSurface, _
                                                                      m_destinationBreaklines, _
                                                                      True)
            End If
        End If
    End Sub
End Class
