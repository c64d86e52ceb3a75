Imports System.Linq

Imports aeccDb = Autodesk.Civil.DatabaseServices

Imports acDb = Autodesk.AutoCAD.DatabaseServices
Imports acGe = Autodesk.AutoCAD.Geometry

Imports aecDb = Autodesk.Civil.DatabaseServices

''' <summary>
''' Module-level fields hold state shared across calls: the operation code, the destination
''' polyline and the last merge point. Set them before the intersection search that reads them.
''' </summary>
Public Module UtilityGeometry

#Region "Variables"
    ' prefixed with m_ to distinguish variables from properties
    Private m_tolerance As acGe.Tolerance
    Private m_targetPolyline As acDb.Polyline
    Private m_destinationPolyline As acDb.Polyline
    Private m_intersectPoint As acGe.Point2d
    ''' <summary>
    ''' Only the value 3 changes behaviour here. It makes the polyline search scan every segment
    ''' and pick the hit nearest the destination polyline's end. Any other value keeps the first
    ''' hit.
    ''' </summary>
    Private m_iSSE_Operation As Integer
#End Region
#Region "Properties"
    ''' <summary>
    ''' The search writes this in mode 3 with the hit nearest the destination end. Otherwise it
    ''' keeps its last value.
    ''' </summary>
    Public Property IntersectPoint As acGe.Point2d
        Get
            Return m_intersectPoint
        End Get
        Set(value As acGe.Point2d)
            m_intersectPoint = value
        End Set
    End Property
    Public Property SetSSEOperation As Integer
        Get
            Return m_iSSE_Operation
        End Get
        Set(value As Integer)
            m_iSSE_Operation = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Sets the destination polyline used by the merge operation.
    ''' </summary>
    ''' <param name="destinationPolyline"></param>
    ''' <remarks></remarks>
    Public Sub SetDestinationPolyline(destinationPolyline As acDb.[Polyline])
        ' Must be set before a mode 3 search finds a hit, because the search reads its start
        ' or end point.
        m_destinationPolyline = destinationPolyline
    End Sub
    Public Sub SetTargetPolyline(targetPolyline As acDb.[Polyline])
        m_targetPolyline = targetPolyline
    End Sub

#Region "Extension Methods"
    ''' <summary>
    ''' Create a linear entity from the end point with extension based on the extension option.
    ''' </summary>
    ''' <param name="lineSegment">The line segment as the basis of the linear entity.</param>
    ''' <param name="editOnLeft">The edit side is on the left in the plan view.</param>
    ''' <param name="extendOption">The extension option.</param>
    ''' <returns>The linear entity with the extension value.</returns>
    Public Function CreateLinearEntity(lineSegment As acGe.LineSegment2d,
                                       editOnLeft As Boolean, ByRef extendOption As ExtendOption) As acGe.LinearEntity2d
        Dim startPoint, endPoint As acGe.Point2d
        startPoint = New acGe.Point2d()
        endPoint = New acGe.Point2d()
        ' The overload below starts the entity at its endPoint argument. For the left side
        ' this passes the segment's start point, and for the right side its end point.
        If editOnLeft Then
            startPoint = lineSegment.EndPoint
            endPoint = lineSegment.StartPoint
        Else
            startPoint = lineSegment.StartPoint
            endPoint = lineSegment.EndPoint
        End If
        Return CreateLinearEntity(startPoint, endPoint, editOnLeft, extendOption)
    End Function

    ''' <summary>
    ''' Create a linear entity from the start point with extension based on the extension option.
    ''' </summary>
    ''' <param name="startPoint">The point at which the linear entity starts. This is the end point of the line segment.</param>
    ''' <param name="endPoint">The point at which the lengthening starts.</param>
    ''' <param name="editOnLeft">The edit side is on the left in the plan view.</param>
    ''' <param name="extendOption">The extension option.</param>
    ''' <returns>The linear entity with the extension value.</returns>
    Public Function CreateLinearEntity(startPoint As acGe.Point2d, endPoint As acGe.Point2d,
                                       editOnLeft As Boolean, ByRef extendOption As ExtendOption) As acGe.LinearEntity2d
        Dim linearEntity As acGe.LinearEntity2d = Nothing
        Dim ptLine1Start, ptLine1End As acGe.Point2d
        Dim isRay As Boolean = True
        Dim vecLine1 As acGe.Vector2d
        Dim lineSegmentHorizontal, lineSegmentVertical As Double
        lineSegmentHorizontal = 0.0
        lineSegmentVertical = 0.0
        '
        ' Assign extension x and y values
        ' When slope was set to 0 in the plan view and the operation was extend, the Extend Vertical
        ' option would be used.
        If (extendOption.Value = ExtendOption.Style.Ratio) AndAlso
                    (extendOption.RatioSlope = 0) Then
            ' extendOption is passed ByRef, so the caller also sees Ratio switched to
            ' Vertical.
            extendOption.Value = ExtendOption.Style.Vertical
        End If
        ' Horizontal is a unit run toward the edit side with no rise. Left points toward
        ' negative X.
        If extendOption.Value = ExtendOption.Style.Horizontal Then
            If editOnLeft Then
                lineSegmentHorizontal = -1
            Else
                lineSegmentHorizontal = 1
            End If
            lineSegmentVertical = 0
        ElseIf extendOption.Value = ExtendOption.Style.Vertical Then
            ' A small run of 0.001 toward the edit side keeps the ray off exact vertical. Its
            ' rise follows the segment's own trend: downward when startPoint is higher than
            ' endPoint.
            If editOnLeft Then
                lineSegmentHorizontal = -0.001
            Else
                lineSegmentHorizontal = 0.001
            End If
            If startPoint.Y > endPoint.Y Then
                lineSegmentVertical = -1
            Else
                lineSegmentVertical = 1
            End If

        ElseIf extendOption.Value = ExtendOption.Style.Percent Then
            ' The run is 1 toward the edit side and the rise is PercentSlope/100. For example,
            ' 25 percent gives (1, 0.25) on the right and (-1, 0.25) on the left.
            If editOnLeft Then
                lineSegmentHorizontal = -1
            Else
                lineSegmentHorizontal = 1
            End If
            lineSegmentVertical = extendOption.PercentSlope / 100

        ElseIf extendOption.Value = ExtendOption.Style.Ratio Then
            ' RatioSlope is run per unit of rise. The run always points toward the edit side
            ' and the sign picks up or down. For example, 2 gives (-2, 1) on the left and (2,
            ' 1) on the right, and -2 gives (-2, -1) and (2, -1).
            If editOnLeft Then
                If extendOption.RatioSlope < 0 Then
                    lineSegmentHorizontal = extendOption.RatioSlope
                    lineSegmentVertical = -1
                Else
                    lineSegmentHorizontal = -extendOption.RatioSlope
                    lineSegmentVertical = 1
                End If
            Else
                If extendOption.RatioSlope < 0 Then
                    lineSegmentHorizontal = -extendOption.RatioSlope
                    lineSegmentVertical = -1
                Else
                    lineSegmentHorizontal = extendOption.RatioSlope
                    lineSegmentVertical = 1
                End If
            End If
        Else
            ' Any other style continues the segment's own direction as an unbounded Line2d,
            ' not a ray, so it can hit on both sides of endPoint.
            lineSegmentHorizontal = endPoint.X - startPoint.X
            lineSegmentVertical = endPoint.Y - startPoint.Y
            isRay = False
        End If
        vecLine1 = New acGe.Vector2d(lineSegmentHorizontal, lineSegmentVertical)
        ' The origin is endPoint. startPoint only sets the vertical sense or the Line2d
        ' direction.
        ptLine1Start = endPoint
        ptLine1End = ptLine1Start.Add(vecLine1)
        If isRay Then
            linearEntity = New acGe.Ray2d(ptLine1Start, ptLine1End)
        Else
            linearEntity = New acGe.Line2d(ptLine1Start, ptLine1End)
        End If
        Return linearEntity
    End Function

    ''' <summary>
    ''' Gets the intersect points between the line segment and the linear entity.
    ''' </summary>
    ''' <param name="lineSegment">The line segment.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    ''' <returns>The intersect points. Will return null, if intersection does not exist.</returns>
    Public Function FindIntersectPoints(lineSegment As acGe.LineSegment2d, extendStyle As ExtendOption.Style,
                                           linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d) As acGe.Point2d()
        Dim intersectPoints As acGe.Point2d()
        ' IntersectWith returns Nothing when the segment and the entity do not meet.
        intersectPoints = lineSegment.IntersectWith(linearEntity, m_tolerance)
        ' Only a Vertical-style ray gets a second try. The retry uses the same origin with the
        ' Y direction negated, so a miss upward can still hit downward.
        If Nothing Is intersectPoints AndAlso TypeOf linearEntity Is acGe.Ray2d AndAlso extendStyle = ExtendOption.Style.Vertical Then
            ' The mirrored ray is built from the first linearEntity seen and reused for as
            ' long as the caller keeps passing it. Pass Nothing again when the linear entity
            ' changes.
            If Nothing Is reversedRay Then
                ' The first time execute the following, it is used for the subsequent lines.
                reversedRay = New acGe.Ray2d(linearEntity.StartPoint,
                                                 linearEntity.StartPoint.Add(
                                                 New acGe.Vector2d(linearEntity.Direction.X, -linearEntity.Direction.Y)))
            End If
            intersectPoints = lineSegment.IntersectWith(reversedRay, m_tolerance)
        End If

        Return intersectPoints
    End Function
    ''' <summary>
    ''' Gets the intersect points between the segment of the polyline and the line.
    ''' </summary>
    ''' <param name="polyline">The polyline to be trimmed/edited.</param>
    ''' <param name="editOnLeft">The edit side is on the left in the plan view.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity for cutting the boundary.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    ''' <param name="intersectPoints">The intersect points.</param>
    ''' <returns>The index of the segment. Will return -1, if intersection does not exist.</returns>
    Public Function FindIntersectPoints(polyline As acDb.Polyline, editOnLeft As Boolean,
                                           extendStyle As ExtendOption.Style, linearEntity As acGe.LinearEntity2d,
                                           ByRef reversedRay As acGe.Ray2d, ByRef intersectPoints As acGe.Point2d()) As Integer
        Dim indexExtract, indexStart, indexEnd As Integer
        indexExtract = -1
        Dim lineSegment As New acGe.LineSegment2d()
        Dim reversedRays As New List(Of acGe.Point2d)
        Dim indexInterval As Integer
        indexStart = 0
        ' Left edits scan segments from first to last, and right edits scan from last to
        ' first, so the search starts at the edit-side end. With fewer than 2 vertices no
        ' segment is scanned and -1 is returned.
        indexEnd = polyline.NumberOfVertices - 2
        indexInterval = 1
        If editOnLeft = False Then
            indexStart = polyline.NumberOfVertices - 2
            indexEnd = 0
            indexInterval = -1
        End If

        Dim indexVertex As Integer

        Dim extractLineSegmentOriginal As acGe.LineSegment2d
        Dim sortLengthLineSegment As SortedDictionary(Of Double, acGe.LineSegment2d)
        Dim newOrgPt As acGe.Point2d
        Dim myPt As acGe.Point2d
        '
        ' For operations other than batch extend (3) it always returns the first intersect point as the
        ' return variable intersectPoints(0) even if multiple intersect points were found.
        If m_iSSE_Operation <> SSE_Operation.Extend Then
            ' The first hit in scan order wins and the loop stops.
            For indexVertex = indexStart To indexEnd Step indexInterval
                lineSegment = polyline.GetLineSegment2dAt(indexVertex)
                intersectPoints = FindIntersectPoints(lineSegment, extendStyle, linearEntity, reversedRay)
                If Not Nothing Is intersectPoints AndAlso intersectPoints.Count > 0 Then
                    Dim intersectPoint As acGe.Point2d = intersectPoints(0)
                    ' A hit on a segment's start vertex is counted against the preceding
                    ' segment, floored at 0. For example, a hit exactly at vertex 3 returns 2.
                    If intersectPoint = lineSegment.StartPoint Then
                        indexExtract = Math.Max(0, indexVertex - 1)
                    Else
                        indexExtract = indexVertex
                    End If
                    Exit For
                End If
            Next
        End If
        '
        ' For batch extend (3), find the index to first matching line segment first
        ' and intersect point. Store the intersect point to m_intersectPoint.
        If m_iSSE_Operation = SSE_Operation.Extend Then
            ' Every segment is scanned. indexExtract ends at the last hitting segment in scan
            ' order, while the point is chosen below by distance.
            For indexVertex = indexStart To indexEnd Step indexInterval
                lineSegment = polyline.GetLineSegment2dAt(indexVertex)
                intersectPoints = FindIntersectPoints(lineSegment, extendStyle, linearEntity, reversedRay)
                If Not Nothing Is intersectPoints AndAlso intersectPoints.Count > 0 Then
                    Dim intersectPoint As acGe.Point2d = intersectPoints(0)
                    ' Only the first hit of each segment is kept.
                    reversedRays.Add(intersectPoints(0))
                    If intersectPoint = lineSegment.StartPoint Then
                        ' The first and the second intersect points may be the same.
                        indexExtract = Math.Max(0, indexVertex - 1)
                    Else
                        indexExtract = indexVertex
                    End If
                End If
            Next indexVertex

            If reversedRays.Count > 0 Then
                '
                ' Get the intersect point closest to the end of the destination polyline.
                '
                newOrgPt = New acGe.Point2d()
                sortLengthLineSegment = New SortedDictionary(Of Double, acGe.LineSegment2d)
                extractLineSegmentOriginal = New acGe.LineSegment2d()
                ' Distances are measured from the destination polyline's start for left edits
                ' and from its end for right edits.
                If editOnLeft Then
                    newOrgPt = New acGe.Point2d(m_destinationPolyline.StartPoint.X, m_destinationPolyline.StartPoint.Y)
                Else
                    newOrgPt = New acGe.Point2d(m_destinationPolyline.EndPoint.X, m_destinationPolyline.EndPoint.Y)
                End If
                '
                ' Get all segment lengths from the end point to the intersection points on the surface.
                '
                For Each myPt In reversedRays
                    extractLineSegmentOriginal = New acGe.LineSegment2d(newOrgPt, myPt)
                    ' When two distances are equal, only the first point in scan order is
                    ' kept.
                    If Not sortLengthLineSegment.ContainsKey(extractLineSegmentOriginal.Length) Then
                        sortLengthLineSegment.Add(extractLineSegmentOriginal.Length, extractLineSegmentOriginal)
                    End If
                Next myPt

                ' The dictionary called sortLengthLineSegment has the line segments and the length of the line
                ' segments as a key. The smallest length will always be the first item in the dictionary.
                extractLineSegmentOriginal = sortLengthLineSegment(sortLengthLineSegment.Keys(0))
                ' The chosen point goes only to m_intersectPoint. The intersectPoints argument
                ' still holds the last scanned segment's result, possibly Nothing, so read the
                ' point through FindIntersectPoint or IntersectPoint.
                m_intersectPoint = extractLineSegmentOriginal.EndPoint
            End If
        End If

        ' With no hit, the array comes back as Nothing in both modes.
        If indexExtract < 0 Then
            intersectPoints = Nothing
        End If
        Return indexExtract
    End Function

    ''' <summary>
    ''' Gets the intersect point between the segment of the polyline and the line.
    ''' </summary>
    ''' <param name="polyline">The polyline to be trimmed/edited.</param>
    ''' <param name="editOnLeft">The edit side is on the left in the plan view.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity for cutting the boundary.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    ''' <param name="intersectPoint">The intersect point.</param>
    ''' <returns>The index of the segment of the first matching intersect point. Will return -1, if intersection does not exist.</returns>
    Public Function FindIntersectPoint(polyline As acDb.Polyline, editOnLeft As Boolean,
                                           extendStyle As ExtendOption.Style, linearEntity As acGe.LinearEntity2d,
                                           ByRef reversedRay As acGe.Ray2d, ByRef intersectPoint As acGe.Point2d) As Integer
        Dim intersectPoints As acGe.Point2d() = Nothing
        Dim indexIntersect As Integer = FindIntersectPoints(polyline, editOnLeft, extendStyle, linearEntity, reversedRay, intersectPoints)
        ' No hit yields (0,0). Trim, extend and join treat (0,0) as "no point", so a real hit
        ' at the origin is never applied.
        If indexIntersect < 0 Then
            intersectPoint = New acGe.Point2d()
        Else
            If m_iSSE_Operation <> SSE_Operation.Extend Then
                intersectPoint = intersectPoints(0)
            End If
            ' Mode 3 returns the hit nearest the destination end rather than the first in scan
            ' order.
            If m_iSSE_Operation = SSE_Operation.Extend Then
                intersectPoint = m_intersectPoint
            End If
        End If
        Return indexIntersect
    End Function

    ''' <summary>
    ''' Trim the polyline to the left of the intersect point.
    ''' </summary>
    ''' <param name="polyline">The polyline to be trimmed/edited.</param>
    ''' <param name="intersectSegmentIndex">The index of the segment of the first matching intersect point.</param>
    ''' <param name="intersectPoint">The intersect point.</param>
    Public Sub TrimLeft(polyline As acDb.Polyline, intersectSegmentIndex As Integer,
        intersectPoint As acGe.Point2d)
        ' Null polylines, out-of-range indexes and the (0,0) no-hit point are skipped.
        If Not polyline Is Nothing AndAlso
                (0 <= intersectSegmentIndex) AndAlso (intersectSegmentIndex < polyline.NumberOfVertices) AndAlso
                Not (intersectPoint = New acGe.Point2d()) Then
            '
            ' Remove vertices.
            Dim i, j As Integer
            i = -1
            ' Vertices from index down to 1 are removed, and vertex 0 is kept so it can be
            ' moved. With 6 vertices and index 2, vertices 2 and 1 go, leaving 0,3,4,5, and
            ' vertex 0 becomes the hit on old segment 2–3.
            i = intersectSegmentIndex
            While 1 <= i
                polyline.RemoveVertexAt(i)
                i -= 1
            End While
            '
            ' Find vertex to set.
            j = 0
            ' If the hit already equals the next vertex, vertex 0 is removed instead of being
            ' duplicated. The count check keeps at least 2 vertices.
            If polyline.NumberOfVertices > 2 AndAlso intersectPoint = polyline.GetPoint2dAt(1) Then
                polyline.RemoveVertexAt(j)
                j = -1
            End If
            '
            ' Set point of vertex.
            If 0 <= j Then
                polyline.SetPointAt(j, intersectPoint)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Swap the points at the ends of the polyline.
    ''' </summary>
    ''' <param name="polyline">The polyline to swap the points at the ends.</param>
    Public Sub SwapPoints(polyline As acDb.Polyline)
        ' Reverses vertex order in place by swapping from both ends. With 5 vertices, 0↔4 and
        ' 1↔3 swap and 2 stays. Only positions move; bulges and widths stay at their indices.
        Dim iIndex As Integer = 0
        Dim iEnd As Integer = polyline.NumberOfVertices - 1
        Dim iMid As Integer = polyline.NumberOfVertices \ 2 - 1
        Dim ptTemp As acGe.Point2d
        For i As Integer = iIndex To iMid
            If i <> iEnd - i Then
                ptTemp = polyline.GetPoint2dAt(i)
                polyline.SetPointAt(i, polyline.GetPoint2dAt(iEnd - i))
                polyline.SetPointAt(iEnd - i, ptTemp)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Trim the polyline to the left of the intersect point.
    ''' </summary>
    ''' <param name="polyline">The polyline to be trimmed/edited.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity for cutting the boundary.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    Public Sub TrimLeft(polyline As acDb.Polyline, extendStyle As ExtendOption.Style,
                           linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d)
        Dim ptIntersect As acGe.Point2d
        ptIntersect = New acGe.Point2d()
        Dim iSegIndex As Integer
        ' Always searches from the left end of the polyline.
        iSegIndex = FindIntersectPoint(polyline, True, extendStyle, linearEntity, reversedRay, ptIntersect)
        If 0 <= iSegIndex Then
            TrimLeft(polyline, iSegIndex, ptIntersect)
        End If
    End Sub

    ''' <summary>
    ''' Trim the polyline to the right of the intersect point.
    ''' </summary>
    ''' <param name="polyline">The polyline to be trimmed/edited.</param>
    ''' <param name="intersectSegmentIndex">The index of the segment of the first matching intersect point.</param>
    ''' <param name="intersectPoint">The intersect point.</param>
    Public Sub TrimRight(polyline As acDb.Polyline, intersectSegmentIndex As Integer,
        intersectPoint As acGe.Point2d)
        If Not polyline Is Nothing AndAlso
            (0 <= intersectSegmentIndex) AndAlso (intersectSegmentIndex < polyline.NumberOfVertices) AndAlso
            Not (intersectPoint = New acGe.Point2d()) Then
            '
            ' Remove vertices.
            Dim i, j As Integer
            i = -1
            ' Vertices after index+1 are removed. With 6 vertices and index 2, vertices 5 and
            ' 4 go, leaving 0..3, and vertex 3 becomes the hit on segment 2–3.
            For i = polyline.NumberOfVertices - 1 To intersectSegmentIndex + 2 Step -1
                polyline.RemoveVertexAt(i)
            Next i
            '
            ' Find vertex to set.
            j = polyline.NumberOfVertices - 1
            ' If the hit equals the new second-last vertex, the last vertex is removed instead
            ' of being duplicated. At least 2 vertices stay.
            If polyline.NumberOfVertices > 2 AndAlso intersectPoint = polyline.GetPoint2dAt(polyline.NumberOfVertices - 2) Then
                polyline.RemoveVertexAt(j)
                j = -1
            End If
            '
            ' Set point of vertex.
            If 0 <= j Then
                polyline.SetPointAt(j, intersectPoint)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Trim the polyline to the right of the intersect point.
    ''' </summary>
    ''' <param name="polyline">The polyline to be trimmed/edited.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity for cutting the boundary.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    Public Sub TrimRight(polyline As acDb.Polyline, extendStyle As ExtendOption.Style,
                            linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d)
        Dim ptIntersect As acGe.Point2d
        ptIntersect = New acGe.Point2d()
        Dim iSegIndex As Integer
        ' Always searches from the right end of the polyline.
        iSegIndex = FindIntersectPoint(polyline, False, extendStyle, linearEntity, reversedRay, ptIntersect)
        If 0 <= iSegIndex Then
            TrimRight(polyline, iSegIndex, ptIntersect)
        End If
    End Sub
    ''' <summary>
    ''' Extend the polyline on the left side with the intersect point.
    ''' </summary>
    ''' <param name="polyline">The polyline to be extended.</param>
    ''' <param name="intersectPoint">The intersect point.</param>
    Public Sub ExtendLeft(polyline As acDb.Polyline, intersectPoint As acGe.Point2d)
        If Not polyline Is Nothing AndAlso Not (intersectPoint = New acGe.Point2d()) Then
            Dim ptCurrent As acGe.Point2d
            ptCurrent = polyline.GetPoint2dAt(0)
            ' A hit equal to the current start is not added, so no zero-length segment
            ' appears. New vertices get bulge 0 and width 0.
            If Not intersectPoint = ptCurrent Then
                polyline.AddVertexAt(0, intersectPoint, 0, 0, 0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Extend the polyline on the left side with the intersect point of the target polyline and the linear entity.
    ''' </summary>
    ''' <param name="destinationPolyline">The polyline to be extended.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity as the boundary.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    ''' <param name="targetPolyline">The polyline to be trimmed/edited.</param>
    ''' <returns>The index of the segment of the first matching intersect point of the target polyline.</returns>
    Public Function ExtendLeft(destinationPolyline As acDb.Polyline,
                                  targetPolyline As acDb.Polyline, extendStyle As ExtendOption.Style,
                                  linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d) As Integer
        Dim ptIntersect As acGe.Point2d
        ptIntersect = New acGe.Point2d()
        Dim iSegIndex As Integer
        ' The hit is searched for on the target but added to the destination. The returned
        ' index refers to the target, and is -1 with no hit.
        iSegIndex = FindIntersectPoint(targetPolyline, True, extendStyle, linearEntity, reversedRay, ptIntersect)
        If Not (ptIntersect = New acGe.Point2d()) Then
            ExtendLeft(destinationPolyline, ptIntersect)
        End If
        Return iSegIndex
    End Function

    ''' <summary>
    ''' Join the polyline on the left side with the intersect point of the target polyline and the linear entity.
    ''' </summary>
    ''' <param name="destinationPolyline">The polyline to be joined.</param>
    ''' <param name="extendStyle">The extend style.</param>
    ''' <param name="linearEntity">The linear entity as the boundary.</param>
    ''' <param name="reversedRay">The reversed ray. There is one instance.</param>
    ''' <param name="targetPolyline">The polyline to be trimmed/edited.</param>
    Public Sub JoinLeft(destinationPolyline As acDb.Polyline,
    targetPolyline As acDb.Polyline, extendStyle As ExtendOption.Style,
         linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d)
        Dim ptIntersect As acGe.Point2d
        ptIntersect = New acGe.Point2d()
        Dim iSegIndex As Integer
        ' Searches the destination itself and moves its first vertex to the hit. It then
        ' prepends the target's first vertex, so the destination starts where the target
        ' starts.
        iSegIndex = FindIntersectPoint(destinationPolyline, True, extendStyle, linearEntity, reversedRay, ptIntersect)
        If Not (ptIntersect = New acGe.Point2d()) Then
            destinationPolyline.SetPointAt(0, ptIntersect)
            ExtendLeft(destinationPolyline, targetPolyline.GetPoint2dAt(0))
        End If
    End Sub

    ''' <summary>
    ''' Extends the destination to the hit on the target, then prepends target vertices
    ''' 0..index. With index 2, the destination begins 0, 1, 2, hit, followed by its old
    ''' vertices.
    ''' </summary>
    Public Sub CombineLeft(destinationPolyline As acDb.Polyline,
                                  targetPolyline As acDb.Polyline, extendStyle As ExtendOption.Style,
                                  linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d)
        Dim iIndex As Integer = ExtendLeft(destinationPolyline, targetPolyline, extendStyle, linearEntity, reversedRay)
        If 0 <= iIndex Then
            PrependPoints(destinationPolyline, targetPolyline, 0, iIndex)
        End If
    End Sub

    ''' <summary>
    ''' A hit equal to the current last vertex is not appended.
    ''' </summary>
    Public Sub ExtendRight(polyline As acDb.Polyline, intersectPoint As acGe.Point2d)
        If Not polyline Is Nothing AndAlso Not (intersectPoint = New acGe.Point2d()) Then
            Dim ptCurrent As acGe.Point2d
            ptCurrent = polyline.GetPoint2dAt(polyline.NumberOfVertices - 1)
            If Not intersectPoint = ptCurrent Then
                polyline.AddVertexAt(polyline.NumberOfVertices, intersectPoint, 0, 0, 0)
            End If
        End If
    End Sub

    Public Function ExtendRight(destinationPolyline As acDb.Polyline,
                                   targetPolyline As acDb.Polyline, extendStyle As ExtendOption.Style,
                                   linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d) As Integer
        Dim ptIntersect As acGe.Point2d
        ptIntersect = New acGe.Point2d()
        Dim iSegIndex As Integer
        ' Searches the target from its right end. Returns the target segment index, or -1 with
        ' no hit.
        iSegIndex = FindIntersectPoint(targetPolyline, False, extendStyle, linearEntity, reversedRay, ptIntersect)
        If Not (ptIntersect = New acGe.Point2d()) Then
            ExtendRight(destinationPolyline, ptIntersect)
        End If
        Return iSegIndex
    End Function

    Public Sub JoinRight(destinationPolyline As acDb.Polyline,
    targetPolyline As acDb.Polyline, extendStyle As ExtendOption.Style,
         linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d)
        Dim ptIntersect As acGe.Point2d
        ptIntersect = New acGe.Point2d()
        Dim iIndex As Integer
        ' Moves the destination's last vertex to its own hit, then appends the target's last
        ' vertex.
        iIndex = FindIntersectPoint(destinationPolyline, False, extendStyle, linearEntity, reversedRay, ptIntersect)
        If Not (ptIntersect = New acGe.Point2d()) Then
            destinationPolyline.SetPointAt(destinationPolyline.NumberOfVertices - 1, ptIntersect)
            ExtendRight(destinationPolyline, targetPolyline.GetPoint2dAt(targetPolyline.NumberOfVertices - 1))
        End If

    End Sub

    Public Sub CombineRight(destinationPolyline As acDb.Polyline,
                                   targetPolyline As acDb.Polyline, extendStyle As ExtendOption.Style,
                                   linearEntity As acGe.LinearEntity2d, ByRef reversedRay As acGe.Ray2d)
        ' Appends the target vertices after the hit segment. With 5 target vertices and index
        ' 2, it appends vertices 3 and 4.
        Dim iIndex As Integer = ExtendRight(destinationPolyline, targetPolyline, extendStyle, linearEntity, reversedRay)
        If 0 <= iIndex Then
            AppendPoints(destinationPolyline, targetPolyline, iIndex + 1, targetPolyline.NumberOfVertices - 1)
        End If
    End Sub
    ''' <summary>
    ''' to allow combine right and left to work with polyline border points should be added at beginning.
    ''' </summary>
    ''' <param name="polyline"></param>
    ''' <param name="point"></param>
    ''' <remarks></remarks>
    Public Sub PrependPoint(polyline As acDb.[Polyline], point As acGe.Point2d)
        ' An empty polyline takes the point without comparison. A point equal to the current
        ' first vertex is skipped.
        If Not polyline.NumberOfVertices <= 0 Then
            Dim ptCurrent As acGe.Point2d = polyline.GetPoint2dAt(0)
            If point = ptCurrent Then
                Return
            End If
        End If
        polyline.AddVertexAt(0, point, 0, 0, 0)
    End Sub
    ' alternative start at beginning at index 0
    Public Sub PrependPoints(destinationPolyline As acDb.Polyline,
    sourcePolyline As acDb.Polyline, startPointIndex As Integer, endPointIndex As Integer)
        Dim pt As acGe.Point2d
        ' Walking from endPointIndex down keeps the source order at the front of the
        ' destination.
        For iIndex As Integer = endPointIndex To startPointIndex Step -1
            pt = sourcePolyline.GetPoint2dAt(iIndex)
            PrependPoint(destinationPolyline, pt)
        Next iIndex
    End Sub
    ''' <summary>
    ''' to allow combine right and left to work with polyline border points should be added at end.
    ''' </summary>
    ''' <param name="polyline"></param>
    ''' <param name="point"></param>
    ''' <remarks></remarks>
    Public Sub AppendPoint(polyline As acDb.[Polyline], point As acGe.Point2d)
        If Not polyline.NumberOfVertices <= 0 Then
            Dim ptCurrent As acGe.Point2d = polyline.GetPoint2dAt(polyline.NumberOfVertices - 1)
            If point = ptCurrent Then
                Return
            End If
        End If
        polyline.AddVertexAt(polyline.NumberOfVertices, point, 0, 0, 0)
    End Sub
    Public Sub AppendPoints(destinationPolyline As acDb.Polyline, sourcePolyline As acDb.Polyline, startPointIndex As Integer, endPointIndex As Integer)
        Dim pt As acGe.Point2d
        ' Points are appended in source order, and AppendPoint skips consecutive duplicates.
        For iIndex As Integer = startPointIndex To endPointIndex
            pt = sourcePolyline.GetPoint2dAt(iIndex)
            AppendPoint(destinationPolyline, pt)
        Next iIndex
    End Sub
#End Region
    '
    ' test int bulge direction whether counterclock wise CCW or clockwise CW, Pline defaults to CCW, negative value (or false) indicates CW
    '
    Public Function IsArcCW(pt1 As acGe.Point3d, pt2 As acGe.Point3d, pt3 As acGe.Point3d) As Boolean
        ' The sum of (x2 - x1)(y2 + y1) over pt1, midpoint, pt2, pt3 is positive for clockwise
        ' order with Y up. The midpoint lies on pt1–pt2 and adds no area. For example, (0,0),
        ' (1,0), (0,1) sums to -1, which is counter-clockwise and returns False. Collinear
        ' points sum to 0 and return True.
        Dim bRetVal As Boolean = False
        Dim term1, term2, term3, term4, signedAreaSum As Double
        Dim ptMP As acGe.Point3d = GetLineMidPoint(pt1, pt2)
        signedAreaSum = 0
        term1 = ((ptMP.X - pt1.X) * (ptMP.Y + pt1.Y))
        term2 = ((pt2.X - ptMP.X) * (pt2.Y + ptMP.Y))
        term3 = ((pt3.X - pt2.X) * (pt3.Y + pt2.Y))
        term4 = ((pt1.X - pt3.X) * (pt1.Y + pt3.Y))
        signedAreaSum = term1 + term2 + term3 + term4
        If signedAreaSum < 0 Then
            bRetVal = False
        Else
            bRetVal = True
        End If
        Return bRetVal
    End Function
    '
    ' get line midpoint
    '
    Public Function GetLineMidPoint(ptFrom As acGe.Point3d, ptTo As acGe.Point3d) As acGe.Point3d
        Dim resX, resY As Double
        ' Z is always 0, whatever the Z of the inputs.
        resX = (ptFrom.X + ptTo.X) / 2.0
        resY = (ptFrom.Y + ptTo.Y) / 2.0
        Dim ptMP As New acGe.Point3d(resX, resY, 0.0)
        Return ptMP
    End Function
    '
    ' Calculate the bulge from the given arc.
    '
    Function BulgeFromArc(arc As acDb.Arc, bCW As Boolean) As Double
        Dim dRetBulge As Double = 0.0

        If arc IsNot Nothing Then
            Dim startAngle As Double = 0.0
            ' An arc crossing angle 0 has StartAngle above EndAngle, and subtracting 2π
            ' (8·atan 1) makes the sweep positive. For example, start 3π/2 and end π/2 give a
            ' sweep of π and a bulge of tan(π/4) = 1, a half circle.
            If arc.StartAngle > arc.EndAngle Then
                startAngle = arc.StartAngle - 8 * Math.Atan(1)
            Else
                startAngle = arc.StartAngle
            End If
            ' The bulge is tan(sweep/4).
            dRetBulge = Math.Tan((arc.EndAngle - startAngle) / 4.0)

            ' A negative bulge marks clockwise. A Nothing arc gives 0.
            If bCW Then
                dRetBulge = -dRetBulge
            End If
        End If
        Return dRetBulge
    End Function
    ''' <summary>
    ''' Finds where polyline1 crosses polyline2. The crossings are listed in order from polyline1's
    ''' left end (fromLeft) or right end, each with the index of polyline1's segment it lies on;
    ''' firstOnly keeps only the nearest one, which IntersectPoint is set to. Returns the distance
    ''' along polyline1 from that end to the nearest crossing, 0 when there is none.
    ''' </summary>
    Public Function FindIntersectPoints(polyline1 As acDb.Polyline, polyline2 As acDb.Polyline, fromLeft As Boolean, firstOnly As Boolean,
                                        ByRef segmentIndexes As ArrayList, ByRef intersectPoints As acGe.Point2dCollection) As Double
        segmentIndexes.Clear()
        intersectPoints.Clear()
        Dim hits As New List(Of Tuple(Of Double, Integer, acGe.Point2d))
        Dim along As Double = 0.0
        For i As Integer = 0 To polyline1.NumberOfVertices - 2
            Dim segment1 As acGe.LineSegment2d = polyline1.GetLineSegment2dAt(i)
            For j As Integer = 0 To polyline2.NumberOfVertices - 2
                Dim points As acGe.Point2d() = segment1.IntersectWith(polyline2.GetLineSegment2dAt(j))
                If points IsNot Nothing Then
                    For Each p As acGe.Point2d In points
                        Dim d As Double = along + segment1.StartPoint.GetDistanceTo(p)
                        If Not hits.Exists(Function(h) Math.Abs(h.Item1 - d) < 0.000001) Then hits.Add(Tuple.Create(d, i, p))
                    Next
                End If
            Next
            along += segment1.Length
        Next
        Dim ordered = If(fromLeft, hits.OrderBy(Function(h) h.Item1), hits.OrderByDescending(Function(h) h.Item1)).ToList()
        If firstOnly AndAlso ordered.Count > 1 Then ordered.RemoveRange(1, ordered.Count - 1)
        For Each h In ordered
            segmentIndexes.Add(h.Item2)
            intersectPoints.Add(h.Item3)
        Next
        If ordered.Count = 0 Then Return 0.0
        m_intersectPoint = ordered(0).Item3
        Return If(fromLeft, ordered(0).Item1, along - ordered(0).Item1)
    End Function
End Module
