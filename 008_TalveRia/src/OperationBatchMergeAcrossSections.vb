Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Merges two section profiles per station into a third surface. For each station,
''' IsExistingBreakline clears the per-station state and loads both profiles as 2D polylines, and
''' Execute trims, links and writes the result. Source is the first surface, target the second, and
''' destination the merge surface.
''' </summary>
Public Class OperationBatchMergeAcrossSections
    Inherits OperationBatchEdit

#Region "Private Data Members"
    Private m_mergeOption As MergeOption
    Private m_extendOption As ExtendOption
    ''' <summary>
    ''' Set by the gap fill or combine steps of the current station and read while the merged
    ''' polyline is built.
    ''' </summary>
    Private m_leftGapFilled As Boolean = False
    Private m_rightGapFilled As Boolean = False
    ''' <summary>
    ''' Set in MergePolylines when one crossing list is longer than the other.
    ''' </summary>
    Private m_sourceHasMismatchedIntersectionPoints As Boolean = False
    Private m_targetHasMismatchedIntersectionPoints As Boolean = False

    ''' <summary>
    ''' These lists are aligned: entry k of a segment index list is the segment of that polyline
    ''' holding crossing point k. Entries are removed at the same index in both lists.
    ''' </summary>
    Private m_sourceIntersectSegmentIndexCollection As ArrayList = New ArrayList
    Private m_targetIntersectSegmentIndexCollection As ArrayList = New ArrayList
    Private m_sourceIntersectPointCollection As Point2dCollection = New Point2dCollection
    Private m_targetIntersectPointCollection As Point2dCollection = New Point2dCollection

#End Region

#Region "Constructor & Destructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="sectionSurfaceEditor"></param>
    ''' <remarks></remarks>
    Public Sub New(sectionSurfaceEditor As Editor)
        MyBase.New(sectionSurfaceEditor)

        m_name = "Batch Merge Across Sections"

        m_mergeOption.Initialize()
        m_extendOption.Initialize()

        ' Vertical is the default extend style. Every trim, extend, join and combine call passes
        ' it.
        m_extendOption.Value = ExtendOption.Style.Vertical

    End Sub

    ''' <summary>
    ''' Initialize
    ''' </summary>
    ''' <param name="editOption">Edit option</param>
    ''' <param name="applyOption">Apply option</param>
    ''' <param name="mergeOption">Merge option</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Initialize(ByVal editOption As EditOption, ByVal applyOption As ApplyOption, ByVal mergeOption As MergeOption) As Boolean

        ' The merge option is assigned only after the base initialization succeeds. On failure,
        ' the earlier merge option stays.
        If Not Initialize(editOption, applyOption) Then
            Return False
        End If

        ' Assign merge option
        m_mergeOption = mergeOption

        Return True

    End Function

    ''' <summary>
    ''' Reset
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Reset()

        ' Reset all data members for next iteration

        m_leftGapFilled = False
        ' Called at the start of each station so that flags and crossing lists never carry over
        ' from the previous station.
        m_rightGapFilled = False

        m_sourceHasMismatchedIntersectionPoints = False
        m_targetHasMismatchedIntersectionPoints = False

        m_sourceIntersectSegmentIndexCollection.Clear()
        m_targetIntersectSegmentIndexCollection.Clear()
        m_sourceIntersectPointCollection.Clear()
        m_targetIntersectPointCollection.Clear()

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Initialize surfaces - base class abstract method
    ''' </summary>
    ''' <returns>
    ''' Return true if success
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Function InitializeSurfaces() As Boolean

        ' Check the surface that is the source of the copied breaklines
        m_sourceSurface = m_editor.Surfaces.Item(m_editOption.SourceSurface)
        ' All three surfaces must exist. Any missing one stops the operation with False.
        If m_sourceSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "The first source surface '" & m_editOption.SourceSurface & "' does not exist.")
            Return False
        End If

        ' Check the surface to which breaklines will be copied
        m_targetSurface = m_editor.Surfaces.Item(m_editOption.TargetSurface)
        If m_targetSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "The second source surface '" & m_editOption.TargetSurface & "' does not exist.")
            Return False
        End If

        ' Check the edited surface
        m_destinationSurface = m_editor.Surfaces.Item(m_editOption.DestinationSurface)
        If m_destinationSurface Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "The merge surface '" & m_editOption.DestinationSurface & "' does not exist.")
            Return False
        End If

        'Initialize breaklines on our surfaces
        m_sourceBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_sourceSurface)
        ' Both source surfaces need breaklines, because every station reads a profile from each.
        If m_sourceBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "The first source surface '" & m_editOption.SourceSurface & "' has no breakline.")
            Return False
        End If

        m_targetBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_targetSurface)
        If m_targetBreaklines Is Nothing Then
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "The second source surface '" & m_editOption.TargetSurface & "' has no breakline.")
            Return False
        End If

        m_destinationBreaklines = m_editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(m_destinationSurface)
        If m_destinationBreaklines Is Nothing Then
            ' An empty merge surface is allowed. The empty dictionary gives the per-station lookup
            ' a dictionary to search.
            m_destinationBreaklines = New SortedDictionary(Of Double, AeccSurfaceBreakline)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Check if existing breakline - base class abstract method 
    ''' </summary>
    ''' <returns>
    ''' Return true if existing breakline
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Function IsExistingBreakline() As Boolean

        ' Reset all data members for next iteration
        Reset()

        ' Initialize station name
        Me.InitializeStation()

        ' Does the first source surface have a breakline at current station ?
        m_sourceBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_sourceBreaklines)

        ' Convert the template string to a polyline 
        m_sourcePolyline = m_editor.PolylineManager.Create2DPolylineFrom3DPolyline(m_ssInfo, m_sourceBreakline)

        ' A profile needs at least two vertices, because the gap and combine steps read the
        ' segment before the last vertex.
        If m_sourcePolyline Is Nothing OrElse m_sourcePolyline.NumberOfVertices < 1 Then
            m_editor.EventMessageLogger.LogMessage(CType(2, AeccEventMessageType), m_name, "No merging has been done as the first source surface '" & m_sourceSurface.Name & "' has no links at station '" & Me.GetStationNameWithUnit() & "'")

            Return False
        End If

        If m_sourcePolyline.NumberOfVertices = 1 Then 'count of Source.Beginning point and Source.Ending point
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "No merging has been done as the first source surface '" & m_sourceSurface.Name & "' has only 1 vertex at station '" & Me.GetStationNameWithUnit() & "'")

            Return False
        End If

        ' Does the second source surface have a breakline at current station ?
        m_targetBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_targetBreaklines)

        ' Convert the template string to a polyline
        m_targetPolyline = m_editor.PolylineManager.Create2DPolylineFrom3DPolyline(m_ssInfo, m_targetBreakline)

        If m_targetPolyline Is Nothing OrElse m_targetPolyline.NumberOfVertices < 1 Then
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "No merging has been done as the second source surface '" & m_targetSurface.Name & "' has no links at station '" & Me.GetStationNameWithUnit() & "'")

            Return False
        End If

        If m_targetPolyline.NumberOfVertices = 1 Then 'count of Target.Beginning point and Target.Ending point 
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "No merging has been done as the second source surface '" & m_targetSurface.Name & "' has only 1 vertex at station '" & Me.GetStationNameWithUnit() & "'")

            Return False
        End If

        ' Does the destination surface already have a breakline at current station ?
        m_destinationBreakline = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(m_stationNumber, m_destinationBreaklines)
        ' A station that already has a breakline on the merge surface is skipped, so this
        ' operation never replaces an existing result.
        If Not m_destinationBreakline Is Nothing Then
            ' Existing breakline, skip it
            m_editor.EventMessageLogger.LogMessage(CType(2, AeccEventMessageType), m_name, "No merging has been done as the merge surface '" & m_destinationSurface.Name & "' is not empty at station '" & Me.GetStationNameWithUnit() & "'")

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Execution of the operation - base class abstract method 
    ''' </summary>
    ''' <param name="breakline">Edited breakline</param>
    ''' <returns>Return true if the breakline is successfully created</returns>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Function Execute(ByRef breakline As AeccSurfaceBreakline) As Boolean

        ' Set return value to nothing
        breakline = Nothing

        ' Trimming runs before everything else because the gap fills, the combine steps and the
        ' crossing search all read the trimmed end vertices. m_destinationPolyline is cleared so
        ' the check below sees only this station's result.
        m_destinationPolyline = Nothing

        Try
            ' Truncate polylines only within the left and right offset limits
            Me.TruncateWithinOffsetLimits()

            ' The dominant styles skip both the tolerance fill and the crossing search.
            ' CombinePolylines links their ends itself.
            If m_mergeOption.Value = MergeOption.Style.DominantOne Or m_mergeOption.Value = MergeOption.Style.DominantTwo Then
                m_destinationPolyline = Me.CombinePolylines()
            Else
                ' Fill gaps at the left or right end of source polylines
                If m_mergeOption.FillGapWithTolerance Then
                    ' Left is filled before right. Both set the flags that MergePolylines reads to
                    ' add end pieces or to take the no-crossing path. Without FillGapWithTolerance
                    ' the flags stay False from Reset.
                    Me.FillLeftGapWithTolerance()
                    Me.FillRightGapWithTolerance()
                End If

                m_destinationPolyline = Me.MergePolylines()
            End If

            ' A Nothing result writes no breakline, and the method returns False without a log
            ' entry.
            If Not m_destinationPolyline Is Nothing Then
                ' Create the merged target surface breakline
                breakline = m_editor.SurfaceBreaklineManager.UpdateSurfaceBreakline(m_ssInfo, m_destinationPolyline, False)

                ' Fixes the overlapping breakline segments
                m_editor.SurfaceBreaklineManager.FixOverlappingBreaklineSegments(m_destinationSurface, breakline.Description)

                ' Check if the destination surface has only one section breakline
                Dim retchk As Boolean = False
                ' Temporary breaklines are always removed. They are rebuilt only when the merge
                ' surface holds a single section breakline.
                retchk = m_editor.SurfaceBreaklineManager.IsOnlyOneSectionBreakline(m_destinationSurface)
                If retchk Then
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)

                    m_editor.SurfaceBreaklineManager.CreateTemporaryBreaklines(m_destinationSurface)
                Else
                    m_editor.SurfaceBreaklineManager.RemoveTemporaryBreaklines(m_destinationSurface, False)
                End If


                ' Create the sections (the terrains are dynamic)
                Dim sampleLineGroup As AeccSampleLineGroup = m_ssInfo.SampleLineGroup
                ' Runs for each processed station and rebuilds the sections at every sample line
                ' of the group.
                sampleLineGroup.CreateSectionsAtSampleLines()
            End If
        Catch ex As Exception
            ' Something has failed. Log the error message and stop executing this method.
            m_editor.EventMessageLogger.LogMessage(CType(3, AeccEventMessageType), m_name, "Unable to merge surface '" & m_editOption.SourceSurface & "' and surface '" & m_editOption.TargetSurface & "' at station '" & Me.GetStationNameWithUnit() & "' - Reason: " & ex.Message)

            ' Error, nothing to save
            breakline = Nothing
        End Try

        ' True only when a breakline was created. Any exception, including one raised after the
        ' breakline is written, logs the reason and returns False.
        Return Not breakline Is Nothing

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Remove mismatched intersection points from intersection point collection 
    ''' </summary>
    ''' <param name="intersectPointCollection1">First intersection point collection</param>
    ''' <param name="intersectSegmentIndexCollection2">Second intersection segment index collection</param>
    ''' <param name="intersectPointCollection2">Second intersection point collection</param>
    ''' <returns>Return the final number of intersect points</returns>
    ''' <remarks></remarks>
    Private Function RemoveMismatchedIntersectionPoints(ByVal intersectPointCollection1 As Point2dCollection, ByVal intersectSegmentIndexCollection2 As ArrayList, _
                                                        ByVal intersectPointCollection2 As Point2dCollection) As Integer

        ' Collapses duplicate crossings in the longer list so that both lists can end up with the
        ' same count. A point of collection 2 is removed only when it equals a point of collection
        ' 1 and the entry just before it is that same point. The matching entry of the segment
        ' index list is removed with it, which keeps the two lists aligned. Example: collection 1
        ' {P, Q} and collection 2 {P, Q, Q} leave collection 2 as {P, Q} and return 2. Collection
        ' 1 is never changed.
        Dim i1, i2 As Integer
        Dim point1, point2 As Point2d

        i1 = intersectPointCollection1.Count - 1
        i2 = intersectPointCollection2.Count - 1

        For i As Integer = i1 To 0 Step -1
            point1 = intersectPointCollection1(i)
            For j As Integer = i2 To 0 Step -1
                point2 = intersectPointCollection2(j)
                If point1 = point2 Then
                    If (j - 1) >= 0 Then
                        point2 = intersectPointCollection2(j - 1)
                        If point1 = point2 Then
                            intersectSegmentIndexCollection2.RemoveAt(j)
                            intersectPointCollection2.RemoveAt(j)
                            ' Skips the twin kept at j - 1, so each duplicate pair is reduced once
                            ' and the next point of collection 1 only searches entries below the
                            ' pair. A negative value makes the inner loop run zero times.
                            i2 = j - 2
                            Exit For
                        End If
                    End If
                End If
            Next
        Next

        Return intersectPointCollection2.Count
    End Function

    ''' <summary>
    ''' Compare point elevations
    ''' </summary>
    ''' <param name="point1">First point</param>
    ''' <param name="point2">Second point</param>
    ''' <returns>
    ''' 0 - elevation of first and second point are similar
    ''' -1 - elevation of first point is lower than second point
    ''' 1 - elevation of first point is higher than second point
    ''' </returns>
    ''' <remarks></remarks>
    Private Function ComparePoints(ByVal point1 As Point2d, ByVal point2 As Point2d) As Integer
        Dim relativeElevation As Integer = 0

        If point1.Y < point2.Y Then
            relativeElevation = -1
        ElseIf point1.Y > point2.Y Then
            relativeElevation = 1
        End If

        Return relativeElevation
    End Function

    ''' <summary>
    ''' Get merge point index range, dependent on the current intersectPointIndex
    ''' </summary>
    ''' <param name="intesectPointIndex">Current intersect point index</param>
    ''' <param name="polyline">Polyline</param>
    ''' <param name="intersectSegmentIndexCollection">Intersect segment point collection</param>
    ''' <param name="intersectPointCollection">Intersect point collection</param>
    ''' <param name="polylineHasMismatchedIntersectionPoints">Flag that indicate that the polyline has N intersection points and the other has N+1 or N+2</param>
    ''' <param name="startPointIndex">Start point index</param>
    ''' <param name="endPointIndex">End point index</param>
    ''' <remarks></remarks>
    Private Sub GetMergingPointIndexRange(ByVal intesectPointIndex As Integer, ByVal polyline As Polyline, ByVal intersectSegmentIndexCollection As ArrayList, _
                                          ByVal intersectPointCollection As Point2dCollection, ByVal polylineHasMismatchedIntersectionPoints As Boolean, _
                                          ByRef startPointIndex As Integer, ByRef endPointIndex As Integer)

        ' Vertex ranges are cut at the crossing points. A segment index k means the crossing lies
        ' on the segment that starts at vertex k, so vertex k is the last vertex before the
        ' crossing and k + 1 is the first vertex after it. Example: segment indexes {2, 5} on a
        ' 9-vertex polyline give ranges 0-2, 3-5 and 6-8 for range indexes 0, 1 and 2.
        If intesectPointIndex = 0 Then
            ' Start of the polyline
            startPointIndex = 0
            endPointIndex = CInt(intersectSegmentIndexCollection(0))
        ElseIf intesectPointIndex = intersectPointCollection.Count Then
            ' End of the polyline

            startPointIndex = Math.Min(polyline.NumberOfVertices - 1, CInt(intersectSegmentIndexCollection(intersectPointCollection.Count - 1)) + 1)
            endPointIndex = polyline.NumberOfVertices - 1
        Else
            startPointIndex = CInt(intersectSegmentIndexCollection(intesectPointIndex - 1)) + 1
            ' Max stops a range from running backwards when two crossings lie on the same segment.
            ' Indexes {4, 4} give the range 5-5 for range index 1.
            endPointIndex = Math.Max(startPointIndex, CInt(intersectSegmentIndexCollection(intesectPointIndex)))
        End If

    End Sub

    ''' <summary>
    ''' Compare 3D section lines elevations at start point of next segment
    ''' </summary>
    ''' <param name="intesectPointIndex">Current intersect point index</param>
    ''' <param name="sourceStartPointIndex">Start segment point indexl - source polyline</param>
    ''' <param name="sourceEndPointIndex">End segment point indexl - source polyline</param>
    ''' <param name="targetStartPointIndex">Start segment point indexl - target polyline</param>
    ''' <param name="targetEndPointIndex">End segment point indexl - target polyline</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ComparePolylines(ByVal intesectPointIndex As Integer, ByRef sourceStartPointIndex As Integer, ByRef sourceEndPointIndex As Integer, _
                                      ByRef targetStartPointIndex As Integer, ByRef targetEndPointIndex As Integer) As Integer

        ' Both calls use the same range index, so this relies on the source and target crossing
        ' lists having the same count, which MergePolylines checks before its loop. The result is
        ' -1, 0 or 1 for the source range against the target range, judged by elevation only.
        Me.GetMergingPointIndexRange(intesectPointIndex, m_sourcePolyline, m_sourceIntersectSegmentIndexCollection, m_sourceIntersectPointCollection, _
                                     m_sourceHasMismatchedIntersectionPoints, sourceStartPointIndex, sourceEndPointIndex)
        Me.GetMergingPointIndexRange(intesectPointIndex, m_targetPolyline, m_targetIntersectSegmentIndexCollection, m_targetIntersectPointCollection, _
                                     m_targetHasMismatchedIntersectionPoints, targetStartPointIndex, targetEndPointIndex)
        
        Dim sourcePointIndex As Integer = 0
        Dim targetPointIndex As Integer = 0
        Dim sourcePoint2D As Point2d = New Point2d
        Dim targetPoint2D As Point2d = New Point2d

        ' For the last range the first vertex after the last crossing is compared. For every other
        ' range the last vertex before the next crossing is compared.
        If intesectPointIndex = m_sourceIntersectPointCollection.Count Then  'end of polyline. sourceIntersectPt.Equalto(Souce.Ending point) 
            sourcePointIndex = sourceStartPointIndex
            targetPointIndex = targetStartPointIndex
        Else
            sourcePointIndex = sourceEndPointIndex
            targetPointIndex = targetEndPointIndex
        End If

        sourcePoint2D = m_sourcePolyline.GetPoint2dAt(sourcePointIndex)
        targetPoint2D = m_targetPolyline.GetPoint2dAt(targetPointIndex)
        
        Dim relativeElevation As Integer = 0
        ' When the chosen vertices coincide, both indexes walk forward together until the points
        ' differ or both reach their last vertex. The walk may leave the range, and an index
        ' already at the last vertex stays there while the other one keeps moving.
        If sourcePoint2D = targetPoint2D Then
            Dim terminate As Boolean = False
            While Not terminate
                sourcePointIndex = Math.Min(m_sourcePolyline.NumberOfVertices - 1, sourcePointIndex + 1)
                targetPointIndex = Math.Min(m_targetPolyline.NumberOfVertices - 1, targetPointIndex + 1)
                sourcePoint2D = m_sourcePolyline.GetPoint2dAt(sourcePointIndex)
                targetPoint2D = m_targetPolyline.GetPoint2dAt(targetPointIndex)

                If Not sourcePoint2D = targetPoint2D OrElse (sourcePointIndex = m_sourcePolyline.NumberOfVertices - 1 AndAlso targetPointIndex = m_targetPolyline.NumberOfVertices - 1) Then
                    terminate = True
                End If
            End While
        End If

        relativeElevation = Me.ComparePoints(sourcePoint2D, targetPoint2D)
        ' A tie after the walk falls back to another vertex: the one before the end for the first
        ' range, the one after the start for the last range, and the range start for any other
        ' range. Min and Max keep these indexes on the polyline. A second tie returns 0.
        If relativeElevation = 0 Then
            If intesectPointIndex = 0 Then
                sourcePoint2D = m_sourcePolyline.GetPoint2dAt(Math.Max(0, sourceEndPointIndex - 1))
                targetPoint2D = m_targetPolyline.GetPoint2dAt(Math.Max(0, targetEndPointIndex - 1))
            ElseIf intesectPointIndex = m_sourceIntersectPointCollection.Count Then
                sourcePoint2D = m_sourcePolyline.GetPoint2dAt(Math.Min(m_sourcePolyline.NumberOfVertices - 1, sourceStartPointIndex + 1))
                targetPoint2D = m_targetPolyline.GetPoint2dAt(Math.Min(m_targetPolyline.NumberOfVertices - 1, targetStartPointIndex + 1))
            Else
                sourcePoint2D = m_sourcePolyline.GetPoint2dAt(sourceStartPointIndex)
                targetPoint2D = m_targetPolyline.GetPoint2dAt(targetStartPointIndex)
            End If

            relativeElevation = Me.ComparePoints(sourcePoint2D, targetPoint2D)
        End If

        Return relativeElevation
    End Function

    ''' <summary>
    ''' Create intersection line
    ''' </summary>
    ''' <param name="offset">Offset</param>
    ''' <returns>Return intersection line</returns>
    ''' <remarks></remarks>
    Private Function CreateIntersectionLine(ByVal offset As Double) As Line2d

        ' Builds a line through two points at the same station and offset, from 10 below the
        ' view's minimum elevation to 10 above its maximum, so it reaches past every elevation the
        ' view shows. Example: a view from 100 to 150 gives a line from 90 to 160.
        Dim intersectPt1 As Point2d
        Dim intersectPt2 As Point2d

        Dim elevationMin As Double
        Dim elevationMax As Double
        Dim dx1 As Double = 0.0
        Dim dy1 As Double = 0.0
        Dim dx2 As Double = 0.0
        Dim dy2 As Double = 0.0
        Dim intersectLine As Line2d

        elevationMin = m_ssInfo.SectionView.ElevationMin - 10.0
        elevationMax = m_ssInfo.SectionView.ElevationMax + 10.0

        m_ssInfo.SectionView.FindXYAtStationOffsetAndElevation(m_ssInfo.SampleLine.Station, offset, elevationMin, dx1, dy1)
        m_ssInfo.SectionView.FindXYAtStationOffsetAndElevation(m_ssInfo.SampleLine.Station, offset, elevationMax, dx2, dy2)

        intersectPt1 = New Point2d(dx1, dy1)
        intersectPt2 = New Point2d(dx2, dy2)

        intersectLine = New Line2d(intersectPt1, intersectPt2)

        Return intersectLine

    End Function

    ''' <summary>
    ''' Truncate polylines only within the left and right offset limits
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TruncateWithinOffsetLimits()

        ' Both polylines are cut at the same left line and the same right line, so the merge
        ' covers one offset range. End offsets are read once, before either trim, so the right
        ' limit comes from the untrimmed ends.
        Dim intersectLine As Line2d
        Dim offsetLeft As Double
        Dim offsetRight As Double
        Dim offsetSourceLeft As Double
        Dim offsetSourceRight As Double
        Dim offsetTargetLeft As Double
        Dim offsetTargetRight As Double

        ' Get the location of the end points of the source polylines
        Me.GetSurfaceEndsOffsets(offsetSourceLeft, offsetSourceRight, offsetTargetLeft, offsetTargetRight)

        ' Limit choices are: 0 takes the wider end of the two surfaces, 1 the first surface, 2 the
        ' second surface, and 3 the user offset. Example: left ends at -20 and -15 give -20 with
        ' choice 0, and right ends at 18 and 25 give 25. Any other value leaves the offset at 0.0.
        If m_mergeOption.UseLeftLimitSource = 0 Then
            offsetLeft = If(offsetSourceLeft < offsetTargetLeft, offsetSourceLeft, offsetTargetLeft)
        ElseIf m_mergeOption.UseLeftLimitSource = 1 Then
            offsetLeft = offsetSourceLeft
        ElseIf m_mergeOption.UseLeftLimitSource = 2 Then
            offsetLeft = offsetTargetLeft
        ElseIf m_mergeOption.UseLeftLimitSource = 3 Then
            offsetLeft = m_mergeOption.LeftOffset
        End If

        intersectLine = Me.CreateIntersectionLine(offsetLeft)

        UtilityGeometry.TrimLeft(m_sourcePolyline, m_extendOption.Value, intersectLine, Nothing)

        UtilityGeometry.TrimLeft(m_targetPolyline, m_extendOption.Value, intersectLine, Nothing)

        If m_mergeOption.UseRightLimitSource = 0 Then
            offsetRight = If(offsetSourceRight > offsetTargetRight, offsetSourceRight, offsetTargetRight)
        ElseIf m_mergeOption.UseRightLimitSource = 1 Then
            offsetRight = offsetSourceRight
        ElseIf m_mergeOption.UseRightLimitSource = 2 Then
            offsetRight = offsetTargetRight
        ElseIf m_mergeOption.UseRightLimitSource = 3 Then
            offsetRight = m_mergeOption.RightOffset
        End If

        intersectLine = Me.CreateIntersectionLine(offsetRight)

        UtilityGeometry.TrimRight(m_sourcePolyline, m_extendOption.Value, intersectLine, Nothing)

        UtilityGeometry.TrimRight(m_targetPolyline, m_extendOption.Value, intersectLine, Nothing)

    End Sub

    ''' <summary>
    ''' Fill the gap between the left ends of the two surface polylines, if it is less than the merge tolerance
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillLeftGapWithTolerance()

        ' The left ends are taken as the last source vertex and the first target vertex. A fill
        ' happens only when these ends are distinct and no further apart than GapTolerance,
        ' inclusive. Example: ends 0.3 apart with a tolerance of 0.5 are filled. Coincident ends
        ' never are, so a tolerance of 0 fills nothing.
        Dim segment As LineSegment2d
        Dim pointLeftLower As Point2d
        Dim pointLeftUpper As Point2d

        pointLeftLower = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1)
        pointLeftUpper = m_targetPolyline.GetPoint2dAt(0)

        segment = New LineSegment2d(pointLeftLower, pointLeftUpper)

        If segment.Length <= m_mergeOption.GapTolerance Then
            If Not pointLeftLower = pointLeftUpper Then
                Dim sourceSegment As LineSegment2d
                Dim targetSegment As LineSegment2d
                Dim extendEntity As LinearEntity2d
                Dim extendRay As Ray2d

                ' The last segment index is the vertex count minus 2, so both polylines need at
                ' least two vertices here.
                sourceSegment = m_sourcePolyline.GetLineSegment2dAt(m_sourcePolyline.NumberOfVertices - 2)
                targetSegment = m_targetPolyline.GetLineSegment2dAt(0)

                extendEntity = Nothing
                extendRay = Nothing

                ' When the X values differ, the polyline whose end lies further right is extended
                ' left toward the other. Equal X means the ends are stacked, and one polyline is
                ' joined to the other instead.
                If pointLeftLower.X < pointLeftUpper.X Then
                    ' Extend the target polyline to the left
                    extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment, True, m_extendOption)
                    UtilityGeometry.ExtendLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                ElseIf pointLeftLower.X > pointLeftUpper.X Then
                    ' Extend the source polyline to the left
                    extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment, True, m_extendOption)
                    UtilityGeometry.ExtendLeft(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendRay)
                ElseIf pointLeftLower.Y < pointLeftUpper.Y Then
                    ' Any style other than High takes the Else branch here.
                    If m_mergeOption.Value = MergeOption.Style.High Then
                        ' Join the first vertex in the target polyline to the end of the source end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.EndPoint, sourceSegment.StartPoint, False, m_extendOption)
                        UtilityGeometry.JoinLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                    Else
                        ' Join the first vertex in the source polyline to the end of the target end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.EndPoint, targetSegment.StartPoint, False, m_extendOption)
                        UtilityGeometry.JoinLeft(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendRay)
                    End If
                ElseIf pointLeftLower.Y > pointLeftUpper.Y Then
                    ' Any style other than Low takes the Else branch here.
                    If m_mergeOption.Value = MergeOption.Style.Low Then
                        ' Join the first vertex in the target polyline to the end of the source end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.EndPoint, sourceSegment.StartPoint, False, m_extendOption)
                        UtilityGeometry.JoinLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                    Else
                        ' Join the first vertex in the source polyline to the end of the target end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.EndPoint, targetSegment.StartPoint, False, m_extendOption)
                        UtilityGeometry.JoinLeft(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendRay)
                    End If
                End If

                ' Distinct ends within tolerance always enter one of the branches above, so this
                ' marks a completed fill. MergePolylines then adds the other profile's end piece.
                m_leftGapFilled = True
            Else
                m_leftGapFilled = False
            End If
        Else
            m_leftGapFilled = False
        End If
    End Sub

    ''' <summary>
    ''' Fill the gap between the right ends of the two surface polylines, if it is less than the merge tolerance
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillRightGapWithTolerance()

        ' Mirrors the left fill. The right ends are the first source vertex and the last target
        ' vertex, and the same inclusive tolerance rule applies.
        Dim segment As LineSegment2d
        Dim pointRightLower As Point2d
        Dim pointRightUpper As Point2d

        pointRightLower = m_sourcePolyline.GetPoint2dAt(0)
        pointRightUpper = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1)

        segment = New LineSegment2d(pointRightLower, pointRightUpper)

        If segment.Length <= m_mergeOption.GapTolerance Then
            If Not pointRightLower = pointRightUpper Then
                Dim sourceSegment As LineSegment2d
                Dim targetSegment As LineSegment2d
                Dim extendEntity As LinearEntity2d
                Dim extendRay As Ray2d

                sourceSegment = m_sourcePolyline.GetLineSegment2dAt(0)
                targetSegment = m_targetPolyline.GetLineSegment2dAt(m_targetPolyline.NumberOfVertices - 2)

                extendEntity = Nothing
                extendRay = Nothing

                ' When the X values differ, the polyline whose end lies further left is extended
                ' right toward the other.
                If pointRightLower.X > pointRightUpper.X Then
                    ' Extend the target polyline to the right
                    extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment, False, m_extendOption)
                    UtilityGeometry.ExtendRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                ElseIf pointRightLower.X < pointRightUpper.X Then
                    ' Extend the source polyline to the right
                    extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment, False, m_extendOption)
                    UtilityGeometry.ExtendRight(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendRay)
                ElseIf pointRightLower.Y < pointRightUpper.Y Then
                    If (m_mergeOption.Value = MergeOption.Style.High) Then
                        ' Join the last vertex of the target polyline to the start of the source end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.StartPoint, sourceSegment.EndPoint, True, m_extendOption)
                        UtilityGeometry.JoinRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                    Else
                        ' Join the last vertex of the source polyline to the start of the target end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.StartPoint, targetSegment.EndPoint, True, m_extendOption)
                        UtilityGeometry.JoinRight(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendRay)
                    End If
                ElseIf pointRightLower.Y > pointRightUpper.Y Then
                    If m_mergeOption.Value = MergeOption.Style.Low Then
                        ' Join the last vertex of the target polyline to the start of the source end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.StartPoint, sourceSegment.EndPoint, True, m_extendOption)
                        UtilityGeometry.JoinRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                    Else
                        ' Join the last vertex of the source polyline to the start of the target end segment
                        extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.StartPoint, targetSegment.EndPoint, True, m_extendOption)
                        UtilityGeometry.JoinRight(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendRay)
                    End If
                End If
                m_rightGapFilled = True
            Else
                m_rightGapFilled = False
            End If
        Else
            m_rightGapFilled = False
        End If
    End Sub

    ''' <summary>
    ''' Get the offsets of the ends of 2 given surfaces
    ''' </summary>
    ''' <param name="offsetSourceLeft">Return the offset of the left end of the first surface</param>
    ''' <param name="offsetSourceRight">Return the offset of the right end of the first surface</param>
    ''' <param name="offsetTargetLeft">Return the offset of the left end of the second surface</param>
    ''' <param name="offsetTargetRight">Return the offset of the right end of the second surface</param>
    ''' <remarks></remarks>
    Private Sub GetSurfaceEndsOffsets(ByRef offsetSourceLeft As Double, ByRef offsetSourceRight As Double, _
                                      ByRef offsetTargetLeft As Double, ByRef offsetTargetRight As Double)

        ' The ends are converted from drawing X,Y to section offsets. The elevation goes into dd
        ' and is not used. The swaps make the left value the smaller offset whichever direction
        ' each polyline runs, and dd is reused as the swap temporary.
        Dim dd As Double
        Dim sourcePointLeft As Point2d
        Dim sourcePointRight As Point2d
        Dim targetPointLeft As Point2d
        Dim targetPointRight As Point2d

        sourcePointLeft = m_sourcePolyline.GetPoint2dAt(0)                                      ' Left end of the source polyline
        sourcePointRight = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1) ' Right end of the source polyline

        m_ssInfo.SectionView.FindStationOffsetAndElevationAtXY(sourcePointLeft.X, sourcePointLeft.Y, m_ssInfo.SampleLine.Station, offsetSourceLeft, dd)
        m_ssInfo.SectionView.FindStationOffsetAndElevationAtXY(sourcePointRight.X, sourcePointRight.Y, m_ssInfo.SampleLine.Station, offsetSourceRight, dd)

        If offsetSourceLeft > offsetSourceRight Then
            dd = offsetSourceRight
            offsetSourceRight = offsetSourceLeft
            offsetSourceLeft = dd
        End If

        targetPointLeft = m_targetPolyline.GetPoint2dAt(0) ' Left end of the target polyline
        targetPointRight = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1) ' Right end of the target polyline

        m_ssInfo.SectionView.FindStationOffsetAndElevationAtXY(targetPointLeft.X, targetPointLeft.Y, m_ssInfo.SampleLine.Station, offsetTargetLeft, dd)
        m_ssInfo.SectionView.FindStationOffsetAndElevationAtXY(targetPointRight.X, targetPointRight.Y, m_ssInfo.SampleLine.Station, offsetTargetRight, dd)

        If offsetTargetLeft > offsetTargetRight Then
            dd = offsetTargetRight
            offsetTargetRight = offsetTargetLeft
            offsetTargetLeft = dd
        End If

    End Sub

    ''' <summary>
    ''' Combine the left end of the source and target surface polylines with the dominant one
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CombineLeftWithDominant()

        ' The target is the dominant profile and is the only one linked here. The left ends are
        ' the first vertices of both polylines. The flag is set only when the source reaches
        ' further left or both ends share an X. If the source starts to the right of the target,
        ' nothing is done.
        Dim sourcePoint As Point2d = m_sourcePolyline.GetPoint2dAt(0)
        Dim targetPoint As Point2d = m_targetPolyline.GetPoint2dAt(0)

        m_leftGapFilled = False

        If Not sourcePoint = targetPoint Then
            Dim sourceSegment As LineSegment2d
            Dim targetSegment As LineSegment2d
            Dim extendEntity As LinearEntity2d
            Dim extendRay As Ray2d

            sourceSegment = m_sourcePolyline.GetLineSegment2dAt(0)
            targetSegment = m_targetPolyline.GetLineSegment2dAt(0)

            extendEntity = Nothing
            extendRay = Nothing

            If sourcePoint.X < targetPoint.X Then
                ' Extend the target polyline to the left
                extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment, True, m_extendOption)

                UtilityGeometry.CombineLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                m_leftGapFilled = True
            ElseIf sourcePoint.X = targetPoint.X Then
                extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.EndPoint, sourceSegment.StartPoint, False, m_extendOption)
                UtilityGeometry.JoinLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                m_leftGapFilled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Combine the right end of the source and target surface polylines with the dominant one
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CombineRightWithDominant()
        ' Mirrors the left side on the last vertices. The target is changed only when the source
        ' reaches further right or the ends share an X.
        Dim sourcePoint As Point2d = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1)
        Dim targetPoint As Point2d = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1)

        m_rightGapFilled = False

        If Not sourcePoint = targetPoint Then
            Dim sourceSegment As LineSegment2d
            Dim targetSegment As LineSegment2d
            Dim extendEntity As LinearEntity2d
            Dim extendRay As Ray2d

            sourceSegment = m_sourcePolyline.GetLineSegment2dAt(m_sourcePolyline.NumberOfVertices - 2)
            targetSegment = m_targetPolyline.GetLineSegment2dAt(m_targetPolyline.NumberOfVertices - 2)

            extendEntity = Nothing
            extendRay = Nothing

            If sourcePoint.X > targetPoint.X Then
                ' Extend the target polyline to the right
                extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment, False, m_extendOption)
                UtilityGeometry.CombineRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                m_rightGapFilled = True
            ElseIf sourcePoint.X = targetPoint.X Then
                extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.StartPoint, sourceSegment.EndPoint, True, m_extendOption)
                UtilityGeometry.JoinRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendRay)
                m_rightGapFilled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Combine two sections with a dominant one
    ''' </summary>
    ''' <returns>Return result polyline</returns>
    ''' <remarks></remarks>
    Private Function CombinePolylines() As Polyline

        ' Both DominantOne and DominantTwo come here, and the result is always the target
        ' polyline: the same instance, moved to the merge layer.
        Dim mergedPolyline As Polyline = Nothing
        Dim mergedLayerName As String
        Dim mergedLayer As Autodesk.AutoCAD.Interop.Common.AcadLayer

        Try
            ' Combine with dominant line
            Me.CombineLeftWithDominant()

            ' Combine with dominant line
            Me.CombineRightWithDominant()

            ' The log reports which end, if any, received a link. When neither did, the result
            ' equals the target profile.
            If Not m_leftGapFilled AndAlso Not m_rightGapFilled Then
                ' Information message
                m_editor.EventMessageLogger.LogMessage(CType(1, AeccEventMessageType), m_name, "At station '" & Me.GetStationNameWithUnit() & "', the merged surface '" & m_editOption.DestinationSurface & "' is a copy of the dominant surface '" & m_editOption.TargetSurface & "'")

            ElseIf Not m_leftGapFilled Then
                ' Information message
                m_editor.EventMessageLogger.LogMessage(CType(1, AeccEventMessageType), m_name, "At station '" & Me.GetStationNameWithUnit() & "', no vertical link is created between the left ends of surface '" & m_editOption.SourceSurface & "' and surface '" & m_editOption.TargetSurface & "'")

            ElseIf Not m_rightGapFilled Then
                ' Information message
                m_editor.EventMessageLogger.LogMessage(CType(1, AeccEventMessageType), m_name, "At station '" & Me.GetStationNameWithUnit() & "', no vertical link is created between the right ends of surface '" & m_editOption.SourceSurface & "' and surface '" & m_editOption.TargetSurface & "'")

            End If

            mergedPolyline = m_targetPolyline

            'Create the merged surface temporary 2D polyline layer            
            mergedLayerName = UtilitySectionSurface.Format2DPolylineLayerName(m_editOption.DestinationSurface)
            mergedLayer = m_editor.LayerManager.CreateLayerFor2DPolyline(mergedLayerName, Nothing, "", "SSE Temporary Layer - Batch Merge 2D Polylines")
            mergedPolyline.Layer = mergedLayerName

        Catch ex As Exception
            mergedPolyline = Nothing

            ' Failures pass on to Execute, which logs them and writes nothing.
            Throw ex
        End Try

        Return mergedPolyline

    End Function

    ''' <summary>
    ''' Merge 2 polylines
    ''' </summary>
    ''' <returns>
    ''' Return merged polyline
    ''' </returns>
    ''' <remarks></remarks>
    Private Function MergePolylines() As Polyline

        Dim mergedPolyline As Polyline = Nothing
        Dim mergedLayerName As String = ""
        Dim mergedLayer As Autodesk.AutoCAD.Interop.Common.AcadLayer = Nothing
        Dim noIntersectData As Boolean = False
        Dim noIntersectValue As Boolean = False
        Dim noLeftLimit As Double = 0.0

        Try
            ' Find the intersection points of the source and target polylines
            noLeftLimit = UtilityGeometry.FindIntersectPoints(m_sourcePolyline, m_targetPolyline, True, False, m_sourceIntersectSegmentIndexCollection, m_sourceIntersectPointCollection)
            Dim sourceIntersectPointCount As Integer = m_sourceIntersectPointCollection.Count

            Dim targetIntersectPointCount As Integer = 0
            If sourceIntersectPointCount > 0 Then
                noLeftLimit = UtilityGeometry.FindIntersectPoints(m_targetPolyline, m_sourcePolyline, True, False, m_targetIntersectSegmentIndexCollection, m_targetIntersectPointCollection)
                targetIntersectPointCount = m_targetIntersectPointCollection.Count
            End If

            ' When either call found no crossing, the merge takes the gap-based path below, which
            ' can only produce a result when an end gap was filled.
            If targetIntersectPointCount > 0 Then
                ' Duplicates are removed from the longer list, checked against the shorter one.
                ' Example: 3 source crossings against 2 target crossings sets the source flag and
                ' drops the repeated source points.
                If sourceIntersectPointCount < targetIntersectPointCount Then
                    m_targetHasMismatchedIntersectionPoints = True
                    targetIntersectPointCount = Me.RemoveMismatchedIntersectionPoints(m_sourceIntersectPointCollection, m_targetIntersectSegmentIndexCollection, m_targetIntersectPointCollection)
                ElseIf sourceIntersectPointCount > targetIntersectPointCount Then
                    m_sourceHasMismatchedIntersectionPoints = True
                    sourceIntersectPointCount = Me.RemoveMismatchedIntersectionPoints(m_targetIntersectPointCollection, m_sourceIntersectSegmentIndexCollection, m_sourceIntersectPointCollection)
                End If

                ' If the counts still differ, no merged polyline is built and Nothing is returned.
                If sourceIntersectPointCount = targetIntersectPointCount Then
                    ' Create a polyline from the 1, 2 or 3 sub-polylines of the Source and Target profiles
                    mergedPolyline = New Polyline()

                    Dim relativeElevation As Integer = 0
                    Dim selection As Boolean = False
                    Dim sourceStartPointIndex As Integer = 0
                    Dim sourceEndPointIndex As Integer = 0
                    Dim targetStartPointIndex As Integer = 0
                    Dim targetEndPointIndex As Integer = 0
                    Dim selectedPolyline As Polyline = Nothing
                    Dim selectedPolylineStartPointIndex As Integer = 0
                    Dim selectedPolylineEndPointIndex As Integer = 0

                    ' There is one more vertex range than there are crossings, so the loop runs
                    ' from 0 to the crossing count inclusive. Two crossings give ranges 0, 1 and
                    ' 2, with a crossing point added after ranges 0 and 1.
                    For i As Integer = 0 To sourceIntersectPointCount
                        selection = True

                        ' Get the start and end point indexes of the sub-polylines
                        relativeElevation = Me.ComparePolylines(i, sourceStartPointIndex, sourceEndPointIndex, targetStartPointIndex, targetEndPointIndex)

                        ' The source range is kept unless the style rejects it: High drops a lower
                        ' source range and Low drops a higher one. A tie (0) always keeps the
                        ' source.
                        If relativeElevation < 0 Then
                            If m_mergeOption.Value = MergeOption.Style.High Then
                                selection = False
                            End If
                        ElseIf relativeElevation > 0 Then
                            If m_mergeOption.Value = MergeOption.Style.Low Then
                                selection = False
                            End If
                        End If

                        If selection Then
                            selectedPolyline = m_sourcePolyline
                            selectedPolylineStartPointIndex = sourceStartPointIndex
                            selectedPolylineEndPointIndex = sourceEndPointIndex

                        Else
                            selectedPolyline = m_targetPolyline
                            selectedPolylineStartPointIndex = targetStartPointIndex
                            selectedPolylineEndPointIndex = targetEndPointIndex
                        End If

                        UtilityGeometry.AppendPoints(mergedPolyline, selectedPolyline, selectedPolylineStartPointIndex, selectedPolylineEndPointIndex)

                        ' Add the next explicit intersect point between 2 sub-polylines
                        If i < sourceIntersectPointCount Then
                            ' Crossing points come from the source list. Both lists have the same
                            ' count at this point, so the index is valid for either one.
                            Dim point2DBegin As Point2d = m_sourceIntersectPointCollection(i)
                            UtilityGeometry.AppendPoint(mergedPolyline, point2DBegin)

                            ' When the left gap was filled, the first range of the profile not
                            ' chosen is put in front of the merged polyline. This happens only if
                            ' that profile's first vertex is at or left of the merged polyline's
                            ' first vertex.
                            If i = 0 AndAlso m_leftGapFilled Then
                                Dim point2D As Point2d
                                Dim selectPoint2D As Point2d

                                point2D = mergedPolyline.GetPoint2dAt(0)
                                If selection Then
                                    selectedPolyline = m_targetPolyline
                                    selectedPolylineStartPointIndex = targetStartPointIndex
                                    selectedPolylineEndPointIndex = targetEndPointIndex
                                Else
                                    selectedPolyline = m_sourcePolyline
                                    selectedPolylineStartPointIndex = sourceStartPointIndex
                                    selectedPolylineEndPointIndex = sourceEndPointIndex
                                End If

                                selectPoint2D = selectedPolyline.GetPoint2dAt(0)
                                If selectPoint2D.X <= point2D.X Then
                                    UtilityGeometry.PrependPoints(mergedPolyline, selectedPolyline, selectedPolylineStartPointIndex, selectedPolylineEndPointIndex)
                                End If
                            End If
                        ElseIf i = sourceIntersectPointCount AndAlso m_rightGapFilled Then
                            Dim point2D As Point2d
                            Dim selectPoint2D As Point2d

                            ' When the right gap was filled, the last range of the profile not
                            ' chosen is appended. This happens only if that profile's last vertex
                            ' is at or right of the merged polyline's last vertex.
                            point2D = mergedPolyline.GetPoint2dAt(mergedPolyline.NumberOfVertices - 1)
                            If selection Then
                                selectedPolyline = m_targetPolyline
                                selectedPolylineStartPointIndex = targetStartPointIndex
                                selectedPolylineEndPointIndex = targetEndPointIndex
                            Else
                                selectedPolyline = m_sourcePolyline
                                selectedPolylineStartPointIndex = sourceStartPointIndex
                                selectedPolylineEndPointIndex = sourceEndPointIndex
                            End If

                            selectPoint2D = selectedPolyline.GetPoint2dAt(selectedPolyline.NumberOfVertices - 1)
                            If selectPoint2D.X >= point2D.X Then
                                UtilityGeometry.AppendPoints(mergedPolyline, selectedPolyline, selectedPolylineStartPointIndex, selectedPolylineEndPointIndex)
                            End If
                        End If
                    Next

                    ' Create the merged surface temporary 2D polyline layer
                    mergedLayerName = UtilitySectionSurface.Format2DPolylineLayerName(m_editOption.DestinationSurface)
                    mergedLayer = m_editor.LayerManager.CreateLayerFor2DPolyline(mergedLayerName, Nothing, "", "SSE Temporary Layer - Batch Merge 2D Polylines")
                    mergedPolyline.Layer = mergedLayerName
                Else
                    noIntersectData = True
                End If
            Else
                ' mergedPolyline is always Nothing at this point. The left attempt runs only when
                ' the left gap was filled.
                If m_leftGapFilled And mergedPolyline Is Nothing Then
                    ' The left ends of polylines may or may not intersect but are not crossing and the gap is filled
                    mergedPolyline = Me.CreateMergedPolyline_Left()
                End If

                ' CreateMergedPolyline_Left always returns an instance, so once it has run the
                ' right side is not tried.
                If m_rightGapFilled And mergedPolyline Is Nothing Then
                    ' No intersection points, the right links are not crossing and the gap is filled
                    mergedPolyline = Me.CreateMergedPolyline_Right()
                End If

                ' A result needs at least two vertices. Otherwise Nothing is returned and Execute
                ' writes no breakline for this station.
                If Not mergedPolyline Is Nothing AndAlso mergedPolyline.NumberOfVertices > 1 Then
                    ' Create the merged surface temporary 2D polyline layer
                    mergedLayerName = UtilitySectionSurface.Format2DPolylineLayerName(m_editOption.DestinationSurface)
                    mergedLayer = m_editor.LayerManager.CreateLayerFor2DPolyline(mergedLayerName, Nothing, "", "SSE Temporary Layer - Batch Merge 2D Polylines")
                    mergedPolyline.Layer = mergedLayerName
                Else
                    noIntersectValue = True
                End If

            End If
        Catch ex As Exception
            mergedPolyline = Nothing

            Throw ex
        End Try

        Return mergedPolyline
    End Function

    ''' <summary>
    ''' Merge two polylines' left segments
    ''' </summary>
    ''' <returns>
    ''' Return merged polyline
    ''' </returns>
    ''' <remarks></remarks>
    Public Function CreateMergedPolyline_Left() As Polyline
        ' In this class it is called when no crossing was found and the left gap was filled. It
        ' compares the last source vertex with the first target vertex, and it reads the polylines
        ' as trimmed and filled for the current station.
        Dim mergedPolyline As Polyline = New Polyline
        Dim sourcePoint As Point2d = m_sourcePolyline.GetPoint2dAt(m_sourcePolyline.NumberOfVertices - 1)
        Dim targetPoint As Point2d = m_targetPolyline.GetPoint2dAt(0)

        Dim sourceSegment As LineSegment2d
        Dim targetSegment As LineSegment2d
        Dim extendEntity As LinearEntity2d
        Dim extendSource As Ray2d
        Dim sourcePointList As List(Of Point2d)
        Dim targetPointList As List(Of Point2d)

        ' Create a polyline from the source and target segment polylines
        Dim segment As LineSegment2d = New LineSegment2d(sourcePoint, targetPoint)

        'Create Last Segment (N, N-1) of the surface = segment of at the end of a SurfacePolyline
        sourceSegment = m_sourcePolyline.GetLineSegment2dAt(m_sourcePolyline.NumberOfVertices - 2)
        targetSegment = m_targetPolyline.GetLineSegment2dAt(0)

        extendEntity = Nothing
        extendSource = Nothing

        sourcePointList = New List(Of Point2d)
        targetPointList = New List(Of Point2d)

        ' When the source end lies left of the target start, the merged polyline is all source
        ' vertices followed by all target vertices, joined by the straight step between them.
        If sourcePoint.X < targetPoint.X Then
            'Append all points of source polyline to the left for the mergedPOly
            For i As Integer = 0 To (m_sourcePolyline.NumberOfVertices - 1) Step 1
                sourcePointList.Add(m_sourcePolyline.GetPoint2dAt(i))
            Next

            'Append all points of target polyline to the left for the mergedPoly
            For i As Integer = 0 To (m_targetPolyline.NumberOfVertices - 1) Step 1
                targetPointList.Add(m_targetPolyline.GetPoint2dAt(i))
            Next

            'Make an instance of polyline by storing all points of source and target lists
            For i As Integer = 0 To sourcePointList.Count - 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, sourcePointList(i), 0, 0, 0)
            Next

            For i As Integer = 0 To targetPointList.Count - 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, targetPointList(i), 0, 0, 0)
            Next

        ElseIf sourcePoint.X > targetPoint.X Then
            ' Extend the source polyline to the left
            extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment, True, m_extendOption)
            UtilityGeometry.ExtendLeft(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendSource)

        ElseIf sourcePoint.Y < targetPoint.Y Then
            If m_mergeOption.Value = MergeOption.Style.High Then
                ' Join the first vertex of the target polyline to the end of the source end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.EndPoint, sourceSegment.StartPoint, False, m_extendOption)
                UtilityGeometry.JoinLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendSource)
            Else
                ' Join the first vertex of the source polyline to the end of the target end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.EndPoint, targetSegment.StartPoint, False, m_extendOption)
                UtilityGeometry.JoinLeft(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendSource)
            End If

        ElseIf sourcePoint.Y > targetPoint.Y Then
            If m_mergeOption.Value = MergeOption.Style.Low Then
                ' Join the first vertex of the target polyline to the end of the source end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.EndPoint, sourceSegment.StartPoint, False, m_extendOption)
                UtilityGeometry.JoinLeft(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendSource)
            Else
                ' Join the first vertex of the source polyline to the end of the target end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.EndPoint, targetSegment.StartPoint, False, m_extendOption)
                UtilityGeometry.JoinLeft(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendSource)
            End If
        End If

        ' After an extend or join, the merged polyline is the source vertices followed by the
        ' target vertices.
        If mergedPolyline.NumberOfVertices = 0 Then
            For i As Integer = 0 To (m_sourcePolyline.NumberOfVertices - 1) Step 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, m_sourcePolyline.GetPoint2dAt(i), 0, 0, 0)
            Next

            For i As Integer = 0 To (m_targetPolyline.NumberOfVertices - 1) Step 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, m_targetPolyline.GetPoint2dAt(i), 0, 0, 0)
            Next
        End If

        Return mergedPolyline

    End Function


    ''' <summary>
    ''' Merge two polylines' right segments
    ''' </summary>
    ''' <returns>
    ''' Return merged polyline
    ''' </returns>
    ''' <remarks></remarks>
    Public Function CreateMergedPolyline_Right() As Polyline

        ' Right-side counterpart of CreateMergedPolyline_Left. It is called when no crossing was
        ' found and only the right gap was filled, and it compares the first source vertex with
        ' the last target vertex.
        Dim mergedPolyline As Polyline = New Polyline
        Dim sourcePoint As Point2d = m_sourcePolyline.GetPoint2dAt(0)
        Dim targetPoint As Point2d = m_targetPolyline.GetPoint2dAt(m_targetPolyline.NumberOfVertices - 1)

        Dim sourceSegment As LineSegment2d
        Dim targetSegment As LineSegment2d
        Dim extendEntity As LinearEntity2d
        Dim extendSource As Ray2d
        Dim sourcePointList As List(Of Point2d)
        Dim targetPointList As List(Of Point2d)

        ' Create a polyline from the source and target segment polylines
        Dim segment As LineSegment2d = New LineSegment2d(sourcePoint, targetPoint)

        'Create Last Segment (N, N-1) of the surface = segment at the end of a SurfacePolyline
        sourceSegment = m_sourcePolyline.GetLineSegment2dAt(0)
        targetSegment = m_targetPolyline.GetLineSegment2dAt(m_targetPolyline.NumberOfVertices - 2)

        extendEntity = Nothing
        extendSource = Nothing

        sourcePointList = New List(Of Point2d)
        targetPointList = New List(Of Point2d)

        ' When the source start lies right of the target end, the target vertices come first,
        ' followed by the source vertices.
        If sourcePoint.X > targetPoint.X Then
            For i As Integer = 0 To (m_sourcePolyline.NumberOfVertices - 1) Step 1
                sourcePointList.Add(m_sourcePolyline.GetPoint2dAt(i))
            Next


            For i As Integer = 0 To (m_targetPolyline.NumberOfVertices - 1) Step 1
                targetPointList.Add(m_targetPolyline.GetPoint2dAt(i))
            Next

            For i As Integer = 0 To targetPointList.Count - 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, targetPointList(i), 0, 0, 0)
            Next

            For i As Integer = 0 To sourcePointList.Count - 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, sourcePointList(i), 0, 0, 0)
            Next

        ElseIf sourcePoint.X < targetPoint.X Then
            ' Extend the source polyline to the right
            extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment, False, m_extendOption)
            UtilityGeometry.ExtendRight(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendSource)
        ElseIf sourcePoint.Y < targetPoint.Y Then
            If m_mergeOption.Value = MergeOption.Style.High Then
                ' Join the last vertex of the target polyline to the start of the source end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.StartPoint, sourceSegment.EndPoint, True, m_extendOption)
                UtilityGeometry.JoinRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendSource)
            Else
                ' Join the last vertex of the source polyline to the start of the target end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.StartPoint, targetSegment.EndPoint, True, m_extendOption)
                UtilityGeometry.JoinRight(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendSource)
            End If
        ElseIf sourcePoint.Y > targetPoint.Y Then
            If m_mergeOption.Value = MergeOption.Style.Low Then
                ' Join the last vertex of the target polyline to the start of the source end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(sourceSegment.StartPoint, sourceSegment.EndPoint, True, m_extendOption)
                UtilityGeometry.JoinRight(m_targetPolyline, m_sourcePolyline, m_extendOption.Value, extendEntity, extendSource)
            Else
                ' Join the last vertex of the source polyline to the start of the target end segment
                extendEntity = UtilityGeometry.CreateLinearEntity(targetSegment.StartPoint, targetSegment.EndPoint, True, m_extendOption)
                UtilityGeometry.JoinRight(m_sourcePolyline, m_targetPolyline, m_extendOption.Value, extendEntity, extendSource)
            End If
        End If

        ' After an extend or join, the merged polyline is the target vertices followed by the
        ' source vertices.
        If mergedPolyline.NumberOfVertices = 0 Then
            For i As Integer = 0 To (m_targetPolyline.NumberOfVertices - 1) Step 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, m_targetPolyline.GetPoint2dAt(i), 0, 0, 0)
            Next

            For i As Integer = 0 To (m_sourcePolyline.NumberOfVertices - 1) Step 1
                mergedPolyline.AddVertexAt(mergedPolyline.NumberOfVertices, m_sourcePolyline.GetPoint2dAt(i), 0, 0, 0)
            Next
        End If

        Return mergedPolyline

    End Function
#End Region

End Class
