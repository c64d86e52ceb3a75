' Merges the breaklines of a source section surface and a target section surface at one
' sample-line station into one new breakline on a destination surface. InitializeSurfaces resolves
' the three surfaces and their sorted breaklines once. For each station, IsExistingBreakline
' resets the per-station fields, builds 2D polylines for source and target, and refuses the
' station when the destination already has a breakline there. Execute then builds the merged
' polyline and writes it back. In Dominant style the target polyline absorbs the source ends; in
' High or Low style the two polylines are split at their intersections and the preferred piece
' between each pair of intersections is kept.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common

''' <summary>
''' The surfaces, breaklines, polylines, m_ssInfo, m_stationNumber and m_name used throughout are
''' not declared here and come from OperationBatchEdit; the fields below hold only the state of one
''' station's merge.
''' </summary>
Public Class OperationBatchMergeAcrossSections
    Inherits OperationBatchEdit

#Region "Members"

    ''' <summary>
    ''' Selects Dominant, High or Low merging and carries the offsets, gap tolerance and
    ''' truncate/fill switches that the helpers read. Initialize replaces it as a whole.
    ''' </summary>
    Private m_mergeOption As MergeOption
    ''' <summary>
    ''' Passed to every UtilityGeometry trim, extend, join and combine call and to
    ''' CreateLinearEntity; only the constructor sets it, to Vertical.
    ''' </summary>
    Private m_extendOption As ExtendOption

    ''' <summary>
    ''' Record whether the left or right ends of the two polylines were linked at the current
    ''' station. The Fill…WithTolerance or Combine…WithDominant methods write them and
    ''' MergePolylines or CombinePolylines read them, so the writers must run first.
    ''' </summary>
    Private m_leftGapFilled As Boolean = False
    Private m_rightGapFilled As Boolean = False

    ''' <summary>
    ''' Set by MergePolylines on whichever side reported more intersection points, just before
    ''' duplicates are stripped from that side.
    ''' </summary>
    Private m_sourceHasMismatchedIntersectionPoints As Boolean = False
    Private m_targetHasMismatchedIntersectionPoints As Boolean = False

    ''' <summary>
    ''' Kept parallel to the point collections below: entry k belongs to intersection point k, so
    ''' RemoveMismatchedIntersectionPoints deletes from both at the same index to keep them aligned.
    ''' </summary>
    Private m_sourceIntersectSegmentIndexCollection As New ArrayList ' contains intersected segments' first vertex indices
    Private m_targetIntersectSegmentIndexCollection As New ArrayList ' contains intersected segments' first vertex indices

    ''' <summary>
    ''' Intersection points found from the source side and from the target side; once their counts
    ''' agree, MergePolylines inserts the source-side points between the kept pieces.
    ''' </summary>
    Private m_sourceIntersectPointCollection As New Point2dCollection
    Private m_targetIntersectPointCollection As New Point2dCollection

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Sets the name used as the log source for every message and sets default options; a later
    ''' Initialize call replaces the merge option but leaves the extend option as set here.
    ''' </summary>
    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)
        m_name = "Batch Merge Across Sections"
        ' Both option values receive defaults here, so an operation used without the
        ' three-argument Initialize still has a defined merge style.
        m_mergeOption.Initialize()
        m_extendOption.Initialize()
        m_extendOption.Value = ExtendOption.Style.Vertical
    End Sub

#End Region

#Region "Interface"

    ''' <summary>
    ''' Runs the base two-argument Initialize first and stores the merge option only when that
    ''' succeeds; on False the constructor's default merge option stays in place.
    ''' </summary>
    Public Overloads Function Initialize(ByVal editOption As EditOption,
                               ByVal applyOption As ApplyOption,
                               ByVal mergeOption As MergeOption) As Boolean
        If Initialize(editOption, applyOption) = False Then Return False

        m_mergeOption = mergeOption

        Return True
    End Function

#End Region

#Region "Implementation"

    ''' <summary>
    ''' Clears everything one station's merge leaves behind. IsExistingBreakline calls it first, so
    ''' stale intersection lists or gap flags from the previous station never reach
    ''' RemoveMismatchedIntersectionPoints, ComparePolylines or the prepend/append steps in
    ''' MergePolylines.
    ''' </summary>
    Private Sub Reset()
        m_leftGapFilled = False
        m_rightGapFilled = False

        m_sourceHasMismatchedIntersectionPoints = False
        m_targetHasMismatchedIntersectionPoints = False

        ' The segment-index and point collections are cleared together, which keeps their entries
        ' parallel for the next station.
        m_sourceIntersectSegmentIndexCollection.Clear()
        m_targetIntersectSegmentIndexCollection.Clear()

        m_sourceIntersectPointCollection.Clear()
        m_targetIntersectPointCollection.Clear()
    End Sub

    ''' <summary>
    ''' Resolves the source, target and destination surfaces by the names held in m_editOption and
    ''' loads their breaklines sorted by a Double key. It stops at the first missing item, logs an
    ''' error and returns False, so later items are not looked up.
    ''' </summary>
    Protected Overrides Function InitializeSurfaces() As Boolean
        m_sourceSurface = m_editor.Surfaces.Item(m_editOption.SourceSurface)
        If m_sourceSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "The source surface '" & m_editOption.SourceSurface & _
                                                   "' does not exist.")
            Return False
        End If

        m_targetSurface = m_editor.Surfaces.Item(m_editOption.TargetSurface)
        If m_targetSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "The target surface '" & m_editOption.TargetSurface & _
                                                   "' does not exist.")
            Return False
        End If

        m_destinationSurface = m_editor.Surfaces.Item(m_editOption.DestinationSurface)
        If m_destinationSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "The destination surface '" & m_editOption.DestinationSurface & _
                                                   "' does not exist.")
            Return False
        End If

        '---------------------------------------------------------------------
        ' The source and target surfaces must have breaklines
        '---------------------------------------------------------------------
        m_sourceBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_sourceSurface)
        ' Source and target must both supply breaklines, because every station merge reads one
        ' breakline from each.
        If m_sourceBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "The source surface '" & m_editOption.SourceSurface & _
                                                   "' has no breakline.")
            Return False
        End If

        m_targetBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_targetSurface)
        If m_targetBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "The target surface '" & m_editOption.TargetSurface & _
                                                   "' has no breakline.")
            Return False
        End If

        ' The destination may start with no breaklines. An empty dictionary replaces Nothing, so
        ' the later per-station GetSurfaceBreakline call always receives a dictionary.
        m_destinationBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_destinationSurface)
        If m_destinationBreaklines Is Nothing Then
            m_destinationBreaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the current station is ready to merge: source and target each yield a
    ''' polyline with at least two vertices, and the destination has no breakline there. Execute
    ''' reads the polylines built here, so it depends on this check having run and passed for the
    ''' same station.
    ''' </summary>
    Protected Overrides Function IsExistingBreakline() As Boolean
        ' reset for the next breakline
        Reset()

        ' Runs before the lookups below, which read m_stationNumber.
        InitializeStation()

        '---------------------------------------------------------------------------
        ' The source and target surfaces must have one and only one vertex
        ' at the current station
        '---------------------------------------------------------------------------
        ' polyline for the source surface @ current station
        m_sourceBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_sourceBreaklines)

        ' A Nothing polyline is reported as no breakline at this station. For the source this is
        ' logged only as a warning; the same case on the target is logged as an error.
        m_sourcePolyline = m_editor.PolylineManager.Create2dPolyline(m_ssInfo, m_sourceBreakline)
        If m_sourcePolyline Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccWarningMessage,
                                                   m_name, "No merging has been done as the source surface '" _
                                                           & m_sourceSurface.Name & "' has no breakline at station '" _
                                                           & GetStationNameWithUnit() & "'")
            Return False
        ElseIf m_sourcePolyline.NumberOfVertices < 2 Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "No merging has been done as the source surface '" _
                                                           & m_sourceSurface.Name & "' has only " & m_sourcePolyline.NumberOfVertices _
                                                           & " vertex at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If

        ' polyline for the target surface @ current station
        m_targetBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_targetBreaklines)

        ' Same checks as for the source polyline. Together they ensure both polylines have at
        ' least one segment when Execute starts.
        m_targetPolyline = m_editor.PolylineManager.Create2dPolyline(m_ssInfo, m_targetBreakline)
        If m_targetPolyline Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "No merging has been done as the target surface '" _
                                                           & m_targetSurface.Name & "' has no breakline at station '" _
                                                           & GetStationNameWithUnit() & "'")
            Return False
        ElseIf m_targetPolyline.NumberOfVertices < 2 Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage,
                                                   m_name, "No merging has been done as the target surface '" _
                                                           & m_targetSurface.Name & "' has only " & m_targetPolyline.NumberOfVertices _
                                                           & " vertex at station '" & GetStationNameWithUnit() & "'")
            Return False
        End If

        '---------------------------------------------------------------------------
        ' The destination surface must not have one and only one vertex
        ' at the current station
        '---------------------------------------------------------------------------
        ' polyline for the destination surface @ current station
        m_destinationBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_destinationBreaklines)

        ' Any breakline the destination already has at this station stops the merge, so the batch
        ' never writes a second breakline where one exists.
        If m_destinationBreakline Is Nothing = False Then
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccWarningMessage,
                                                   m_name, "No merging has been done as the destination surface '" _
                                                           & m_destinationSurface.Name & "' already has an existing breakline at station '" _
                                                           & GetStationNameWithUnit() & "'")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the merged polyline for the current station, writes it to the destination surface and
    ''' returns it through breakline; the result is True only when breakline ends up set. Exceptions
    ''' from the helpers, including the mismatch and no-intersection cases raised in MergePolylines,
    ''' are caught here, logged with the station name and turned into False.
    ''' </summary>
    Protected Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean
        ' Both outputs are cleared first, so a path that never builds a polyline reports failure
        ' rather than a result left over from an earlier station.
        breakline = Nothing
        m_destinationPolyline = Nothing

        Try
            ' Dominant style skips truncation and tolerance filling; the target absorbs the source
            ' ends directly in CombinePolylines.
            If m_mergeOption.Value = MergeOption.Style.Dominant Then
                m_destinationPolyline = CombinePolylines()
            Else
                ' Order matters here. Truncation comes first so gap distances are measured between
                ' trimmed ends. Filling comes next so m_leftGapFilled and m_rightGapFilled are set
                ' before MergePolylines reads them; otherwise MergePolylines would see the False
                ' values left by Reset.
                TruncateWithinOffsetLimits()
                FillGapWithTolerance()
                m_destinationPolyline = MergePolylines()
            End If

            ' MergePolylines can return Nothing without throwing when no intersection was found
            ' and the gap value is not 0. Nothing is written then, and Execute returns False with
            ' no log entry.
            If m_destinationPolyline Is Nothing = False Then
                ' The polyline is written to the surface first, because the overlap repair and the
                ' temporary-breakline handling below act on the destination surface as it stands
                ' after this update.
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_ssInfo, m_destinationPolyline, False)

                ' remove any overlapping breakline segments with the surface
                m_editor.SurfaceBreaklineManager.FixOverlappingBreaklineSegments(m_destinationSurface,
                                                                                 breakline.Description)

                Dim OnlyOneSectionBreakline As Boolean = False

                OnlyOneSectionBreakline = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)

                ' Temporary breaklines are removed in both branches; they are recreated only when
                ' the destination holds a single section breakline.
                If OnlyOneSectionBreakline = True Then

                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                    m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)

                Else

                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)

                End If

                ' Sections are regenerated at the sample lines after the surface changes, so the
                ' section data reflect the merged breakline.
                Dim sampleLineGroup As AeccSampleLineGroup = m_ssInfo.SampleLineGroup
                sampleLineGroup.CreateSectionsAtSampleLines()
            End If
        Catch ex As Exception
            ' The log names source and target by their option names and includes ex.Message, which
            ' carries the reason text raised in MergePolylines.
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccErrorMessage, m_name,
                                                   "Unable to merge surface '" & m_editOption.SourceSurface & _
                                                   "' and surface '" & m_editOption.TargetSurface & _
                                                   "' at station '" & GetStationNameWithUnit() & _
                                                   "' - Reason: " & ex.Message)
            ' Clears a breakline already returned by UpdateSurfaceBreakline when a later step
            ' failed, so the return value reports the failure.
            breakline = Nothing
        End Try

        Return breakline Is Nothing = False
    End Function

    ''' <summary>
    ''' Strips duplicate intersection points from the second collection. Both lists are walked from
    ''' the back. When a point of the first list equals entry j of the second list, and entry j-1
    ''' equals it too, entry j is removed from both the point and segment-index collections. Returns
    ''' the new count. Example: first [A, B], second [A, B, B]: B matches entries 2 and 1, entry 2
    ''' goes, leaving [A, B] and a return of 2. Extra points that are not duplicated stay, so the
    ''' counts can still differ afterwards.
    ''' </summary>
    Private Function RemoveMismatchedIntersectionPoints(ByVal intersectPointCollection1 As Point2dCollection,
                                                         ByVal intersectSegmentIndexCollection2 As ArrayList,
                                                         ByVal intersectPointCollection2 As Point2dCollection) As Integer
        ' Both counts are last indices, so the loops run down to 0, and an empty collection skips
        ' its loop entirely.
        Dim count1 As Integer = intersectPointCollection1.Count - 1
        Dim count2 As Integer = intersectPointCollection2.Count - 1

        Dim i As Integer
        Dim j As Integer
        Dim point1 As Point2d
        Dim point2 As Point2d

        ' begin from the trailing point
        For i = count1 To 0 Step -1
            point1 = intersectPointCollection1.Item(i)

            ' from back to front
            For j = count2 To 0 Step -1

                point2 = intersectPointCollection2.Item(j)

                If point1 = point2 Then
                    ' The twin must sit directly before j; a match at index 0 has no predecessor
                    ' and is never removed.
                    If j - 1 >= 0 Then
                        point2 = intersectPointCollection2.Item(j - 1)

                        If point1 = point2 Then
                            intersectSegmentIndexCollection2.RemoveAt(j)
                            intersectPointCollection2.RemoveAt(j)

                            ' Later points of the first list search only entries before the kept
                            ' twin at j-1. After a removal at j = 1 this becomes -1, and no
                            ' further removal happens.
                            count2 = j - 2

                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        ' The caller stores this count in place of the old one and compares it against the other
        ' side's count to decide whether merging can go on.
        Return intersectPointCollection2.Count
    End Function

    ''' <summary>
    ''' Orders two points by Y alone: -1 when point1 is lower, 1 when it is higher, and 0 when the Y
    ''' values are equal, whatever their X values. Example: (5, 2) against (9, 3) gives -1.
    ''' </summary>
    Private Function ComparePoints(ByVal point1 As Point2d, ByVal point2 As Point2d) As Integer
        Dim result As Integer = 0

        If point1.Y < point2.Y Then
            result = -1
        ElseIf point1.Y > point2.Y Then
            result = 1
        End If

        Return result
    End Function

    ''' <summary>
    ''' Finds the vertex range of the polyline that lies in piece k. Piece 0 runs from the start to
    ''' the first intersection, piece n (n = intersection count) runs from the last intersection to
    ''' the end, and piece k lies between intersections k-1 and k. Example with segment indices [2,
    ''' 5] on 8 vertices: piece 0 is 0..2, piece 1 is 3..5, piece 2 is 6..7.
    ''' </summary>
    Private Sub GetMergingPointIndexRange(ByVal intesectPointIndex As Integer,
                                          ByVal polyline As Polyline,
                                          ByVal intersectSegmentIndexCollection As ArrayList,
                                          ByVal intersectPointCollection As Point2dCollection,
                                          ByVal polylineHasMismatchedIntersectionPoints As Boolean,
                                          ByRef startPointIndex As Integer,
                                          ByRef endPointIndex As Integer)
        If intesectPointIndex = 0 Then
            startPointIndex = 0
            endPointIndex = intersectSegmentIndexCollection.Item(0)
        ElseIf intesectPointIndex = intersectPointCollection.Count Then
            ' The final piece starts after the segment holding the last intersection, clamped so
            ' that a crossing on the final segment still gives a valid vertex index.
            startPointIndex = Math.Min(polyline.NumberOfVertices - 1, CInt(intersectSegmentIndexCollection.Item(intersectPointCollection.Count - 1)) + 1)
            endPointIndex = polyline.NumberOfVertices - 1
        Else
            startPointIndex = CInt(intersectSegmentIndexCollection.Item(intesectPointIndex - 1)) + 1
            ' When two intersections share a segment, segment index k is below segment index k-1
            ' plus one. The end is raised to the start so the range never inverts. Example:
            ' indices [3, 3] give piece 1 as 4..4.
            endPointIndex = Math.Max(startPointIndex, CInt(intersectSegmentIndexCollection.Item(intesectPointIndex)))
        End If
    End Sub

    ''' <summary>
    ''' Decides which polyline is higher in piece k. It fetches both vertex ranges, then probes one
    ''' vertex on each: the range end for every piece but the last, and the range start for the last
    ''' piece. Returns the Y order of the probes from ComparePoints, source against target, so a
    ''' negative result means the source is lower there.
    ''' </summary>
    Private Function ComparePolylines(ByVal intesectPointIndex As Integer,
                                      ByRef sourceStartPointIndex As Integer,
                                      ByRef sourceEndPointIndex As Integer,
                                      ByRef targetStartPointIndex As Integer,
                                      ByRef targetEndPointIndex As Integer) As Integer

        GetMergingPointIndexRange(intesectPointIndex,
                                  m_sourcePolyline,
                                  m_sourceIntersectSegmentIndexCollection,
                                  m_sourceIntersectPointCollection,
                                  m_sourceHasMismatchedIntersectionPoints,
                                  sourceStartPointIndex,
                                  sourceEndPointIndex)

        GetMergingPointIndexRange(intesectPointIndex,
                                  m_targetPolyline,
                                  m_targetIntersectSegmentIndexCollection,
                                  m_targetIntersectPointCollection,
                                  m_targetHasMismatchedIntersectionPoints,
                                  targetStartPointIndex,
                                  targetEndPointIndex)

        Dim result As Integer
        Dim sourceEndPointIndex1 As Integer = 0
        Dim sourcePoi1 As Point2d = Nothing
        Dim targetEndPointIndex1 As Integer = 0
        Dim targetPoi1 As Point2d = Nothing

        ' Counts match by the time MergePolylines calls this, so the source count identifies the
        ' last piece for both polylines.
        If intesectPointIndex = m_sourceIntersectPointCollection.Count Then
            sourceEndPointIndex1 = sourceStartPointIndex
            targetEndPointIndex1 = targetStartPointIndex
        Else
            sourceEndPointIndex1 = sourceEndPointIndex
            targetEndPointIndex1 = targetEndPointIndex
        End If

        sourcePoi1 = m_sourcePolyline.GetPoint2dAt(sourceEndPointIndex1)
        targetPoi1 = m_targetPolyline.GetPoint2dAt(targetEndPointIndex1)

        result = 0
        ' Coincident probes, as at a shared vertex, tell nothing about which line is higher, so
        ' both indices step forward together until the points differ or both reach their last
        ' vertex.
        If sourcePoi1 = targetPoi1 Then
            Dim b1 As Boolean = False
            Do While b1 = False
                ' Clamping at the last vertex keeps GetPoint2dAt in range. The loop always ends,
                ' because the indices only grow and stop at the last vertices.
                sourceEndPointIndex1 = Math.Min(m_sourcePolyline.NumberOfVertices - 1, sourceEndPointIndex1 + 1)
                targetEndPointIndex1 = Math.Min(m_targetPolyline.NumberOfVertices - 1, targetEndPointIndex1 + 1)
                sourcePoi1 = m_sourcePolyline.GetPoint2dAt(sourceEndPointIndex1)
                targetPoi1 = m_targetPolyline.GetPoint2dAt(targetEndPointIndex1)

                If sourcePoi1 <> targetPoi1 OrElse
                  (sourceEndPointIndex1 = m_sourcePolyline.NumberOfVertices - 1 AndAlso
                   targetEndPointIndex1 = m_targetPolyline.NumberOfVertices - 1) Then
                    b1 = True
                End If
            Loop
        End If

        ' Compares the probes from the step-forward loop when they started equal, otherwise the
        ' original range-end or range-start probes.
        result = ComparePoints(sourcePoi1, targetPoi1)

        ' Equal heights fall back to a second probe. Piece 0 uses the vertex before the range end,
        ' the last piece uses the vertex after the range start, and middle pieces use the range
        ' start, each clamped to the polyline. A second tie returns 0.
        If result = 0 Then
            If intesectPointIndex = 0 Then
                sourcePoi1 = m_sourcePolyline.GetPoint2dAt(Math.Max(0, sourceEndPointIndex - 1))
                targetPoi1 = m_targetPolyline.GetPoint2dAt(Math.Max(0, targetEndPointIndex - 1))
            ElseIf intesectPointIndex = m_sourceIntersectPointCollection.Count Then
                sourcePoi1 = m_sourcePolyline.GetPoint2dAt(Math.Min(m_sourcePolyline.NumberOfVertices - 1, sourceStartPointIndex + 1))
                targetPoi1 = m_targetPolyline.GetPoint2dAt(Math.Min(m_targetPolyline.NumberOfVertices - 1, targetStartPointIndex + 1))
            Else
                sourcePoi1 = m_sourcePolyline.GetPoint2dAt(sourceStartPointIndex)
                targetPoi1 = m_targetPolyline.GetPoint2dAt(targetStartPointIndex)
            End If

            result = ComparePoints(sourcePoi1, targetPoi1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the unbounded Line2d through the section-view points at the given offset and the
    ''' current station, at elevations 0 and 1. TrimLeft and TrimRight use it as the cutting line at
    ''' that offset.
    ''' </summary>
    Private Function CreateIntersectionLine(ByVal offset As Double) As Line2d
        Dim LVX1 As Double = 0.0#
        Dim LVY1 As Double = 0.0#
        Dim LVX2 As Double = 0.0#
        Dim LVY2 As Double = 0.0#
        Dim LVZ As Double = 0.0#
        With m_ssInfo.SectionView
            ' Two elevations at one offset give two distinct view points, which are enough to
            ' define the line; the elevation values themselves only need to differ.
            .FindXYAtStationOffsetAndElevation(m_ssInfo.SampleLine.Station, offset, 0.0#, LVX1, LVY1)
            .FindXYAtStationOffsetAndElevation(m_ssInfo.SampleLine.Station, offset, 1.0#, LVX2, LVY2)
        End With

        Dim point1 As New Point2d(LVX1, LVY1)
        Dim point2 As New Point2d(LVX2, LVY2)
        Dim line As New Line2d(point1, point2)

        Return line
    End Function

    Private Sub TruncateAtLeftOffset()
        ' The same line cuts both polylines, so after truncation their left ends are bounded by
        ' one common offset.
        Dim intersectLine As Line2d = CreateIntersectionLine(m_mergeOption.LeftOffset)
        UtilityGeometry.TrimLeft(m_sourcePolyline, m_extendOption.Value, intersectLine, Nothing)
        UtilityGeometry.TrimLeft(m_targetPolyline, m_extendOption.Value, intersectLine, Nothing)
    End Sub

    Private Sub TruncateAtRightOffset()
        ' Same as the left side, using RightOffset; both polylines share the cutting line here
        ' too.
        Dim intersectLine As Line2d = CreateIntersectionLine(m_mergeOption.RightOffset)
        UtilityGeometry.TrimRight(m_sourcePolyline, m_extendOption.Value, intersectLine, Nothing)
        UtilityGeometry.TrimRight(m_targetPolyline, m_extendOption.Value, intersectLine, Nothing)
    End Sub

    ''' <summary>
    ''' Runs only in non-Dominant styles, and only when the merge option asks for truncation.
    ''' Execute already routes Dominant elsewhere, so the style test is a second guard.
    ''' </summary>
    Private Sub TruncateWithinOffsetLimits()
        If m_mergeOption.Value <> MergeOption.Style.Dominant AndAlso
           m_mergeOption.TruncateWithinOffsetLimits = True Then
            ' truncate 2 polylines
            TruncateAtLeftOffset()
            TruncateAtRightOffset()
        End If
    End Sub

    ''' <summary>
    ''' Links the source's last vertex and the target's first vertex when they are distinct and no
    ''' further apart than GapTolerance. When the source end has the smaller X, the target is
    ''' extended with its first segment; when it has the larger X, the source is extended with its
    ''' last segment. Equal X falls to a Y test and the merge style. Example: ends (10, 5) and
    ''' (10.3, 5.4) are 0.5 apart, so with tolerance 1.0 the target is extended, since 10 &lt; 10.3.
    ''' </summary>
    Private Sub FillLeftGapWithTolerance()

        Dim sourceLeftEndPoint As Point2d = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1)
        Dim targetLeftEndPoint As Point2d = m_targetPolyline.GetPoint2dAt(0)
        Dim line As New LineSegment2d(sourceLeftEndPoint, targetLeftEndPoint)
        Dim lineSegment1 As LineSegment2d = Nothing
        Dim lineSegment2 As LineSegment2d = Nothing
        Dim linearEntity As LinearEntity2d = Nothing
        Dim outputRay As Ray2d = Nothing

        ' Identical ends fail the second test, so the flag stays False because the ends already
        ' meet.
        If line.Length <= m_mergeOption.GapTolerance AndAlso
           sourceLeftEndPoint <> targetLeftEndPoint Then
            ' Index NumberOfVertices - 2 is the source's last segment; both indices are valid for
            ' any polyline of two or more vertices, as IsExistingBreakline requires.
            lineSegment1 = m_sourcePolyline.GetLineSegment2dAt(m_sourcePolyline.NumberOfVertices - 2)
            lineSegment2 = m_targetPolyline.GetLineSegment2dAt(0)

            ' the leftmost vertex of the polyline determines the 
            ' fill direction of the gap with tolerance
            If sourceLeftEndPoint.X < targetLeftEndPoint.X Then
                ' extend with the target left-most segment NOT adding it
                linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment2,
                                                                  True,
                                                                  m_extendOption)
                ' ExtendLeft takes the polyline to extend first and the other polyline second;
                ' outputRay goes in as Nothing and is not read afterwards.
                UtilityGeometry.ExtendLeft(m_targetPolyline,
                                           m_sourcePolyline,
                                           m_extendOption.Value,
                                           linearEntity,
                                           outputRay)
            ElseIf sourceLeftEndPoint.X > targetLeftEndPoint.X Then
                ' extend with the source left-most segment NOT adding it
                linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment1,
                                                                  True,
                                                                  m_extendOption)

                ' Mirror of the branch above, with the source as the polyline being extended
                ' toward the target.
                UtilityGeometry.ExtendLeft(m_sourcePolyline,
                                           m_targetPolyline,
                                           m_extendOption.Value,
                                           linearEntity,
                                           outputRay)
            Else ' sourceLeftEndPoint.X = targetLeftEndPoint.X
                ' same X coord = same left offset
                ' the uppermost vertex of the polyline determines
                ' the fill direction of the gap with tolerance
                If sourceLeftEndPoint.Y < targetLeftEndPoint.Y Then
                    ' in the case of HIGH merging, link up the source left end
                    ' with the target left end by EXTENDING the joined polyline
                    ' level, not with tolerance 
                    If m_mergeOption.Value = MergeOption.Style.High Then
                        ' join with the source left-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment1.EndPoint,
                                                                          lineSegment1.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                        ' Reached only when both ends share X and the source end is lower. Every
                        ' style other than High, including Low, takes the Else branch below.
                        UtilityGeometry.JoinLeft(m_targetPolyline,
                                                 m_sourcePolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                    Else ' LOW
                        ' join with the target left-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment2.EndPoint,
                                                                          lineSegment2.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                        ' The target's first segment is passed reversed, End before Start, and
                        ' marked False, matching the reversed source segment used in the High
                        ' branch.
                        UtilityGeometry.JoinLeft(m_sourcePolyline,
                                                 m_targetPolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                    End If
                ElseIf sourceLeftEndPoint.Y > targetLeftEndPoint.Y Then
                    ' in the case of LOW merging, link up the source left end
                    ' with the target left end by EXTENDING the joined polyline
                    ' level, not with tolerance
                    If m_mergeOption.Value = MergeOption.Style.Low Then
                        ' join with the source left-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment1.EndPoint,
                                                                          lineSegment1.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                        ' Mirror of the lower-source case with the source end higher: here Low
                        ' joins the target, and every other style joins the source.
                        UtilityGeometry.JoinLeft(m_targetPolyline,
                                                 m_sourcePolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                    Else ' HIGH
                        ' join with the target left-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment2.EndPoint,
                                                                          lineSegment2.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                        UtilityGeometry.JoinLeft(m_sourcePolyline,
                                                 m_targetPolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                    End If
                End If
            End If

            ' means gap is successfully filled 
            m_leftGapFilled = True
        Else ' gap has no string cord tolerance
            ' Outside tolerance or ends already touching. MergePolylines then neither prepends a
            ' left run nor tries CreateMergedPolyline_Left.
            m_leftGapFilled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of FillLeftGapWithTolerance for the opposite ends: the source's first vertex against
    ''' the target's last vertex, with the X tests reversed so that the larger X decides which
    ''' polyline is extended. Example: source start (20, 4) and target end (19.8, 4.1) are about
    ''' 0.22 apart; with tolerance 0.5 the target is extended because 20 &gt; 19.8.
    ''' </summary>
    Private Sub FillRightGapWithTolerance()

        Dim sourceRightEndPoint As Point2d = m_sourcePolyline.GetPoint2dAt(0)
        Dim targetRightEndPoint As Point2d = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1)
        Dim line As New LineSegment2d(sourceRightEndPoint, targetRightEndPoint)
        Dim lineSegment1 As LineSegment2d = Nothing
        Dim lineSegment2 As LineSegment2d = Nothing
        Dim linearEntity As LinearEntity2d = Nothing
        Dim outputRay As Ray2d = Nothing

        If line.Length <= m_mergeOption.GapTolerance AndAlso
           sourceRightEndPoint <> targetRightEndPoint Then
            ' Segment 0 of the source and the last segment of the target are the segments touching
            ' the ends being linked.
            lineSegment1 = m_sourcePolyline.GetLineSegment2dAt(0)
            lineSegment2 = m_targetPolyline.GetLineSegment2dAt(m_targetPolyline.NumberOfVertices - 2)

            ' the rightmost vertex of the polyline determines the 
            ' fill direction of the gap with tolerance
            If sourceRightEndPoint.X > targetRightEndPoint.X Then
                ' extend with the target right-most segment NOT adding it
                linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment2,
                                                                  False,
                                                                  m_extendOption)
                ' Source end lies right of the target end, so the target is the polyline extended,
                ' using its last segment marked False instead of the True used on the left side.
                UtilityGeometry.ExtendRight(m_targetPolyline,
                                            m_sourcePolyline,
                                            m_extendOption.Value,
                                            linearEntity,
                                            outputRay)
            ElseIf sourceRightEndPoint.X < targetRightEndPoint.X Then
                ' extend with the source right-most segment NOT adding it
                linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment1,
                                                                  False,
                                                                  m_extendOption)
                UtilityGeometry.ExtendRight(m_sourcePolyline,
                                            m_targetPolyline,
                                            m_extendOption.Value,
                                            linearEntity,
                                            outputRay)
            Else ' sourceRightEndPoint.X = targetRightEndPoint.X
                ' same X coord = same right offset
                ' the uppermost vertex of the polyline determines
                ' the fill direction of the gap with tolerance
                If sourceRightEndPoint.Y < targetRightEndPoint.Y Then
                    ' in the case of HIGH merging, link up the source right end
                    ' with the target right end by EXTENDING the joined polyline
                    ' level, not with tolerance
                    If m_mergeOption.Value = MergeOption.Style.High Then
                        ' join with the source right-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment1.StartPoint,
                                                                          lineSegment1.EndPoint,
                                                                          True,
                                                                          m_extendOption)
                        ' Equal X with the source end lower, in High style. The join line keeps
                        ' the source's first segment in its own direction and is marked True,
                        ' unlike the reversed segment used on the left side.
                        UtilityGeometry.JoinRight(m_targetPolyline,
                                                  m_sourcePolyline,
                                                  m_extendOption.Value,
                                                  linearEntity,
                                                  outputRay)
                    Else ' LOW
                        ' join with the target right-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment2.StartPoint,
                                                                          lineSegment2.EndPoint,
                                                                          True,
                                                                          m_extendOption)
                        ' Every style other than High reaches this branch, joining the source with
                        ' the target's last segment in its own direction.
                        UtilityGeometry.JoinRight(m_sourcePolyline,
                                                  m_targetPolyline,
                                                  m_extendOption.Value,
                                                  linearEntity,
                                                  outputRay)
                    End If
                ElseIf sourceRightEndPoint.Y > targetRightEndPoint.Y Then
                    ' in the case of LOW merging, link up the source right end
                    ' with the target right end by EXTENDING the joined polyline
                    ' level, not with tolerance
                    If m_mergeOption.Value = MergeOption.Style.Low Then
                        ' join with the source right-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment1.StartPoint,
                                                                          lineSegment1.EndPoint,
                                                                          True,
                                                                          m_extendOption)
                        ' Source end higher and Low style: the target is joined, mirroring the
                        ' lower-source High case above.
                        UtilityGeometry.JoinRight(m_targetPolyline,
                                                  m_sourcePolyline,
                                                  m_extendOption.Value,
                                                  linearEntity,
                                                  outputRay)
                    Else ' HIGH
                        ' join with the target right-most segment NOT adding it
                        linearEntity = UtilityGeometry.CreateLinearEntity(lineSegment2.StartPoint,
                                                                          lineSegment2.EndPoint,
                                                                          True,
                                                                          m_extendOption)
                        UtilityGeometry.JoinRight(m_sourcePolyline,
                                                  m_targetPolyline,
                                                  m_extendOption.Value,
                                                  linearEntity,
                                                  outputRay)
                    End If
                End If
            End If

            ' means gap is successfully filled 
            m_rightGapFilled = True
        Else ' gap has no string cord tolerance
            ' Outside tolerance or ends already touching. MergePolylines then neither appends a
            ' right run nor tries CreateMergedPolyline_Right.
            m_rightGapFilled = False
        End If
    End Sub

    ''' <summary>
    ''' Left is filled before right, and both run only in non-Dominant styles when the merge option
    ''' enables tolerance filling; otherwise both flags keep the False set by Reset.
    ''' </summary>
    Private Sub FillGapWithTolerance()
        If m_mergeOption.Value <> MergeOption.Style.Dominant AndAlso
           m_mergeOption.FillGapWithTolerance = True Then
            FillLeftGapWithTolerance()
            FillRightGapWithTolerance()
        End If
    End Sub

    ''' <summary>
    ''' Makes the target absorb the source's left side by comparing the first vertices of both. If
    ''' the source starts at smaller X, the target is extended with its first segment and combined
    ''' with the source. At equal X the two are joined using the source's first segment reversed. If
    ''' the source starts at larger X nothing is done. Example: source start (0, 3) and target start
    ''' (2, 3) take the extend-and-combine branch.
    ''' </summary>
    Private Sub CombineLeftWithDominant()
        Dim srcLeftPoint As Point2d = m_sourcePolyline.GetPoint2dAt(0)
        Dim tgtLeftPoint As Point2d = m_targetPolyline.GetPoint2dAt(0)

        ' Cleared first, so coincident starts or a source starting further right report no link to
        ' CombinePolylines.
        m_leftGapFilled = False
        If srcLeftPoint <> tgtLeftPoint Then
            Dim srcLeftSegment As LineSegment2d = m_sourcePolyline.GetLineSegment2dAt(0)
            Dim tgtLeftSegment As LineSegment2d = m_targetPolyline.GetLineSegment2dAt(0)
            Dim LinearEntity As LinearEntity2d = Nothing
            Dim outputRay As Ray2d = Nothing
            If srcLeftPoint.X < tgtLeftPoint.X Then
                ' EXTEND with dominant (target)
                LinearEntity = UtilityGeometry.CreateLinearEntity(tgtLeftSegment,
                                                                              True,
                                                                              m_extendOption)

                ' CombineLeft receives the target first, so the target is the polyline that ends
                ' up carrying the merged left side.
                UtilityGeometry.CombineLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, LinearEntity, outputRay)
                m_leftGapFilled = True
            ElseIf srcLeftPoint.X = tgtLeftPoint.X Then
                ' JOIN with dominant (target)
                LinearEntity = UtilityGeometry.CreateLinearEntity(srcLeftSegment.EndPoint,
                                                                              srcLeftSegment.StartPoint,
                                                                              False,
                                                                              m_extendOption)
                ' Same X but different points means the starts differ only in Y, so a join rather
                ' than an extension links them.
                UtilityGeometry.JoinLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, LinearEntity, outputRay)
                m_leftGapFilled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of CombineLeftWithDominant on the last vertices. A source end at larger X extends the
    ''' target with its last segment, equal X joins, and smaller X leaves the target as is with the
    ''' flag False.
    ''' </summary>
    Private Sub CombineRightWithDominant()
        Dim srcRightPoint As Point2d = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1)
        Dim tgtRightPoint As Point2d = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1)

        m_rightGapFilled = False
        If srcRightPoint <> tgtRightPoint Then
            Dim srcRightSegment As LineSegment2d = m_sourcePolyline.GetLineSegment2dAt(m_sourcePolyline.NumberOfVertices - 2)
            Dim tgtRightSegment As LineSegment2d = m_targetPolyline.GetLineSegment2dAt(m_targetPolyline.NumberOfVertices - 2)
            Dim lineEntity As LinearEntity2d = Nothing
            Dim outputRay As Ray2d = Nothing

            If srcRightPoint.X > tgtRightPoint.X Then
                ' EXTEND with dominant (target)
                lineEntity = UtilityGeometry.CreateLinearEntity(tgtRightSegment,
                                                                                False,
                                                                                m_extendOption)

                ' The target is passed first again, so it remains the polyline that becomes the
                ' result in CombinePolylines.
                UtilityGeometry.CombineRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, lineEntity, outputRay)
                m_rightGapFilled = True
            ElseIf srcRightPoint.X = tgtRightPoint.X Then
                ' JOIN with dominant (target)
                lineEntity = UtilityGeometry.CreateLinearEntity(srcRightSegment.StartPoint,
                                                                                srcRightSegment.EndPoint,
                                                                                True,
                                                                                m_extendOption)

                UtilityGeometry.JoinRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, lineEntity, outputRay)
                m_rightGapFilled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dominant merge. After both Combine steps, the target polyline itself becomes the result, by
    ''' reference, and is moved to the destination layer. Exceptions propagate to Execute for
    ''' logging.
    ''' </summary>
    Private Function CombinePolylines() As Polyline
        Dim _polyline As Polyline = Nothing
        Dim destinationLayer As AcadLayer = Nothing
        Dim destinationLayerName As String = ""

        Try
            CombineLeftWithDominant()
            CombineRightWithDominant()

            ' Both sides unlinked means the result is the unchanged target. With exactly one side
            ' unlinked, the message names that side. With both linked, nothing is logged.
            If m_leftGapFilled = False AndAlso
               m_rightGapFilled = False Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInformationMessage,
                                                       m_name, "At station '" & GetStationNameWithUnit() &
                                                       "', the merged surface '" & m_editOption.DestinationSurface &
                                                       "' is a copy of the dominant surface '" &
                                                       m_editOption.TargetSurface & "'")

            ElseIf m_leftGapFilled = False Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInformationMessage,
                                                       m_name, "At station '" & GetStationNameWithUnit() &
                                                       "', no vertical link is created between the left ends of surface '" &
                                                       m_editOption.SourceSurface & "' and surface '" &
                                                       m_editOption.TargetSurface & "'")
            ElseIf m_rightGapFilled = False Then
                m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccInformationMessage,
                                                       m_name, "At station '" & GetStationNameWithUnit() &
                                                       "', no vertical link is created between the right ends of surface '" &
                                                       m_editOption.SourceSurface & "' and surface '" &
                                                       m_editOption.TargetSurface & "'")
            End If

            '------------------------------------------------
            ' now set the resulting polyline to destination
            ' surface breakline layer
            '------------------------------------------------
            _polyline = m_targetPolyline
            ' The layer name is derived from the destination surface name and passed to
            ' CreateLayer before the polyline is placed on that layer.
            destinationLayerName = UtilitySectionSurface.FormatSectionEditLayerName(m_editOption.DestinationSurface)
            destinationLayer = m_editor.LayerManager.CreateLayer(destinationLayerName)
            _polyline.Layer = destinationLayerName
        Catch ex As Exception
            _polyline = Nothing
            Throw ex
        End Try

        Return _polyline
    End Function

    ''' <summary>
    ''' High/Low merge. It finds intersections from each side and reconciles their counts. It then
    ''' builds a new polyline piece by piece: between each pair of intersections it takes the
    ''' vertices of whichever polyline the style prefers, and it inserts the intersection point
    ''' between pieces. Without intersections it falls back to joining ends across a filled gap. An
    ''' exception is raised when the counts stay unequal or no usable polyline results.
    ''' </summary>
    Private Function MergePolylines() As Polyline
        Dim _polyline As Polyline = Nothing
        Dim destinationLayerName As String = ""
        Dim destinationLayer As AcadLayer = Nothing

        Dim intersectPointMismatched As Boolean = False
        Dim polylineNotIntersect As Boolean = False
        Dim gap As Double = 0.0 'also used as Flag to check polyline is intersected or not intersected

        Try

            ' The first search fills the source-side collections. Its return value goes into gap,
            ' which is tested against 0 only when no target-side intersections were recorded.
            gap = UtilityGeometry.FindIntersectPoints(m_sourcePolyline,
                                                      m_targetPolyline,
                                                      True,
                                                      0.0,
                                                      m_sourceIntersectSegmentIndexCollection,
                                                      m_sourceIntersectPointCollection)

            '--------------------------------------------------------------------------------
            ' collect the intersect points and the segments in each polyline
            '--------------------------------------------------------------------------------

            Dim sourceIntersectPointCount As Integer = m_sourceIntersectPointCollection.Count
            Dim targetIntersectPointCount As Integer = 0
            Dim comparePolylineResult As Integer = 0
            Dim iIntersectPoint As Integer = 0
            Dim sourceStartIndex As Integer = 0
            Dim sourceEndIndex As Integer = 0
            Dim targetStartIndex As Integer = 0
            Dim targetEndIndex As Integer = 0
            Dim sourcePolyline As Polyline = Nothing
            Dim sourceStartIndex1 As Integer = 0
            Dim sourceEndIndex1 As Integer = 0
            Dim targetStartIndex1 As Integer = 0
            Dim targetEndIndex1 As Integer = 0
            Dim sourceIsGreater As Boolean = False
            Dim poi As Point2d = Nothing
            Dim sourcePoi As Point2d = Nothing
            Dim targetPoi As Point2d = Nothing
            Dim sourceLastPoi As Point2d = Nothing
            Dim targetLastPoi As Point2d = Nothing

            ' The target-side search runs only when the source side found something. With no
            ' source intersections, targetIntersectPointCount stays 0 and control goes to the gap
            ' branch.
            If sourceIntersectPointCount > 0 Then
                'actually distance
                gap = UtilityGeometry.FindIntersectPoints(m_targetPolyline,
                                                          m_sourcePolyline,
                                                          True,
                                                          0.0,
                                                          m_targetIntersectSegmentIndexCollection,
                                                          m_targetIntersectPointCollection)

                targetIntersectPointCount = m_targetIntersectPointCollection.Count
            End If

            If targetIntersectPointCount > 0 Then
                ' 
                ' removing more intersect points if the source and target polylines
                ' have different number of intersect points
                ' 
                If sourceIntersectPointCount < targetIntersectPointCount Then
                    ' The side with more points has its duplicates stripped against the other
                    ' side's points; the recount then decides below whether the merge can go
                    ' ahead.
                    m_targetHasMismatchedIntersectionPoints = True

                    targetIntersectPointCount = RemoveMismatchedIntersectionPoints(m_sourceIntersectPointCollection, m_targetIntersectSegmentIndexCollection, m_targetIntersectPointCollection)

                ElseIf sourceIntersectPointCount > targetIntersectPointCount Then
                    m_sourceHasMismatchedIntersectionPoints = True

                    sourceIntersectPointCount = RemoveMismatchedIntersectionPoints(m_targetIntersectPointCollection, m_sourceIntersectSegmentIndexCollection, m_sourceIntersectPointCollection)

                End If

                ' Equal counts n give n + 1 pieces, so the loop runs 0 To n inclusive, and k = n
                ' takes the final piece from the last intersection to the end. Example with n = 2:
                ' piece 0, point 0, piece 1, point 1, piece 2.
                If sourceIntersectPointCount = targetIntersectPointCount Then
                    _polyline = New Polyline

                    For iIntersectPoint = 0 To sourceIntersectPointCount
                        sourceStartIndex1 = 0
                        sourceEndIndex1 = 0
                        targetStartIndex1 = 0
                        targetEndIndex1 = 0

                        comparePolylineResult = ComparePolylines(iIntersectPoint,
                                                                 sourceStartIndex1, sourceEndIndex1,
                                                                 targetStartIndex1, targetEndIndex1)

                        sourcePolyline = Nothing
                        sourceStartIndex = 0
                        sourceEndIndex = 0

                        ' Source is the default choice. It gives way only when it is lower in High
                        ' style or higher in Low style, so a tie (0) keeps the source. Example: a
                        ' result of -1 in High style picks the target.
                        sourceIsGreater = True

                        If comparePolylineResult < 0 Then
                            If m_mergeOption.Value = MergeOption.Style.High Then
                                sourceIsGreater = False
                            End If
                        ElseIf comparePolylineResult > 0 Then
                            If m_mergeOption.Value = MergeOption.Style.Low Then
                                sourceIsGreater = False
                            End If
                        End If

                        If sourceIsGreater = True Then
                            sourcePolyline = m_sourcePolyline
                            sourceStartIndex = sourceStartIndex1
                            sourceEndIndex = sourceEndIndex1
                        Else
                            sourcePolyline = m_targetPolyline
                            sourceStartIndex = targetStartIndex1
                            sourceEndIndex = targetEndIndex1
                        End If

                        ' Appends the chosen polyline's vertex range for this piece, from
                        ' ComparePolylines' start index to its end index inclusive of the bounds
                        ' it returned.
                        UtilityGeometry.AppendPoints(_polyline, sourcePolyline, sourceStartIndex, sourceEndIndex)

                        If iIntersectPoint < sourceIntersectPointCount Then
                            ' Intersection points come from the source-side collection; counts are
                            ' equal here, so index k exists for every k < n.
                            poi = m_sourceIntersectPointCollection.Item(iIntersectPoint)
                            UtilityGeometry.AppendPoint(_polyline, poi)

                            ' With a filled left gap, the other polyline's piece-0 run is
                            ' prepended only when its first vertex lies at or left of the merged
                            ' polyline's first vertex in X.
                            If iIntersectPoint = 0 AndAlso
                               m_leftGapFilled = True Then
                                sourcePoi = _polyline.GetPoint2dAt(0)
                                If sourceIsGreater = True Then
                                    sourcePolyline = m_targetPolyline
                                    sourceStartIndex = targetStartIndex1
                                    sourceEndIndex = targetEndIndex1
                                Else
                                    sourcePolyline = m_sourcePolyline
                                    sourceStartIndex = sourceStartIndex1
                                    sourceEndIndex = sourceEndIndex1
                                End If

                                targetPoi = sourcePolyline.GetPoint2dAt(0)

                                If targetPoi.X <= sourcePoi.X Then
                                    ' The other polyline is chosen by flipping sourceIsGreater, so
                                    ' the prepended run always comes from the polyline not used
                                    ' for piece 0.
                                    UtilityGeometry.PrependPoints(_polyline, sourcePolyline, sourceStartIndex, sourceEndIndex)
                                End If
                            End If
                        ElseIf iIntersectPoint = sourceIntersectPointCount _
                               AndAlso m_rightGapFilled = True Then
                            ' At the last piece with a filled right gap, the other polyline's
                            ' final run is appended only when its last vertex lies at or right of
                            ' the merged end in X.
                            targetLastPoi = _polyline.GetPoint2dAt(_polyline.NumberOfVertices - 1)

                            If sourceIsGreater = True Then
                                sourcePolyline = m_targetPolyline
                                sourceStartIndex = targetStartIndex1
                                sourceEndIndex = targetEndIndex1
                            Else
                                sourcePolyline = m_sourcePolyline
                                sourceStartIndex = sourceStartIndex1
                                sourceEndIndex = sourceEndIndex1
                            End If

                            sourceLastPoi = sourcePolyline.GetPoint2dAt(sourcePolyline.NumberOfVertices - 1)

                            If sourceLastPoi.X >= targetLastPoi.X Then
                                UtilityGeometry.AppendPoints(_polyline, sourcePolyline, sourceStartIndex, sourceEndIndex)
                            End If
                        End If
                    Next

                    ' Reached only after the full piece loop, so the layer is set on the finished
                    ' polyline.
                    destinationLayerName = UtilitySectionSurface.FormatSectionEditLayerName(m_editOption.DestinationSurface)
                    destinationLayer = m_editor.LayerManager.CreateLayer(destinationLayerName)
                    _polyline.Layer = destinationLayerName
                Else
                    ' Counts still differ after duplicate removal; this is flagged here and raised
                    ' as an exception after the branches.
                    intersectPointMismatched = True
                End If
            ElseIf gap = 0 Then
                ' No intersections and a gap value of 0. CreateMergedPolyline_Left always returns
                ' a polyline object, so the right-side variant runs only when the left gap was not
                ' filled.
                If m_leftGapFilled = True And _polyline Is Nothing Then
                    _polyline = CreateMergedPolyline_Left()
                End If

                If m_rightGapFilled = True And _polyline Is Nothing Then
                    _polyline = CreateMergedPolyline_Right()
                End If

                ' Fewer than two vertices counts as failure. CreateMergedPolyline_Left and _Right
                ' add vertices only in their concatenation branch, so their other branches lead to
                ' the no-intersection exception.
                If _polyline Is Nothing = False AndAlso _polyline.NumberOfVertices > 1 Then
                    destinationLayerName = UtilitySectionSurface.FormatSectionEditLayerName(m_editOption.DestinationSurface)
                    destinationLayer = m_editor.LayerManager.CreateLayer(destinationLayerName)
                    _polyline.Layer = destinationLayerName
                Else
                    polylineNotIntersect = True
                End If
            End If

            ' Both failures become exceptions so that Execute logs them with the station; the
            ' catch below clears the result and rethrows.
            If intersectPointMismatched Then
                Throw New Exception("Intersection points are mismatched")
            ElseIf polylineNotIntersect Then
                Throw New Exception("Sufaces do not intersect each other")
            End If

        Catch ex As Exception
            _polyline = Nothing
            Throw ex
        End Try

        Return _polyline
    End Function

    ''' <summary>
    ''' Joins the source's last vertex to the target's first vertex. Vertices are added to the
    ''' returned polyline only when the source end lies left of the target start. The other branches
    ''' call ExtendLeft or JoinLeft on m_sourcePolyline and m_targetPolyline and return the polyline
    ''' with no vertices.
    ''' </summary>
    Function CreateMergedPolyline_Left() As Polyline

        Dim _polyline As New Polyline
        Dim lineSegmentAsGap As LineSegment2d
        Dim linearEntity As LinearEntity2d = Nothing
        Dim outputRay As Ray2d = Nothing
        Dim sourceLeftEndPoint As Point2d = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1)
        Dim targetLeftEndPoint As Point2d = m_targetPolyline.GetPoint2dAt(0)
        lineSegmentAsGap = New LineSegment2d(sourceLeftEndPoint, targetLeftEndPoint)
        Dim sourceLineSegment As LineSegment2d = m_sourcePolyline.GetLineSegment2dAt(m_sourcePolyline.NumberOfVertices - 2)
        Dim targetLineSegment As LineSegment2d = m_targetPolyline.GetLineSegment2dAt(0)

        Dim sourceLeftPolyline As List(Of Point2d) = New List(Of Point2d)
        Dim targetRightPolyline As List(Of Point2d) = New List(Of Point2d)

        ' Source end left of the target start: all source vertices are followed by all target
        ' vertices, so the gap becomes one straight segment (bulge and widths 0). Example: source
        ' (0,0),(5,1) and target (6,1),(10,2) give (0,0),(5,1),(6,1),(10,2).
        If sourceLeftEndPoint.X < targetLeftEndPoint.X Then

            For j As Integer = 0 To m_sourcePolyline.NumberOfVertices - 1
                sourceLeftPolyline.Add(m_sourcePolyline.GetPoint2dAt(j))
            Next

            For i As Integer = 0 To m_targetPolyline.NumberOfVertices - 1
                targetRightPolyline.Add(m_targetPolyline.GetPoint2dAt(i))
            Next

            For k As Integer = 0 To sourceLeftPolyline.Count - 1

                ' Inserting at index NumberOfVertices appends, keeping the input order of the
                ' vertices.
                _polyline.AddVertexAt(_polyline.NumberOfVertices, sourceLeftPolyline(k), 0.0, 0.0, 0.0)

            Next

            For m As Integer = 0 To targetRightPolyline.Count - 1

                _polyline.AddVertexAt(_polyline.NumberOfVertices, targetRightPolyline(m), 0.0, 0.0, 0.0)

            Next

        ElseIf sourceLeftEndPoint.X > targetLeftEndPoint.X Then
            ' extend with the source left-most segment NOT adding it
            linearEntity = UtilityGeometry.CreateLinearEntity(sourceLineSegment,
                                                                  True,
                                                                  m_extendOption)
            ' Source end right of the target start: the source is extended toward the target with
            ' its last segment, and nothing is added to the returned polyline.
            UtilityGeometry.ExtendLeft(m_sourcePolyline,
                                                      m_targetPolyline,
                                                      m_extendOption.Value,
                                                      linearEntity,
                                                      outputRay)

        Else  ' sourceLeftEndPoint.X = targetLeftEndPoint.X

            ' the uppermost vertex of the polyline determines
            ' the fill direction of the gap with tolerance
            If sourceLeftEndPoint.Y < targetLeftEndPoint.Y Then
                ' in the case of HIGH merging, link up the source left end
                ' with the target left end by EXTENDING the joined polyline
                ' level, not with tolerance 
                If m_mergeOption.Value = MergeOption.Style.High Then
                    ' join with the source left-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(sourceLineSegment.EndPoint,
                                                                          sourceLineSegment.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                    ' Equal X: the Y order and the merge style choose which polyline is joined,
                    ' following the same rules as FillLeftGapWithTolerance.
                    UtilityGeometry.JoinLeft(m_targetPolyline,
                                                 m_sourcePolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                Else ' LOW
                    ' join with the target left-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(targetLineSegment.EndPoint,
                                                                          targetLineSegment.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                    UtilityGeometry.JoinLeft(m_sourcePolyline,
                                                 m_targetPolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                End If
            ElseIf sourceLeftEndPoint.Y > targetLeftEndPoint.Y Then
                ' in the case of LOW merging, link up the source left end
                ' with the target left end by EXTENDING the joined polyline
                ' level, not with tolerance
                If m_mergeOption.Value = MergeOption.Style.Low Then
                    ' join with the source left-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(sourceLineSegment.EndPoint,
                                                                          sourceLineSegment.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                    UtilityGeometry.JoinLeft(m_targetPolyline,
                                                 m_sourcePolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                Else ' HIGH
                    ' join with the target left-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(targetLineSegment.EndPoint,
                                                                          targetLineSegment.StartPoint,
                                                                          False,
                                                                          m_extendOption)
                    UtilityGeometry.JoinLeft(m_sourcePolyline,
                                                 m_targetPolyline,
                                                 m_extendOption.Value,
                                                 linearEntity,
                                                 outputRay)
                End If
            End If

        End If

        ' Holds vertices only after the concatenation branch; MergePolylines rejects it when it
        ' has fewer than two.
        Return _polyline
    End Function

    ''' <summary>
    ''' Mirror of CreateMergedPolyline_Left for the opposite ends. When the source's first vertex
    ''' lies right of the target's last vertex, the target vertices come first and the source
    ''' vertices follow. Example: target (0,2),(4,3) and source (5,3),(9,1) give
    ''' (0,2),(4,3),(5,3),(9,1).
    ''' </summary>
    Function CreateMergedPolyline_Right() As Polyline

        Dim _polyline As New Polyline
        Dim lineSegmentAsGap As LineSegment2d
        Dim linearEntity As LinearEntity2d = Nothing
        Dim outputRay As Ray2d = Nothing
        Dim sourceRightEndPoint As Point2d = m_sourcePolyline.GetPoint2dAt(0)
        Dim targetRightEndPoint As Point2d = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1)
        lineSegmentAsGap = New LineSegment2d(sourceRightEndPoint, targetRightEndPoint)
        Dim sourceLineSegment As LineSegment2d = m_sourcePolyline.GetLineSegment2dAt(0)
        Dim targetLineSegment As LineSegment2d = m_targetPolyline.GetLineSegment2dAt(m_targetPolyline.NumberOfVertices - 2)

        Dim sourceRightPolyline As List(Of Point2d) = New List(Of Point2d)
        Dim targetLeftPolyline As List(Of Point2d) = New List(Of Point2d)


        If sourceRightEndPoint.X > targetRightEndPoint.X Then


            For j As Integer = 0 To m_sourcePolyline.NumberOfVertices - 1
                sourceRightPolyline.Add(m_sourcePolyline.GetPoint2dAt(j))
            Next

            For i As Integer = 0 To m_targetPolyline.NumberOfVertices - 1
                targetLeftPolyline.Add(m_targetPolyline.GetPoint2dAt(i))
            Next

            ' Target vertices go first here because on this side the target is the polyline
            ' further left.
            For m As Integer = 0 To targetLeftPolyline.Count - 1

                _polyline.AddVertexAt(_polyline.NumberOfVertices, targetLeftPolyline(m), 0.0, 0.0, 0.0)

            Next

            For k As Integer = 0 To sourceRightPolyline.Count - 1

                _polyline.AddVertexAt(_polyline.NumberOfVertices, sourceRightPolyline(k), 0.0, 0.0, 0.0)

            Next

        ElseIf sourceRightEndPoint.X < targetRightEndPoint.X Then
            ' extend with the source right-most segment NOT adding it
            linearEntity = UtilityGeometry.CreateLinearEntity(sourceLineSegment,
                                                                  False,
                                                                  m_extendOption)
            ' Source start left of the target end: the source is extended with its first segment,
            ' and the returned polyline stays without vertices.
            UtilityGeometry.ExtendRight(m_sourcePolyline,
                                            m_targetPolyline,
                                            m_extendOption.Value,
                                            linearEntity,
                                            outputRay)
        Else ' sourceRightEndPoint.X = targetRightEndPoint.X

            ' the uppermost vertex of the polyline determines
            ' the fill direction of the gap with tolerance
            If sourceRightEndPoint.Y < targetRightEndPoint.Y Then
                ' in the case of HIGH merging, link up the source right end
                ' with the target right end by EXTENDING the joined polyline
                ' level, not with tolerance
                If m_mergeOption.Value = MergeOption.Style.High Then
                    ' join with the source right-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(sourceLineSegment.StartPoint,
                                                                      sourceLineSegment.EndPoint,
                                                                      True,
                                                                      m_extendOption)
                    ' Equal X with the source end lower and High style: the target is joined,
                    ' using the source's first segment in its own direction.
                    UtilityGeometry.JoinRight(m_targetPolyline,
                                              m_sourcePolyline,
                                              m_extendOption.Value,
                                              linearEntity,
                                              outputRay)
                Else ' LOW
                    ' join with the target right-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(targetLineSegment.StartPoint,
                                                                      targetLineSegment.EndPoint,
                                                                      True,
                                                                      m_extendOption)
                    UtilityGeometry.JoinRight(m_sourcePolyline,
                                              m_targetPolyline,
                                              m_extendOption.Value,
                                              linearEntity,
                                              outputRay)
                End If
            ElseIf sourceRightEndPoint.Y > targetRightEndPoint.Y Then
                ' in the case of LOW merging, link up the source right end
                ' with the target right end by EXTENDING the joined polyline
                ' level, not with tolerance
                If m_mergeOption.Value = MergeOption.Style.Low Then
                    ' join with the source right-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(sourceLineSegment.StartPoint,
                                                                      sourceLineSegment.EndPoint,
                                                                      True,
                                                                      m_extendOption)
                    ' Source end higher and Low style: the target is joined, mirroring the
                    ' lower-source High case above.
                    UtilityGeometry.JoinRight(m_targetPolyline,
                                              m_sourcePolyline,
                                              m_extendOption.Value,
                                              linearEntity,
                                              outputRay)
                Else ' HIGH
                    ' join with the target right-most segment NOT adding it
                    linearEntity = UtilityGeometry.CreateLinearEntity(targetLineSegment.StartPoint,
                                                                      targetLineSegment.EndPoint,
                                                                      True,
                                                                      m_extendOption)
                    UtilityGeometry.JoinRight(m_sourcePolyline,
                                              m_targetPolyline,
                                              m_extendOption.Value,
                                              linearEntity,
                                              outputRay)
                End If
            End If

        End If

        ' Holds vertices only after the concatenation branch, so MergePolylines treats any other
        ' outcome as a failed merge.
        Return _polyline

    End Function

#End Region

End Class
