' Runs a surface edit over a range of cross-section stations, and provides one such edit that
' lengthens the ends of the destination surface's breaklines until they meet the target surface's
' breaklines. Execute first resolves both surfaces and their breakline collections, then walks the
' chosen station indices. For each station it builds the section info, fetches and flattens both
' breaklines in IsExistingBreakline, and calls the overridable per-station Execute. Each breakline
' returned is written back into the destination collection under its station, and the surface
' boundary is rebuilt once at the end if any station changed.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class OperationBatchEdit
    Inherits OperationEdit

    ''' <summary>
    ''' Set to defaults in the constructor and replaced by the Initialize overload; Execute reads it
    ''' to pick the station range.
    ''' </summary>
    Protected m_applyOption As ApplyOption

    Protected m_targetSurface As AeccTinSurface = Nothing
    ''' <summary>
    ''' Sorted collection keyed by a Double that is looked up and written with m_stationNumber;
    ''' filled once per batch by InitializeSurfaces.
    ''' </summary>
    Protected m_targetBreaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = Nothing
    ''' <summary>
    ''' Per-station working objects, replaced on every IsExistingBreakline call while the batch loop
    ''' moves through the stations.
    ''' </summary>
    Protected m_targetBreakline As Acad3DPolyline = Nothing
    Protected m_targetPolyline As Polyline = Nothing

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        ' A structure field starts with zeroed members, so Initialize gives it its defaults until
        ' the Initialize overload replaces it.
        m_applyOption.Initialize()
    End Sub

    Public Overrides Function IsBatchOperation() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The base Initialize runs first; if it fails, the apply option is not stored and keeps the
    ''' constructor defaults.
    ''' </summary>
    Public Overloads Function Initialize(ByVal editOption As EditOption, ByVal applyOption As ApplyOption) As Boolean
        If Initialize(editOption) = False Then
            Return False
        End If
        m_applyOption = applyOption
        Return True
    End Function

    Public Overrides Function GetApplyOption() As ApplyOption
        Return m_applyOption
    End Function

    ''' <summary>
    ''' Checks run in order (target surface, destination surface, then their breakline collections)
    ''' and stop at the first failure with an error log. Execute depends on all four fields being
    ''' set before its station loop.
    ''' </summary>
    Protected Overrides Function InitializeSurfaces() As Boolean
        'check if source surface exists
        m_targetSurface = m_editor.Surfaces(m_editOption.TargetSurface)
        If m_targetSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "The target surface '" & m_editOption.TargetSurface & "' does not exist.")
            Return False
        End If
        'check if destination surface exists
        m_destinationSurface = m_editor.Surfaces(m_editOption.DestinationSurface)
        If m_destinationSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "The destination surface '" & m_editOption.DestinationSurface & "' does not exist.")
            Return False
        End If
        'get the collection of source breaklines
        m_targetBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_targetSurface)
        If m_targetBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "The target surface '" & m_editOption.TargetSurface & "' has no breakline.")
            Return False
        End If
        'get the collection of destination breaklines
        m_destinationBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_destinationSurface)
        If m_destinationBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "The destination surface '" & m_editOption.DestinationSurface & "' has no breakline.")
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function IsExistingBreakline() As Boolean
        ' Runs before the lookups, which key on m_stationNumber and on the current m_ssInfo.
        InitializeStation()
        'get source breakline
        m_targetBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_targetBreaklines)
        m_targetPolyline = m_editor.PolylineManager.Create2DPolylineFrom3DPolyline(m_ssInfo, m_targetBreakline)
        'check if source breakline exists
        If m_targetPolyline Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.WARNING, m_name, "No editing has been done as the target surface '" & CType(m_targetSurface, IAeccTinSurface).Name & "' has no breakline at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If
        ' At least two vertices are required because the extend step reads vertices 0 and 1 and
        ' the last two vertices.
        If m_targetPolyline.NumberOfVertices < 2 Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "No editing has been done as the target surface '" & CType(m_targetSurface, IAeccTinSurface).Name & "' has only " & CStr(m_targetPolyline.NumberOfVertices) & " vertex at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If

        'get destination breakline
        m_destinationBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_destinationBreaklines)
        m_destinationPolyline = m_editor.PolylineManager.Create2DPolylineFrom3DPolyline(m_ssInfo, m_destinationBreakline)
        'check if destination breakline exists
        If m_destinationPolyline Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.WARNING, m_name, "No editing has been done as the destination surface '" & CType(m_destinationSurface, IAeccTinSurface).Name & "' has no breakline at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If
        If m_destinationPolyline.NumberOfVertices < 2 Then
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "No editing has been done as the destination surface '" & CType(m_destinationSurface, IAeccTinSurface).Name & "' has only " & CStr(m_destinationPolyline.NumberOfVertices) & " vertex at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Aborts the whole batch with nothing changed if surfaces or breakline collections cannot be
    ''' resolved.
    ''' </summary>
    Public Overrides Sub Execute()
        If InitializeSurfaces() = False Then
            Return
        End If

        Dim ssInfo As SectionSurfaceInfo = m_editor.SectionManager.CurrentSectionSurfaceInfo
        Dim currentStationIndex As Integer = ssInfo.GetCurrentStationIndex
        Dim startStationIndex As Integer = currentStationIndex
        Dim endStationIndex As Integer = -1
        ' Example: current index 3 with EndStation resolving to 6 gives stations 3 to 6. If it
        ' resolves to 1, the For loop runs zero times. AllStations with 10 sample lines gives 0 to
        ' 9, and any other style edits only the current station.
        If m_applyOption.Value = ApplyOption.Style.EndStation Then
            endStationIndex = ssInfo.GetAnyStationIndex(m_applyOption.EndStationString)
        ElseIf m_applyOption.Value = ApplyOption.Style.AllStations Then
            startStationIndex = 0
            endStationIndex = ssInfo.SampleLines.Count - 1
        Else
            endStationIndex = startStationIndex
        End If
        Dim count As Integer = 0
        For i As Integer = startStationIndex To endStationIndex
            ' The current station reuses its existing section info; other stations get a freshly
            ' created one.
            If i = currentStationIndex Then
                m_ssInfo = ssInfo
            Else
                m_ssInfo = m_editor.SectionManager.CreateSectionSurfaceInfo(i)
            End If
            ' Stations whose breaklines are missing or too short are skipped without calling the
            ' per-station edit.
            If IsExistingBreakline() = True Then
                Dim returnBreakline As AeccSurfaceBreakline = Nothing
                If Execute(returnBreakline) = True Then
                    ' The indexer replaces the station's entry or adds one, so later station
                    ' lookups and the boundary update see the edited breakline.
                    m_destinationBreaklines(m_stationNumber) = returnBreakline
                    count += 1
                End If
            End If
        Next
        ' The boundary is rebuilt once after the loop, and only when at least one station returned
        ' a new breakline.
        If count > 0 Then
            m_editor.EditForm.SetWaitDisplay(True, "update surface boundary", True)
            m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(m_destinationSurface, m_destinationBreaklines, True)
        End If
    End Sub
End Class

Public Structure TrimOption
    Public MaxTrimPercent As Double
    Public Sub Initialize()
        MaxTrimPercent = 40
    End Sub
End Structure

Public Structure ExtendOption
    Public Enum Style
        Horizontal
        Vertical
        Continuous
        Percent
        Ratio
    End Enum
    Public Value As Style
    Public PercentSlope As Double
    Public RatioSlope As Double
    Public Sub Initialize()
        Value = Style.Continuous
        PercentSlope = 100
        RatioSlope = 1
    End Sub
End Structure

''' <summary>
''' For each enabled side, intersects a line built from the destination polyline's end segment and
''' that side's ExtendOption with the target polyline, then adds the hit point as a new end vertex.
''' </summary>
Public Class OperationBatchExtendAcrossSections
    Inherits OperationBatchEdit

    Private m_leftExtendOption As ExtendOption
    Private m_rightExtendOption As ExtendOption

    ''' <summary>
    ''' Working geometry for the side being processed; both are reset before each intersection
    ''' search.
    ''' </summary>
    Private m_currLinearEntity As LinearEntity2d = Nothing
    Private m_currReversedRay As Ray2d = Nothing

    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Batch Extend Across Sections"
        m_leftExtendOption.Initialize()
        m_rightExtendOption.Initialize()
    End Sub

    ''' <summary>
    ''' Stores left and right extend settings only after the base initialization succeeds.
    ''' </summary>
    Public Overloads Function Initialize(ByVal editOption As EditOption, ByVal applyOption As ApplyOption, ByVal leftExtendOption As ExtendOption, ByVal rightExtendOption As ExtendOption) As Boolean
        If MyBase.Initialize(editOption, applyOption) = False Then
            Return False
        End If
        m_leftExtendOption = leftExtendOption
        m_rightExtendOption = rightExtendOption
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when a vertex was added on at least one side and updating the breakline
    ''' produced a result. Cases needing no extension, and caught exceptions, return False, so the
    ''' batch loop does not count them.
    ''' </summary>
    Protected Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean
        breakline = Nothing
        Dim editingPerformed As Boolean = False
        Dim extendSucceededOnRight As Boolean = False
        Dim extendPerformedOnRight As Boolean = False
        Dim extendSucceededOnLeft As Boolean = False
        Dim extendPerformedOnLeft As Boolean = False

        m_editor.EditForm.SetWaitDisplay(True, "extend " & GetStationNameWithUnit, False)
        Try
            Dim destLeftPoint As Point2d = Nothing
            Dim destRightPoint As Point2d = Nothing
            Dim extPoint As Point2d = Nothing
            Dim segIndex As Integer = -1
            ' Shared UtilityGeometry state is set before any CreateLinearEntity or
            ' FindIntersectPoint call, which run against it.
            UtilityGeometry.SetDestinationPolyline(m_destinationPolyline)
            UtilityGeometry.SetTargetPolyline(m_targetPolyline)
            UtilityGeometry.SetSSEOperation = SSE_Operation.Extend
            'extend left end point of destination polyline
            If m_editOption.EditOnLeft Then
                ' On the left, vertex 1 is the inner point and vertex 0 is the end point, so the
                ' line runs outward past the left end.
                destLeftPoint = m_destinationPolyline.GetPoint2dAt(1)
                destRightPoint = m_destinationPolyline.GetPoint2dAt(0)
                m_currLinearEntity = UtilityGeometry.CreateLinearEntity(destLeftPoint, destRightPoint, True, m_leftExtendOption)
                m_currReversedRay = Nothing
                extPoint = Nothing
                segIndex = UtilityGeometry.FindIntersectPoint(m_targetPolyline, True, m_leftExtendOption.Value, m_currLinearEntity, m_currReversedRay, extPoint)
                If segIndex >= 0 Then
                    'the destination left point will project onto the target breakline, so no extend needed
                    If extPoint = destRightPoint Then
                        m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.INFORMATION, m_name, "At station '" & GetStationNameWithUnit() & "', no left extending needed as surface '" & m_editOption.DestinationSurface & "' already intersects surface '" & m_editOption.TargetSurface & "' at the left end point.")
                        extendSucceededOnLeft = True
                    ElseIf extPoint.X <= destRightPoint.X Then
                        'destinaton surface intersects target surface
                        'need to extend the left end point of the destination breakline
                        'the target polyline may have vertices between the two end points of the extended linear entity
                        m_destinationPolyline.AddVertexAt(0, extPoint, 0, 0, 0)
                        extendSucceededOnLeft = True
                        extendPerformedOnLeft = True
                    End If
                End If
                If extendSucceededOnLeft = False Then
                    m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.INFORMATION, m_name, "At station '" & GetStationNameWithUnit() & "', no left extending done as surface '" & m_editOption.DestinationSurface & "' does not intersect surface '" & m_editOption.TargetSurface & "' at the left end point.")
                End If
            End If
            'extend right end point of destination polyline
            If m_editOption.EditOnRight Then
                ' Indices taken from the current vertex count always give the last segment, even
                ' after a left vertex was prepended.
                destLeftPoint = m_destinationPolyline.GetPoint2dAt(m_destinationPolyline.NumberOfVertices - 2)
                destRightPoint = m_destinationPolyline.GetPoint2dAt(m_destinationPolyline.NumberOfVertices - 1)
                m_currLinearEntity = UtilityGeometry.CreateLinearEntity(destLeftPoint, destRightPoint, False, m_rightExtendOption)
                extPoint = Nothing
                m_currReversedRay = Nothing
                segIndex = UtilityGeometry.FindIntersectPoint(m_targetPolyline, False, m_rightExtendOption.Value, m_currLinearEntity, m_currReversedRay, extPoint)
                If segIndex >= 0 Then
                    'the destination right point will project onto the target breakline, so no extend needed
                    If extPoint = destRightPoint Then
                        m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.INFORMATION, m_name, "At station '" & GetStationNameWithUnit() & "', no right extending needed as surface '" & m_editOption.DestinationSurface & "' already intersects surface '" & m_editOption.TargetSurface & "' at the right end point.")
                        extendSucceededOnRight = True
                    ElseIf extPoint.X >= destRightPoint.X Then
                        'destinaton surface intersects target surface
                        'need to extend the right end point of the destination breakline
                        'the target polyline may have vertices between the two end points of the extended linear entity
                        m_destinationPolyline.AddVertexAt(m_destinationPolyline.NumberOfVertices, extPoint, 0, 0, 0)
                        extendSucceededOnRight = True
                        extendPerformedOnRight = True
                    End If
                End If
                If extendSucceededOnRight = False Then
                    m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.INFORMATION, m_name, "At station '" & GetStationNameWithUnit() & "', no right extending done as surface '" & m_editOption.DestinationSurface & "' does not intersect surface '" & m_editOption.TargetSurface & "' at the right end point.")
                End If
            End If
            ' UpdateSurfaceBreakline is called only when a vertex was actually added, so an
            ' unchanged polyline leaves breakline as Nothing.
            If extendPerformedOnLeft = True OrElse extendPerformedOnRight = True Then
                'do not use reverse direction as in extend across section reverse = reverse station baseline
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_ssInfo, m_destinationPolyline, False)

            End If
            ' When the destination surface has only one section breakline, the temporary
            ' breaklines are removed first and then recreated from the current state.
            Dim bOnlyOneSectionBreakline As Boolean = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
            If bOnlyOneSectionBreakline = True Then
                'update boundary temp breaklines if necessary
                m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)
            End If

        Catch ex As Exception
            m_editor.EventMessageLogger.LogMessage(TinSurfacesEventMessageType.ERROR, m_name, "Unable to extend surface '" & m_editOption.DestinationSurface & "' against surface '" & m_editOption.TargetSurface & "' at station '" & GetStationNameWithUnit() & "' - Reason: " & ex.Message)
            breakline = Nothing
        End Try
        Return (breakline Is Nothing = False)
    End Function

End Class
