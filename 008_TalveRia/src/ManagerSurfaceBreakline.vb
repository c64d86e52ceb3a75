' Keeps a TIN surface's breaklines in step with the section polylines drawn at the current sample
' line. It finds breaklines either by a station parsed from their description or by an exact
' description, and it adds, removes and replaces them. UpdateSurfaceBreaklines drives a section
' edit in a fixed order: remove the breaklines of erased polylines, strip the boundaries of every
' touched surface, regenerate the breaklines of modified polylines through the
' UpdateSurfaceBreakline overloads, and then restore those boundaries. Most calls go through
' m_editor and its managers, so the current section surface info, logger and performance tracker
' act as shared state. Separate helpers add and remove a pair of temporary offset breaklines when
' a surface has just one section breakline, and drop breakline vertices that do not advance along
' the alignment.
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class ManagerSurfaceBreakline
    Inherits ManagerBase

    ''' <summary>
    ''' The editor is handed straight to ManagerBase, and nothing else is set up here.
    ''' </summary>
    Sub New(sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
    End Sub

    ''' <summary>
    ''' Builds an ascending map from station number to breakline, parsing the station out of each
    ''' description, and skips breaklines whose description gives no station. For example,
    ''' descriptions that yield 150 and 100 come back in the order 100 then 150. It returns Nothing
    ''' when the surface is Nothing, when it has no breaklines, or when anything throws, so callers
    ''' must test for Nothing rather than for an empty map.
    ''' </summary>
    Public Function GetSortedSurfaceBreaklines(surface As AeccTinSurface) As SortedDictionary(Of Double, AeccSurfaceBreakline)
        Dim breaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = Nothing

        If (Not surface Is Nothing) Then

            Try

                Dim surfaceBreaklines As AeccSurfaceBreaklines = surface.Breaklines
                ' With zero breaklines the result stays Nothing instead of becoming an empty
                ' dictionary.
                If surfaceBreaklines.Count > 0 Then
                    breaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)

                    For Each surfaceBreakline As AeccSurfaceBreakline In surface.Breaklines
                        Dim stationName As String = String.Empty
                        If UtilitySectionSurface.ExtractStationName(surfaceBreakline.Description, stationName) Then
                            ' Populate the sorted dictionary
                            Dim stationNumber As Double = Double.Parse(stationName)
                            ' SortedDictionary.Add throws on a duplicate station, and Double.Parse
                            ' throws on text it cannot read; either one lands in the Catch, which
                            ' throws away the whole partly built map.
                            breaklines.Add(stationNumber, surfaceBreakline)
                        End If
                    Next
                End If

            Catch ex As System.Exception
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, "ManagerSurfaceBreakline.GetSortedSurfaceBreaklines", "Unable to get the breaklines of surface '" + surface.Name + "' - Reason: " + ex.Message)
                breaklines = Nothing
            Finally
                ' Finally records the timer whether the scan succeeded or failed.
                m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBreakline.GetSortedSurfaceBreaklines: " + surface.Name)
            End Try

        End If

        Return breaklines
    End Function


    ''' <summary>
    ''' Looks up the breakline whose key equals the given station exactly, so the caller must pass
    ''' the same Double that was parsed into the map. It returns the first entity of that breakline
    ''' when that entity is a 3D polyline, and Nothing otherwise, including when the map is Nothing.
    ''' </summary>
    Public Function GetSurfaceBreakline(stationNumber As Double, breaklines As SortedDictionary(Of Double, AeccSurfaceBreakline)) As Acad3DPolyline
        Dim polyline3d As Acad3DPolyline = Nothing

        If (Not breaklines Is Nothing AndAlso breaklines.ContainsKey(stationNumber)) Then
            Dim breakline As AeccSurfaceBreakline = breaklines(stationNumber)
            Dim entities() = breakline.BreaklineEntities
            ' Only entity 0 is checked; any further entities of the breakline are ignored.
            If (TypeOf (entities(0)) Is Acad3DPolyline) Then polyline3d = entities(0)
        End If

        Return polyline3d
    End Function

    ''' <summary>
    ''' Searches the breaklines in collection order for the first one whose description matches
    ''' exactly and whose first entity is a 3D polyline. It returns that breakline's index and hands
    ''' back the polyline through polyline3d. It returns -1 when nothing matches or on an exception;
    ''' for a Nothing surface it returns -1 and leaves polyline3d untouched. RemoveSurfaceBreakline
    ''' passes the index straight to Breaklines.Remove.
    ''' </summary>
    Public Function GetSurfaceBreakline(surface As AeccTinSurface, description As String, ByRef polyline3d As Acad3DPolyline) As Integer
        GetSurfaceBreakline = -1

        If (Not surface Is Nothing) Then

            Try

                polyline3d = Nothing
                Dim surfaceBreaklines As AeccSurfaceBreaklines = surface.Breaklines
                For i As Integer = 0 To surfaceBreaklines.Count - 1
                    Dim breakline As AeccSurfaceBreakline = surfaceBreaklines.Item(i)
                    If breakline.Description = description Then
                        Dim entities() = breakline.BreaklineEntities
                        If (TypeOf (entities(0)) Is Acad3DPolyline) Then
                            polyline3d = entities(0)
                            GetSurfaceBreakline = i
                            ' Exit Try stops at the first match; the Finally block still records
                            ' the timer.
                            Exit Try
                        End If
                    End If
                Next

            Catch ex As System.Exception
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, "ManagerSurfaceBreakline.GetSurfaceBreakline", "Unable to get the breakline of surface '" + surface.Name + "' - Reason: " + ex.Message)
                polyline3d = Nothing
                GetSurfaceBreakline = -1
            Finally
                m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBreakline.GetSurfaceBreakline: " + description)
            End Try

        End If

    End Function


    ''' <summary>
    ''' Wraps the single polyline in a one-element entity array and adds it as a standard breakline
    ''' with the given description. It returns the new breakline, or Nothing for a Nothing surface
    ''' or a failure.
    ''' </summary>
    Public Function AddSurfaceBreakline(surface As AeccTinSurface, description As String, polyline3d As Acad3DPolyline, Optional rebuild As Boolean = False) As AeccSurfaceBreakline
        AddSurfaceBreakline = Nothing

        If (Not surface Is Nothing) Then

            Try

                Dim entities(0) As AcadEntity
                entities(0) = polyline3d

                ' The surface breaklines are currently being written to the surface by the owner of the boundary
                ' The surface breaklines may also be written by another class if necessary
                ' Even though the last parameter is 1, this setting is not used. It is just there to keep the interops happy.
                Dim surfaceBreaklines As AeccSurfaceBreaklines = surface.Breaklines
                ' The surface boundary is removed before the breakline is added, and this method
                ' does not put it back. UpdateSurfaceBreaklines later reapplies boundaries through
                ' UpdateSurfaceBoundary.
                m_editor.SurfaceBoundaryManager.RemoveSurfaceBoundary(surface)
                AddSurfaceBreakline = surfaceBreaklines.AddStandardBreakline(entities, description, 1.0)
                m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBreakline.AddSurfaceBreakline: " + description)
                ' Rebuilding is optional and off by default, so a caller can add several
                ' breaklines and rebuild once.
                If rebuild Then
                    m_editor.SurfaceManager.RebuildSurface(surface)
                End If

            Catch ex As System.Exception
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, "ManagerSurfaceBreakline.AddSurfaceBreakline", "Unable to add the breakline of surface '" + surface.Name + "' - Reason: " + ex.Message)
                AddSurfaceBreakline = Nothing
            Finally
            End Try

        End If
    End Function

    ''' <summary>
    ''' Removes the breakline with this exact description and deletes its 3D polyline from the
    ''' drawing, rebuilding the surface if asked. It returns True whenever no exception occurs, even
    ''' if no breakline matched. It returns False only for a Nothing surface or a failure, which is
    ''' why callers treat True as leave to go ahead.
    ''' </summary>
    Public Function RemoveSurfaceBreakline(surface As AeccTinSurface, description As String, Optional rebuild As Boolean = False) As Boolean
        RemoveSurfaceBreakline = False

        If (Not surface Is Nothing) Then

            Try

                Dim polyline3d As Acad3DPolyline = Nothing
                Dim index As Integer = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(surface, description, polyline3d)
                If index >= 0 Then
                    If Not polyline3d Is Nothing Then
                        ' The breakline comes out of the surface collection first, and the
                        ' polyline it used is deleted afterwards.
                        surface.Breaklines.Remove(index)
                        polyline3d.Delete()
                        m_editor.PerformanceTracker.CheckTimer("ManagerSurfaceBreakline.RemoveSurfaceBreakline: " + description)
                        If rebuild Then
                            m_editor.SurfaceManager.RebuildSurface(surface)
                        End If
                    End If
                End If
                ' This line is also reached when index is -1, so finding nothing still counts as
                ' success.
                RemoveSurfaceBreakline = True

            Catch ex As System.Exception
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, "ManagerSurfaceBreakline.RemoveSurfaceBreakline", "Unable to remove the breakline of surface '" + surface.Name + "' - Reason: " + ex.Message)
            End Try

        End If

    End Function

    ''' <summary>
    ''' Replaces a breakline. When add is False, the old breakline is removed and the surface is
    ''' rebuilt, and the result of that removal decides whether to go on. When add is True, removal
    ''' is skipped entirely. A 3D polyline is then built from the flat x,y,z array, named after the
    ''' surface and given the style, added as a breakline without a rebuild, and the matching sample
    ''' line is then widened. The result is Nothing when the surface is Nothing, the removal fails
    ''' or the polyline cannot be created.
    ''' </summary>
    Public Function UpdateSurfaceBreakline(surface As AeccTinSurface, breaklineName As String, coordinate3ds As Double(), Optional add As Boolean = False, _
                                           Optional SectionStyleName As String = "") As AeccSurfaceBreakline
        UpdateSurfaceBreakline = Nothing
        If Not surface Is Nothing Then

            ' The add parameter is reused to hold the removal result, so a False from
            ' RemoveSurfaceBreakline skips the rest.
            If Not add Then add = m_editor.SurfaceBreaklineManager.RemoveSurfaceBreakline(surface, breaklineName, True)

            If add Then
                Dim upd3dPolyline As Acad3DPolyline = m_editor.PolylineManager.Create3dPolyline(surface.Name, coordinate3ds, SectionStyleName)
                If Not upd3dPolyline Is Nothing Then
                    ' The sample line update below runs even if AddSurfaceBreakline returned
                    ' Nothing, as long as the polyline exists.
                    UpdateSurfaceBreakline = m_editor.SurfaceBreaklineManager.AddSurfaceBreakline(surface, breaklineName, upd3dPolyline)

                    ' Relocate the vertices of the sample line that fall outside of the design alignment
                    UpdateSampleLine(upd3dPolyline, breaklineName)
                End If
            End If
        End If
    End Function

    ' Ensure sample lines are within the determine boundary of extended design alignment
    Private Sub UpdateSampleLine(polyline3d As Acad3DPolyline, sBreakline As String)
        ' Uses the current section surface info to find the sample line at the breakline's
        ' station. It then compares the offsets of the polyline's end vertices with those of the
        ' sample line's end vertices, and moves a sample line end outward to the polyline's XY,
        ' keeping the sample line's own Z. Sample line ends are only ever pushed outward and never
        ' pulled in. Any exception is swallowed, which leaves the sample line as it was.
        Dim ssInfo As SectionSurfaceInfo = m_editor.SectionManager.CurrentSectionSurfaceInfo
        Dim alignment As AeccAlignment = ssInfo.Alignment

        Dim station_1 As Double = 0.0
        Dim sNameStationSplit As String = ""
        Dim nSampleIndex As Integer = 0
        Dim sampleLine As AeccSampleLine = Nothing

        Dim list_polyline3dcoordinates_startVertex As New List(Of Double)
        Dim list_polyline3dcoordinates_endVertex As New List(Of Double)
        Dim polyline3d_startoffset As Double = 0.0
        Dim polyline3d_endoffset As Double = 0.0

        Dim list_sampleLinecoordinates_startVertex As New List(Of Double)
        Dim list_sampleLinecoordinates_endVertex As New List(Of Double)
        Dim sampleLine_startoffset As Double = 0.0
        Dim sampleLine_endoffset As Double = 0.0
        Dim sampleLine_startstation As Double = 0.0
        Dim sampleLine_endstation As Double = 0.0

        Dim polyline3d__startstation As Double = 0.0
        Dim polyline3d__endstation As Double = 0.0

        ' The station is taken from the second '|'-separated field of the breakline name; if that
        ' field is missing or will not convert to a Double, the Catch quietly skips the whole
        ' update.
        Dim split() = sBreakline.Split("|".ToCharArray)

        Try
            ' Getting the station of the breakline
            station_1 = Convert.ToDouble(split(1))

            ' Getting the sample line based on the station
            sNameStationSplit = ssInfo.GetStationTextName(station_1)
            ' The station is turned into its text name and then into an index into the sample line
            ' collection.
            nSampleIndex = ssInfo.GetAnyStationIndex(sNameStationSplit)
            sampleLine = ssInfo.SampleLines.Item(nSampleIndex)

            ' Polyline3d to sample line - Start
            ' Get the Polyline3d coordinates
            ' For Start vertex
            list_polyline3dcoordinates_startVertex.Add(DirectCast(polyline3d.Coordinates, Double())(0))
            ' Coordinates is a flat array of x,y,z triplets, so elements 0 to 2 are the polyline's
            ' start vertex.
            list_polyline3dcoordinates_startVertex.Add(DirectCast(polyline3d.Coordinates, Double())(1))
            list_polyline3dcoordinates_startVertex.Add(DirectCast(polyline3d.Coordinates, Double())(2))

            ' For End vertex
            list_polyline3dcoordinates_endVertex.Add(DirectCast(polyline3d.Coordinates, Double())(DirectCast(polyline3d.Coordinates, Double()).Count - 3))
            ' The last three elements, Count-3 to Count-1, form the end vertex.
            list_polyline3dcoordinates_endVertex.Add(DirectCast(polyline3d.Coordinates, Double())(DirectCast(polyline3d.Coordinates, Double()).Count - 2))
            list_polyline3dcoordinates_endVertex.Add(DirectCast(polyline3d.Coordinates, Double())(DirectCast(polyline3d.Coordinates, Double()).Count - 1))

            ' Get the two Sample Line vertices
            ' For Sample Line Start vertex
            list_sampleLinecoordinates_startVertex.Add(DirectCast(sampleLine.Vertices.Item(0).Location, Double())(0))
            ' Only the first and last sample line vertices are read; any vertices in between take
            ' no part.
            list_sampleLinecoordinates_startVertex.Add(DirectCast(sampleLine.Vertices.Item(0).Location, Double())(1))
            list_sampleLinecoordinates_startVertex.Add(DirectCast(sampleLine.Vertices.Item(0).Location, Double())(2))

            ' For Sample Line End vertex
            list_sampleLinecoordinates_endVertex.Add(DirectCast(sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location, Double())(0))
            list_sampleLinecoordinates_endVertex.Add(DirectCast(sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location, Double())(1))
            list_sampleLinecoordinates_endVertex.Add(DirectCast(sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location, Double())(2))

            ' Get the stations of Polyline3d coordinates and SampleLine Start/End vertices
            alignment.StationOffset(list_polyline3dcoordinates_startVertex(0), list_polyline3dcoordinates_startVertex(1), polyline3d__startstation, polyline3d_startoffset)
            ' StationOffset works from X and Y alone and returns station and offset through its
            ' ByRef arguments; Z plays no part in the comparison.
            alignment.StationOffset(list_polyline3dcoordinates_endVertex(0), list_polyline3dcoordinates_endVertex(1), polyline3d__endstation, polyline3d_endoffset)

            alignment.StationOffset(list_sampleLinecoordinates_startVertex(0), list_sampleLinecoordinates_startVertex(1), sampleLine_startstation, sampleLine_startoffset)
            alignment.StationOffset(list_sampleLinecoordinates_endVertex(0), list_sampleLinecoordinates_endVertex(1), sampleLine_startstation, sampleLine_endoffset)
            ' Polyline3d to sample line - End

            ' Check if the Polyline3d that is outside (and overlapping) the extended design alignment
            If polyline3d_startoffset < polyline3d_endoffset Then
                ' The polyline runs from the lower to the higher offset, so its start is compared
                ' with the sample line start and its end with the sample line end. For example,
                ' polyline offsets -30 to 25 against sample line offsets -20 to 20 move both ends:
                ' -30 < -20 and 25 > 20. Equal start and end offsets change nothing.
                If polyline3d_startoffset < sampleLine_startoffset Then
                    ' The new vertex keeps the sample line's elevation, so only its plan position
                    ' changes.
                    list_polyline3dcoordinates_startVertex(2) = list_sampleLinecoordinates_startVertex(2)

                    ' Moving the sample line start vertex
                    sampleLine.Vertices.Item(0).Location = list_polyline3dcoordinates_startVertex.ToArray()
                End If

                ' The end is moved only when the polyline reaches past the sample line's end
                ' offset.
                If polyline3d_endoffset > sampleLine_endoffset Then
                    list_polyline3dcoordinates_endVertex(2) = list_sampleLinecoordinates_endVertex(2)

                    ' Moving the sample line end vertex
                    sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location = list_polyline3dcoordinates_endVertex.ToArray()
                End If
            ElseIf polyline3d_startoffset > polyline3d_endoffset Then
                ' The polyline is drawn the other way round, so its end, which has the lower
                ' offset, is compared with the sample line start.
                If polyline3d_endoffset < sampleLine_startoffset Then
                    list_polyline3dcoordinates_endVertex(2) = list_sampleLinecoordinates_startVertex(2)

                    ' Moving the sample line start vertex
                    sampleLine.Vertices.Item(0).Location = list_polyline3dcoordinates_endVertex.ToArray()
                End If

                ' The sample line's end vertex is moved when the polyline's start reaches farther
                ' than the sample line does.
                If polyline3d_startoffset > sampleLine_endoffset Then
                    ' The polyline start supplies the new XY for the sample line end, again with
                    ' the sample line's own Z.
                    list_polyline3dcoordinates_startVertex(2) = list_sampleLinecoordinates_endVertex(2)

                    ' Moving the sample line end vertex
                    sampleLine.Vertices.Item(sampleLine.Vertices.Count - 1).Location = list_polyline3dcoordinates_startVertex.ToArray()
                End If
            End If

        Catch ex As Exception
            '-- Do nothing
        End Try
    End Sub


#Region "UpdateSurfaceBreakline() w/o section surface info"
#End Region


    ''' <summary>
    ''' Looks the surface up by name and hands over to the surface-based overload. It does nothing
    ''' and returns Nothing for a Nothing or empty coordinate array. No style name is passed, so the
    ''' polyline gets the default empty style.
    ''' </summary>
    Public Function UpdateSurfaceBreakline(surfaceName As String, breaklineName As String, coordinate3ds As Double(), Optional add As Boolean = False) As AeccSurfaceBreakline
        UpdateSurfaceBreakline = Nothing

        If (Not coordinate3ds Is Nothing AndAlso coordinate3ds.Length > 0) Then
            Dim surface1 As AeccTinSurface = m_editor.Surfaces(surfaceName)
            UpdateSurfaceBreakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(surface1, breaklineName, coordinate3ds, add)
        End If
    End Function

    ''' <summary>
    ''' Reads the target surface name from the section polyline's layer and skips polylines whose
    ''' layer yields none. It builds the breakline name from the current sample line's station and
    ''' the surface name, generates 3D coordinates from the 2D polyline, and always replaces the
    ''' breakline (add False), so the old breakline is removed and the surface rebuilt first.
    ''' </summary>
    Private Function UpdateSurfaceBreakline(ssInfo As SectionSurfaceInfo, polyline2d As AcadLWPolyline) As AeccSurfaceBreakline
        UpdateSurfaceBreakline = Nothing

        If Not (polyline2d Is Nothing) Then
            Dim surfaceName As String = Nothing
            If UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, surfaceName) Then
                ' SectionPoly|101+50.00[/Offset[|Minor]]
                Dim breaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(ssInfo.SampleLine.Station, surfaceName)
                Dim coordinate3ds As Double() = m_editor.PolylineManager.Generate3dCoordinates(ssInfo, polyline2d)
                UpdateSurfaceBreakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(surfaceName, breaklineName, coordinate3ds, False)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same as the lightweight polyline version but for a database Polyline, with add passed
    ''' through; UpdateSurfaceBreaklines calls it with False, so the existing breakline is replaced.
    ''' </summary>
    Public Function UpdateSurfaceBreakline(ssInfo As SectionSurfaceInfo, polyline2d As Polyline, Optional add As Boolean = False) As AeccSurfaceBreakline
        UpdateSurfaceBreakline = Nothing

        If Not (polyline2d Is Nothing) Then
            Dim surfaceName As String = Nothing
            If UtilitySectionSurface.GetSectionBasedSurfaceName(polyline2d.Layer, surfaceName) Then
                ' SectionPoly|101+50.00[/Offset[|Minor]]
                Dim breaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(ssInfo.SampleLine.Station, surfaceName)
                Dim coordinate3ds As Double() = m_editor.PolylineManager.Generate3dCoordinates(ssInfo, polyline2d)
                UpdateSurfaceBreakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(surfaceName, breaklineName, coordinate3ds, add)
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies one section edit in four passes and collects every surface touched in surfaceNames,
    ''' each name only once. Entries are removed from erasedSectionPolylines and
    ''' modifiedSectionPolylines as they succeed, so whatever is left in those lists afterwards is
    ''' what failed or had no surface. The names in both lists are layer names of section polylines.
    ''' </summary>
    Public Sub UpdateSurfaceBreaklines(ssInfo As SectionSurfaceInfo, availableSectionPolylines As List(Of Polyline), modifiedSectionPolylines As List(Of String), erasedSectionPolylines As List(Of String))
        Dim surfaceNames As List(Of String) = New List(Of String)
        ' The station name is formatted once and used for every erased polyline's breakline name.
        Dim stationName As String = UtilitySectionSurface.FormatStationName(ssInfo.SampleLine.Station)
        Dim surfaceName As String = String.Empty
        Dim breaklineName As String = String.Empty
        Dim sectionPolylineName As String = String.Empty

        ' Erase the breaklines for each erased section break
        For i As Integer = erasedSectionPolylines.Count - 1 To 0 Step -1
            ' The list is walked backwards so that RemoveAt(i) does not shift entries that have
            ' not been visited yet.
            sectionPolylineName = erasedSectionPolylines(i)

            If UtilitySectionSurface.GetSectionBasedSurfaceName(sectionPolylineName, surfaceName) Then
                Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)
                breaklineName = UtilitySectionSurface.FormatSectionBasedBreaklineName(stationName, surfaceName)
                ' No rebuild here; because RemoveSurfaceBreakline also returns True when no
                ' breakline matched, such entries are dropped from the list as well.
                If m_editor.SurfaceBreaklineManager.RemoveSurfaceBreakline(surface, breaklineName) Then
                    erasedSectionPolylines.RemoveAt(i)
                    If Not surfaceNames.Contains(surfaceName) Then surfaceNames.Add(surfaceName)
                End If
            End If
        Next

        ' Remove the breaklines and the boundaries from each surface that is still attached to the section
        If modifiedSectionPolylines.Count > 0 Then
            ' This first pass over the modified polylines only gathers surface names, so that
            ' boundaries can come off before any breakline is regenerated.
            For Each sectionPolyline As Polyline In availableSectionPolylines
                sectionPolylineName = sectionPolyline.Layer
                If modifiedSectionPolylines.Contains(sectionPolylineName) Then
                    If (UtilitySectionSurface.GetSectionBasedSurfaceName(sectionPolylineName, surfaceName)) Then
                        Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)
                        If Not surfaceNames.Contains(surfaceName) Then surfaceNames.Add(surfaceName)
                    End If
                End If
            Next

            ' Boundaries are stripped from every touched surface, including surfaces only touched
            ' by the erase pass.
            For Each surfaceName In surfaceNames
                Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)
                m_editor.SurfaceBoundaryManager.RemoveSurfaceBoundary(surface)
            Next
        End If

        ' Add the new breaklines and the boundaries to each surface that is still attached to the section
        If modifiedSectionPolylines.Count > 0 Then
            ' This second pass regenerates each modified polyline's breakline. Removing from
            ' modifiedSectionPolylines is allowed here because the loop enumerates
            ' availableSectionPolylines.
            For Each sectionPolyline As Polyline In availableSectionPolylines
                sectionPolylineName = sectionPolyline.Layer
                If modifiedSectionPolylines.Contains(sectionPolylineName) Then
                    If (UtilitySectionSurface.GetSectionBasedSurfaceName(sectionPolylineName, surfaceName)) Then
                        Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)
                        Dim surfaceBreakline As AeccSurfaceBreakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(ssInfo, sectionPolyline, False)
                        If (Not surfaceBreakline Is Nothing) Then
                            modifiedSectionPolylines.Remove(sectionPolylineName)
                            If Not surfaceNames.Contains(surfaceName) Then surfaceNames.Add(surfaceName)
                        End If
                    End If
                End If
            Next
        End If

        ' Update the boundaries for each surface that is still attached to the section
        For Each surfaceName In surfaceNames
            ' Each touched surface gets its boundary reapplied through UpdateSurfaceBoundary with
            ' True as the second argument.
            Dim surface As AeccTinSurface = m_editor.Surfaces.Item(surfaceName)
            m_editor.SurfaceBoundaryManager.UpdateSurfaceBoundary(surface, True)
        Next

    End Sub

    ''' <summary>
    ''' Counts the breaklines whose description yields a station and returns True only when exactly
    ''' one does. For example, breaklines at stations 100 and 120 give False, and no breakline with
    ''' a station gives False. An exception ends the scan silently, and the count then covers only
    ''' the entries added before it. The surface is passed ByRef but is never reassigned.
    ''' </summary>
    Public Function IsOnlyOneSectionBreakline(ByRef surface As AeccTinSurface) As Boolean
        ' check if surface contains only one surface breakline
        ' return true for only one surface breakline along the section. Otherwise, return false.
        Dim bIsOnlyOne As Boolean = False

        Dim bHasBreakline As Boolean = False
        Dim stationName As String = ""
        Dim value As Double = 0.0
        Dim dictBreakline As New SortedDictionary(Of Double, AeccSurfaceBreakline)

        If (Not surface Is Nothing) Then

            Try

                If surface.Breaklines.Count > 0 Then

                    For Each surfaceBreakline As AeccSurfaceBreakline In surface.Breaklines

                        If UtilitySectionSurface.ExtractStationName(surfaceBreakline.Description, stationName) Then
                            ' Populate the sorted dictionary
                            value = Double.Parse(stationName)
                            dictBreakline.Add(value, surfaceBreakline)
                            bHasBreakline = True
                        End If

                    Next

                Else
                    bIsOnlyOne = False
                End If

            Catch ex As Exception
                '-- Do nothing
            End Try
        End If

        If bHasBreakline Then
            If dictBreakline.Count = 1 Then
                bIsOnlyOne = True
            Else
                bIsOnlyOne = False
            End If
        End If

        Return bIsOnlyOne
    End Function

    ''' <summary>
    ''' When the surface has exactly one section breakline, takes that breakline's 3D polyline and
    ''' flattens it to a lightweight polyline. It offsets that polyline 0.001 to each side, rebuilds
    ''' two 3D polylines from the offset XY and the original Z values, and adds them as one
    ''' breakline carrying a fixed description. It then rebuilds the surface.
    ''' RemoveTemporaryBreaklines later finds that breakline by the same description text. Returns
    ''' True only when all of this completes.
    ''' </summary>
    Public Function CreateTemporaryBreaklines(ByRef surface As AeccTinSurface) As Boolean
        Dim bSucce As Boolean = False
        Dim descBreaklineTemporary As String = "TEMPORARY_BREAKLINES_FOR_SINGLE_SECTION"

        Dim lWPolylineSection As AcadLWPolyline = Nothing

        Dim polyline3D As Acad3DPolyline = Nothing
        Dim polyline3D_LEFT As Acad3DPolyline = Nothing
        Dim polyline3D_RIGHT As Acad3DPolyline = Nothing

        Dim temporaryleftLWPolyline As AcadLWPolyline = Nothing
        Dim temporaryrightLWPolyline As AcadLWPolyline = Nothing

        Dim surfaceBreakline As AeccSurfaceBreakline = Nothing

        Dim bIsOnlyOneSectionBreakline As Boolean = False

        Dim layerName As String = ""
        Dim stationName As String = ""

        Dim dictBreakline As SortedDictionary(Of Double, AeccSurfaceBreakline) = Nothing

        ' TO CREATE TEMPORARY BREAKLINES ONLY WHEN THE SECTION IS INSIDE ONLY ONE SURFACEBREAKLINE, otherwise, no need to add breaklines
        bIsOnlyOneSectionBreakline = IsOnlyOneSectionBreakline(surface)

        Try
            ' Proceeds only when the surface is not Nothing and exactly one breakline carries a
            ' station; otherwise the result is False.
            If Not surface Is Nothing = True And bIsOnlyOneSectionBreakline Then

                Dim stationBreakline As String = ""
                Dim stationValue As Double = 0.0

                Try

                    If surface.Breaklines.Count > 0 Then
                        dictBreakline = New SortedDictionary(Of Double, AeccSurfaceBreakline)

                        For Each surfaceBreakline In surface.Breaklines
                            If UtilitySectionSurface.ExtractStationName(surfaceBreakline.Description, stationBreakline) Then
                                ' Populate the sorted dictionary
                                stationValue = Double.Parse(stationBreakline)
                                dictBreakline.Add(stationValue, surfaceBreakline)
                            End If
                        Next
                    End If

                Catch ex As System.Exception
                    '-- Do nothing
                End Try

                ' GET BREAKLINES
                If dictBreakline.ContainsKey(stationValue) Then
                    ' Because only one description yielded a station, stationValue still holds
                    ' that breakline's key after the loop ends.
                    surfaceBreakline = dictBreakline(stationValue)
                    Dim entities() = surfaceBreakline.BreaklineEntities
                    If (TypeOf (entities(0)) Is Acad3DPolyline) Then polyline3D = entities(0)
                End If

                ' GET SECTION LAYER NAME
                layerName = polyline3D.Layer

                ' GET THE COORDINATES
                Dim coordinates3D() As Double = polyline3D.Coordinates

                ' MAKE A TEMPORARY BREAKLINES
                Dim newList3dCoordinates As New List(Of Double)

                ' Each pass copies X and Y, and the manual idx + 2 plus the loop's own step
                ' advances three places, so Z is dropped. For example, [x0,y0,z0,x1,y1,z1] becomes
                ' [x0,y0,x1,y1].
                For idx As Integer = 0 To coordinates3D.Count - 1
                    newList3dCoordinates.Add(coordinates3D(idx))
                    newList3dCoordinates.Add(coordinates3D(idx + 1))
                    idx = idx + 2
                Next idx

                Dim newCoordinates3D() As Double = newList3dCoordinates.ToArray()

                ' List of X and Y coordinates
                Dim listXCoordinate As New List(Of Double)
                Dim listYCoordinate As New List(Of Double)
                ' The offset distance on each side; the two temporary lines lie 0.002 apart.
                Const delta As Double = 0.001     '-- moving values to make polylines LEFT and RIGHT

                ' Creating polylines LEFT and RIGHT based from the extracted X and Y coordinates
                Dim arrXCoordinates As Double() = New Double() {0.0}
                Dim arrYCoordinates As Double() = New Double() {0.0}

                ' CREATE A LWPOLYLINE for moving
                lWPolylineSection = m_editor.Document.ModelSpace.AddLightWeightPolyline(newCoordinates3D)

                ' OFFSET TWO POLYLINES (one moving juts right, one moving just to the left)
                Dim objectsTemporaryLeftOffset() As Object = lWPolylineSection.Offset(-delta)
                Dim objectsTemporaryRightOffset() As Object = lWPolylineSection.Offset(+delta)

                ' Offset returns an array of new objects; the first one on each side is used.
                temporaryleftLWPolyline = objectsTemporaryLeftOffset(0)
                temporaryrightLWPolyline = objectsTemporaryRightOffset(0)

                ' Both lists are pre-sized to the original 3D array length so that slots can be
                ' assigned by index below.
                For index As Integer = 0 To coordinates3D.Count - 1
                    listXCoordinate.Add(0.0)
                    listYCoordinate.Add(0.0)
                Next

                ' arrXCoordinates receives the left offset's flat XY array and arrYCoordinates the
                ' right offset's; listXCoordinate becomes the left 3D line and listYCoordinate the
                ' right one.
                arrXCoordinates = temporaryleftLWPolyline.Coordinates
                arrYCoordinates = temporaryrightLWPolyline.Coordinates

                Dim listIndex As Integer = 0

                ' Each pass reads one XY pair, with index stepping by two, into slots listIndex
                ' and listIndex+1, then jumps three places and leaves the Z slot empty. For
                ' example, the pair at index 2 and 3 lands in slots 3 and 4.
                For index As Integer = 0 To newCoordinates3D.Count - 1
                    listXCoordinate(listIndex) = arrXCoordinates(index)
                    listYCoordinate(listIndex) = arrYCoordinates(index)
                    listXCoordinate(listIndex + 1) = arrXCoordinates(index + 1)
                    listYCoordinate(listIndex + 1) = arrYCoordinates(index + 1)

                    ' Leave one value for the Z coordinate
                    listIndex = listIndex + 3
                    index = index + 1
                Next

                ' Add Z coordinates
                For index As Integer = 2 To coordinates3D.Count - 1
                    ' Visits positions 2, 5, 8 and so on, the Z slots, and copies the original
                    ' elevation into both temporary lines.
                    listXCoordinate(index) = coordinates3D(index)
                    listYCoordinate(index) = coordinates3D(index)
                    index = index + 2
                Next

                ' Delete the section to adjust
                lWPolylineSection.Delete()

                ' Removing an extra Z coordinate - START
                temporaryleftLWPolyline.Delete()
                ' The flattened section and both 2D offsets are only helpers for the geometry and
                ' are deleted once their coordinates are copied.
                temporaryrightLWPolyline.Delete()
                ' Removing an extra Z coordinate - END

                polyline3D_LEFT = m_editor.Document.ModelSpace.Add3DPoly(listXCoordinate.ToArray())
                polyline3D_RIGHT = m_editor.Document.ModelSpace.Add3DPoly(listYCoordinate.ToArray())

                ' Set Layer Name
                polyline3D_LEFT.Layer = layerName
                ' Both temporary lines take the original breakline's layer.
                polyline3D_RIGHT.Layer = layerName

                ' Adding the polylines to surface breaklines
                Dim newPolylineEntities() As AcadEntity
                Dim polylines(1) As AcadEntity

                polylines(0) = polyline3D_LEFT
                polylines(1) = polyline3D_RIGHT

                newPolylineEntities = polylines
                ' Both lines go into a single breakline, so they are removed together by
                ' description.
                surface.Breaklines.AddStandardBreakline(newPolylineEntities, descBreaklineTemporary, 0.1)

                ' The surface is rebuilt at once so that the temporary breakline takes effect.
                surface.Rebuild()

                bSucce = True

            Else
                bSucce = False
            End If

        Catch ex As System.Exception
            ' The failure is logged and bSucce stays False.
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, "ManagerSurfaceBreakline.CreateTemporaryBreaklines", "Unable to add the breakline of surface '" + surface.Name + "' - Reason: " + ex.Message)
        Finally
        End Try

        Return bSucce
    End Function

    ''' <summary>
    ''' Finds the breakline with this exact description and splits each of its 3D polylines into
    ''' vertices. Consecutive vertices are compared using the values StationOffset stores in
    ''' station_1 and station_2, and only vertices where that value increases are kept. If any
    ''' vertex is dropped, the kept vertices are written back to the polyline. The surface is not
    ''' rebuilt here.
    ''' </summary>
    Public Sub FixOverlappingBreaklineSegments(ByRef surface As AeccTinSurface, sBreaklineDesc As String)
        Dim bIsAnyLineFixed As Boolean = False
        Dim ssInfo As SectionSurfaceInfo = Nothing

        Dim alignment As AeccAlignment = Nothing

        Dim surfaceBreakline As AeccSurfaceBreakline = Nothing
        Dim breaklineEntities As Object()
        Dim polyline3d As Acad3DPolyline = Nothing
        Dim polyline3dCoordinates As Double()
        Dim polyline3dCoordinates_AsFixed As Double()

        Dim station_1 = 0.0
        Dim station_2 = 0.0
        Dim offset_1 = 0.0
        Dim offset_2 = 0.0
        Dim startCoordinates As Double() = Nothing
        Dim endCoordinates As Double() = Nothing
        Dim newBreaklineSegments As New List(Of Double())
        Dim newBreaklineSegmentsAsFixed As New List(Of Double())

        Try

            ssInfo = m_editor.SectionManager.CurrentSectionSurfaceInfo
            alignment = ssInfo.Alignment

            ' Find the breakline of the surface specified
            If (Not surface Is Nothing) Then

                Try

                    If surface.Breaklines.Count > 0 Then
                        For i As Integer = 0 To surface.Breaklines.Count - 1
                            If surface.Breaklines(i).Description = sBreaklineDesc Then
                                surfaceBreakline = surface.Breaklines(i)
                                Exit For
                            End If
                        Next
                    End If

                Catch ex As System.Exception
                    '-- Do nothing
                End Try

                ' Nothing is changed when no breakline has this description.
                If surfaceBreakline Is Nothing Then Exit Try

                ' GET BREAKLINES
                breaklineEntities = surfaceBreakline.BreaklineEntities
                For i As Integer = 0 To breaklineEntities.Count - 1
                    newBreaklineSegments.Clear()
                    newBreaklineSegmentsAsFixed.Clear()
                    bIsAnyLineFixed = False
                    If (TypeOf (breaklineEntities(i)) Is Acad3DPolyline) Then polyline3d = breaklineEntities(i)
                    polyline3dCoordinates = polyline3d.Coordinates

                    ' The manual k + 2 plus the loop's own step advances three places, one x,y,z
                    ' vertex per pass.
                    For k As Integer = 0 To polyline3dCoordinates.Count - 1
                        Dim coordinates3d As Double() = New Double() {
                                                                        polyline3dCoordinates(k),
                                                                        polyline3dCoordinates(k + 1),
                                                                        polyline3dCoordinates(k + 2)
                                                                     }

                        newBreaklineSegments.Add(coordinates3d)
                        k = k + 2
                    Next


                    ' EVALUATE the breakline is overlapping with other breaKLINE IF THE LEFT OFFSET IS LOWER THAN THE NEXT RIGHT OFFSET
                    For idx As Integer = 0 To newBreaklineSegments.Count - 2 Step 1
                        startCoordinates = newBreaklineSegments(idx)          ' FIRST BREAKLINE
                        endCoordinates = newBreaklineSegments(idx + 1)        ' SECOND BREAKLINE (the line is OVERLAPPING the first breakline)

                        alignment.StationOffset(startCoordinates(0), startCoordinates(1), offset_1, station_1)      ' for start
                        alignment.StationOffset(endCoordinates(0), endCoordinates(1), offset_2, station_2)      ' for end

                        ' The first vertex is kept only when it comes before the second.
                        If idx = 0 Then
                            If station_1 < station_2 Then
                                newBreaklineSegmentsAsFixed.Add(startCoordinates)
                            End If
                        End If

                        ' When a vertex does not advance, the manual idx + 1 also skips the next
                        ' pair. For example, values 0, 5, 3, 8, 10 keep vertices 0, 1 and 4:
                        ' vertex 2 fails, and vertex 3 is never compared with its neighbour.
                        If station_2 > station_1 Then
                            newBreaklineSegmentsAsFixed.Add(endCoordinates)
                        Else
                            bIsAnyLineFixed = True
                            idx = idx + 1
                        End If
                    Next


                    If bIsAnyLineFixed Then
                        ' ADD the coordinates into the polyline
                        Dim listNewCoordinates As New List(Of Double)

                        For index As Integer = 0 To newBreaklineSegmentsAsFixed.Count - 1
                            listNewCoordinates.Add(newBreaklineSegmentsAsFixed(index)(0))
                            listNewCoordinates.Add(newBreaklineSegmentsAsFixed(index)(1))
                            listNewCoordinates.Add(newBreaklineSegmentsAsFixed(index)(2))
                        Next

                        polyline3dCoordinates_AsFixed = listNewCoordinates.ToArray()

                        ' The polyline is only rewritten when at least one vertex was dropped.
                        polyline3d.Coordinates = polyline3dCoordinates_AsFixed
                    End If
                Next
            End If

        Catch ex As System.Exception
            ' Failures are logged and the polyline keeps whatever coordinates it had at that
            ' point.
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccError, "ManagerSurfaceBreakline.FixOverlappingBreaklineSegments", "Unable to update the breakline of surface '" + surface.Name + "' - Reason: " + ex.Message)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Runs only when the flag says the surface no longer has a single section breakline. It then
    ''' removes every breakline whose description contains the temporary text, deletes its entities,
    ''' and rebuilds the surface once if anything was removed. Exceptions are swallowed silently.
    ''' </summary>
    Public Sub RemoveTemporaryBreaklines(ByRef surface As AeccTinSurface,
                                         bIsOnlyOneSectionBreakline As Boolean)

        ' check any temporary (fake, during the section edit) breakline inserted because
        ' the section is inside only one breakline
        ' Other than that, do nothing.
        Dim temporaryInsertedBreaklineDescription As String = "TEMPORARY_BREAKLINES_FOR_SINGLE_SECTION"

        Dim surfaceBreakline As AeccSurfaceBreakline = Nothing
        Dim breaklineEntities As Object()
        Dim polyline3d As Acad3DPolyline

        Dim stationName As String = ""
        Dim bHasTemporaryBreakline As Boolean = False

        Try
            If (Not surface Is Nothing) And bIsOnlyOneSectionBreakline.Equals(False) Then

                '-- Removing the temporary breaklines if more than one breakline inside from the section
                If surface.Breaklines.Count > 0 Then

                    ' Walking backwards keeps the indices still to be visited valid after
                    ' Remove(i).
                    For i As Integer = surface.Breaklines.Count - 1 To 0 Step -1

                        surfaceBreakline = surface.Breaklines.Item(i)

                        If surfaceBreakline.Description.Contains(temporaryInsertedBreaklineDescription) Then
                            bHasTemporaryBreakline = True
                            breaklineEntities = surfaceBreakline.BreaklineEntities

                            ' Remove breakline in the surface
                            surface.Breaklines.Remove(i)

                            ' Delete breakline object
                            For idx As Integer = 0 To breaklineEntities.Count - 1
                                ' Each entity is assigned to an Acad3DPolyline before being
                                ' deleted, since the temporary lines are created as 3D polylines.
                                polyline3d = breaklineEntities(idx)
                                polyline3d.Delete()
                            Next idx
                        End If
                    Next
                End If


                '-- rebuild the surface when there is a temporary breakline
                If bHasTemporaryBreakline Then
                    ' Rebuild the surface
                    surface.Rebuild()
                End If

            End If
        Catch ex As System.Exception
            '-- Do nothing
        Finally
        End Try

    End Sub

End Class
