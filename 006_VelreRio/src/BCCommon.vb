Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices

''' <summary>The corridor modes under their older names: legacy is layout, width-and-slope is design.</summary>
Public Enum eCorridorMode
    kLegacyMode = CorridorMode.Layout
    kWidthAndSlopeMode = CorridorMode.Design
End Enum

''' <summary>The corridor error codes under the older names BCSidewalk uses.</summary>
Public Enum eCorridorError
    NoError = CorridorError.NoError
    BadWidth = CorridorError.BadWidth
    BadDepth = CorridorError.BadDepth
    BadTargetValue = CorridorError.BadTargetValue
    NullTargetValue = CorridorError.NullTargetValue
End Enum

''' <summary>
''' What the BC pavement subassemblies share: the layer, material and point codes, the subgrade
''' crossfall, the granular side slope under a shoulder, line intersection and the curb gravel
''' positions BCCurb leaves for BCSidewalk.
''' </summary>
Public Module BCCommon

    ''' <summary>Layers and surfaces; 1 to 6 are the pavement layers from the top and the datum.</summary>
    Public Enum bcSurfaceType
        kNone = 0
        kPave1 = 1
        kPave2 = 2
        kGran1 = 3
        kGran2 = 4
        kGran3 = 5
        kDatum = 6
        kTop = 7
        kSubgrade = 8
        kGranSA = 9
        kGranSB = 10
        kCurb = 11
        kMilling = 12
        kOverlay = 13
    End Enum

    ''' <summary>
    ''' What a code names: the point codes by number (0 is no code; 1 to 8 the offset points, then
    ''' the named points, 22 to 25 the curb points), the link code of a surface and the shape code
    ''' of a material.
    ''' </summary>
    Public Enum bcCodesType
        kOff1 = 1
        kOff2 = 2
        kOff3 = 3
        kOff4 = 4
        kOff5 = 5
        kOff6 = 6
        kOff7 = 7
        kOff8 = 8
        kPBC = 9
        kPCZ = 10
        kPD1 = 11
        kPD2 = 12
        kPD3 = 13
        kPSS = 14
        kPTC = 15
        kPTF = 16
        kPTO = 17
        kPTS = 18
        kGutter = 22
        kCurbFace = 23
        kCurbBack = 24
        kBedding = 25
        kSurface = 30
        kMaterial = 31
    End Enum

    Public Enum bcFlipType
        kNone = 0
        kInside = 1
        kOutside = 2
    End Enum

    ''' <summary>Which of the two lines Intersect may extend past its end points.</summary>
    Public Enum ExtensionType
        kBoth = 0
        kFirst = 1
        kSecond = 2
    End Enum

    ''' <summary>How the subgrade crossfall is found (the SubgradeSuperelevation parameter).</summary>
    Public Enum bcSubgradeSuperType
        ''' <summary>Parallel to the lane.</summary>
        kLaneSlope = 0
        ''' <summary>The subgrade default slope.</summary>
        kDefaultSlope = 1
        ''' <summary>The alignment's superelevation, segment chosen by SubgradeUseSuperelevation.</summary>
        kAlignment = 2
        ''' <summary>Parallel to the lane but at least as steep as the subgrade default slope.</summary>
        kMinimum = 3
    End Enum

    ''' <summary>Where BCCurb left its curb gravel on one side (1 is the curb, 2 the outer gravel edge).</summary>
    Public Structure CurbGravelPosition
        Public Offset1 As Double
        Public Offset2 As Double
        Public Elevation1 As Double
        Public Elevation2 As Double
        Public Elevation3 As Double
        Public Elevation4 As Double
        Public Elevation5 As Double
        Public ShoulderCrossfall As Double
        Public SubgradeCrossfall As Double
    End Structure

    ''' <summary>
    ''' Per side (0 right, 1 left). Offset1 and Elevation1 of 9.99 mean "no curb coordinates": the
    ''' start value, and what BCCurb writes in layout mode with the rest relative to the curb.
    ''' </summary>
    Public CurbGravelsPosition() As CurbGravelPosition = NewCurbGravelsPosition()

    Private Function NewCurbGravelsPosition() As CurbGravelPosition()
        Dim positions(1) As CurbGravelPosition
        For i As Integer = 0 To 1
            positions(i).Offset1 = 9.99
            positions(i).Elevation1 = 9.99
        Next
        Return positions
    End Function

    Private SurfaceNames As Dictionary(Of Integer, String)
    Private PointNames As Dictionary(Of Integer, String)

    ''' <summary>Sets the default names the codes are made of.</summary>
    Public Sub SetBCLaneCodes()
        SurfaceNames = New Dictionary(Of Integer, String) From {
            {bcSurfaceType.kPave1, "Pave1"}, {bcSurfaceType.kPave2, "Pave2"}, {bcSurfaceType.kGran1, "Gran1"},
            {bcSurfaceType.kGran2, "Gran2"}, {bcSurfaceType.kGran3, "Gran3"}, {bcSurfaceType.kDatum, "Datum"},
            {bcSurfaceType.kTop, "Top"}, {bcSurfaceType.kSubgrade, "Subgrade"}, {bcSurfaceType.kGranSA, "GranSA"},
            {bcSurfaceType.kGranSB, "GranSB"}, {bcSurfaceType.kCurb, "Curb"}, {bcSurfaceType.kMilling, "Milling"},
            {bcSurfaceType.kOverlay, "Overlay"}, {50, "Top"}}
        PointNames = New Dictionary(Of Integer, String)
        For i As Integer = 1 To 8
            PointNames.Add(i, "Off" & i)
        Next
        For Each code As bcCodesType In {bcCodesType.kPBC, bcCodesType.kPCZ, bcCodesType.kPD1, bcCodesType.kPD2, bcCodesType.kPD3,
                                         bcCodesType.kPSS, bcCodesType.kPTC, bcCodesType.kPTF, bcCodesType.kPTO, bcCodesType.kPTS}
            PointNames.Add(code, code.ToString.Substring(1))
        Next
        PointNames.Add(bcCodesType.kGutter, "Gutter")
        PointNames.Add(bcCodesType.kCurbFace, "CurbFace")
        PointNames.Add(bcCodesType.kCurbBack, "CurbBack")
        PointNames.Add(bcCodesType.kBedding, "Bedding")
    End Sub

    ''' <summary>
    ''' The code for a surface: its link code ("Gran1"), its material ("Gran1", none for Top, Datum
    ''' and Subgrade) or a point code, point name and surface joined by "_" ("PSS_Top"). Code 0, an
    ''' unknown number or an unknown surface give "".
    ''' </summary>
    Public Function GetBCLaneCodes(surface As bcSurfaceType, codeType As bcCodesType) As String
        If SurfaceNames Is Nothing Then SetBCLaneCodes()
        Dim surfaceName As String = Nothing
        If Not SurfaceNames.TryGetValue(CInt(surface), surfaceName) Then Return ""
        Select Case codeType
            Case bcCodesType.kSurface
                Return surfaceName
            Case bcCodesType.kMaterial
                Return If(surface = bcSurfaceType.kTop OrElse surface = bcSurfaceType.kDatum OrElse surface = bcSurfaceType.kSubgrade OrElse CInt(surface) = 50, "", surfaceName)
        End Select
        Dim pointName As String = Nothing
        If Not PointNames.TryGetValue(CInt(codeType), pointName) Then Return ""
        Return pointName & "_" & surfaceName
    End Function

    ''' <summary>
    ''' The subgrade crossfall for the chosen type (see bcSubgradeSuperType). For the alignment type,
    ''' useSuper 1 to 8 picks the superelevation segment as UseSuperelevation does and 0 keeps the
    ''' lane slope; when the alignment gives none, a warning is recorded and the type falls back to
    ''' kMinimum, which the caller reads back.
    ''' </summary>
    Public Function GetSubgradeSuper(ByRef superType As bcSubgradeSuperType, useSuper As Long, laneSlope As Double,
                                     subgradeDefaultSlope As Double, defaultSlope As Double, alignment As Alignment,
                                     station As Double, corridorState As CorridorState, tm As TransactionManager,
                                     source As String) As Double
        Select Case superType
            Case bcSubgradeSuperType.kLaneSlope
                Return laneSlope
            Case bcSubgradeSuperType.kDefaultSlope
                Return subgradeDefaultSlope
            Case bcSubgradeSuperType.kAlignment
                If useSuper = 0 Then Return laneSlope
                Dim segments() As SuperelevationCrossSegmentType = {
                    SuperelevationCrossSegmentType.LeftOutLane, SuperelevationCrossSegmentType.LeftOutShoulder,
                    SuperelevationCrossSegmentType.RightOutShoulder, SuperelevationCrossSegmentType.RightOutLane,
                    SuperelevationCrossSegmentType.LeftInLane, SuperelevationCrossSegmentType.LeftInShoulder,
                    SuperelevationCrossSegmentType.RightInShoulder, SuperelevationCrossSegmentType.RightInLane}
                Try
                    Return alignment.GetCrossSlopeAtStation(station, segments(CInt(useSuper) - 1), True)
                Catch
                    Utilities.RecordWarning(corridorState, CorridorError.ParameterIgnored, "Subgrade superelevation not found, minimum subgrade slope used", source)
                    superType = bcSubgradeSuperType.kMinimum
                End Try
        End Select
        ' kMinimum, and any other value: the lane slope, steepened to the default subgrade slope.
        Dim sign As Double = Math.Sign(If(laneSlope <> 0.0, laneSlope, defaultSlope))
        If sign = 0 Then sign = Math.Sign(subgradeDefaultSlope)
        If Math.Abs(laneSlope) < Math.Abs(subgradeDefaultSlope) Then Return sign * Math.Abs(subgradeDefaultSlope)
        Return laneSlope
    End Function

    ''' <summary>
    ''' The granular side slope beyond a shoulder edge, relative to that edge (point 1 at 0,0): the
    ''' bottoms of Gran1, Gran2 and Gran3 run from the edge (points 2, 4, 6 at depths g1, g1+g2,
    ''' g1+g2+g3) at the lane slope, except that the lowest bottom with depth runs at the subgrade
    ''' slope; the face falls from point 1 at gran12S to points 3 (Gran1 bottom) and 5 (Gran2 bottom),
    ''' then at gran3S to point 7 (Gran3 bottom). sideMult (+1 right, -1 left) sets the direction.
    ''' A face that never meets its bottom drops vertically. With vertCut above 0 an outer point
    ''' beyond vertCut is pulled back to vertCut on its bottom. The slopes come with their direction
    ''' already applied by the caller; slopeDirFlip changes nothing here.
    ''' </summary>
    Public Sub SideSlopeCalc(ByRef offs() As Double, ByRef elevs() As Double, g1 As Double, g2 As Double, g3 As Double,
                             vertCut As Double, sideMult As Double, laneSlope As Double, gran12S As Double,
                             gran3S As Double, subgradeSlope As Double, slopeDirFlip As Boolean)
        Dim s1 As Double = If(g2 + g3 > 0, laneSlope, subgradeSlope)
        Dim s2 As Double = If(g3 > 0, laneSlope, subgradeSlope)
        Dim d1 As Double = g1, d2 As Double = g1 + g2, d3 As Double = g1 + g2 + g3
        ' Distances out from the edge where the faces meet the bottoms.
        Dim u3 As Double = MeetBottom(0.0, 0.0, gran12S, d1, s1)
        Dim u5 As Double = MeetBottom(0.0, 0.0, gran12S, d2, s2)
        Dim y5 As Double = -d2 + s2 * u5
        Dim u7 As Double = MeetBottom(u5, y5, gran3S, d3, subgradeSlope)
        If vertCut > 0 Then
            u3 = Math.Min(u3, vertCut) : u5 = Math.Min(u5, vertCut) : u7 = Math.Min(u7, vertCut)
        End If
        offs(1) = 0.0 : elevs(1) = 0.0
        offs(2) = 0.0 : elevs(2) = -d1
        offs(3) = sideMult * u3 : elevs(3) = -d1 + s1 * u3
        offs(4) = 0.0 : elevs(4) = -d2
        offs(5) = sideMult * u5 : elevs(5) = -d2 + s2 * u5
        offs(6) = 0.0 : elevs(6) = -d3
        offs(7) = sideMult * u7 : elevs(7) = -d3 + subgradeSlope * u7
    End Sub

    ''' <summary>Outward distance where a face from (u0, y0) falling at faceSlope meets the bottom y = -depth + bottomSlope * u.</summary>
    Private Function MeetBottom(u0 As Double, y0 As Double, faceSlope As Double, depth As Double, bottomSlope As Double) As Double
        Dim denominator As Double = faceSlope + bottomSlope
        If denominator <= 0.000000001 Then Return u0
        Return Math.Max(u0, (y0 + faceSlope * u0 + depth) / denominator)
    End Function

    ''' <summary>
    ''' Draws the side slope SideSlopeCalc worked out: points 1 to 7 (a point on top of an earlier
    ''' one is hidden), for each layer with depth its face link (Top), its bottom link (the next
    ''' layer's surface, or Subgrade and Datum for the lowest) and its edge link at the origin, and
    ''' its shape (the layer's material): links 1, 2, 7 and shape 1 for Gran1, links 3, 4, 8 and
    ''' shape 2 for Gran2, links 5, 6, 9 and shape 3 for Gran3. Toggles 1 to 6 ("Y") label points 1
    ''' to 6 with their offset codes, toggle 7 labels the subgrade shoulder (PSS) - point 7, or 5 or
    ''' 3 when the layers below have no depth. With landXmlWarn a layer under 0.001 deep is left
    ''' out like one of no depth, since such slivers upset LandXML exports. True when the slope ends
    ''' at the PSS clear of a vertical cut, so daylighting can go on from there.
    ''' </summary>
    Public Function SideSlopeDraw(points As PointCollection, links As LinkCollection, shapes As ShapeCollection,
                                  ByRef Point() As Point, ByRef Link() As Link, ByRef Shape() As Shape,
                                  offs() As Double, elevs() As Double, g1 As Double, g2 As Double, g3 As Double,
                                  landXmlWarn As Boolean, vertCut As Double, toggles As String) As Boolean
        toggles = If(toggles, "").PadRight(7, "N"c)
        Dim pointSurface() As bcSurfaceType = {bcSurfaceType.kNone, bcSurfaceType.kGran1, bcSurfaceType.kGran2, bcSurfaceType.kGran2,
                                               bcSurfaceType.kGran3, bcSurfaceType.kGran3, bcSurfaceType.kSubgrade, bcSurfaceType.kSubgrade}
        For i As Integer = 1 To 7
            Dim code As String = If(i < 7 AndAlso toggles.Substring(i - 1, 1).ToUpper = "Y", GetBCLaneCodes(pointSurface(i), CType(i, bcCodesType)), "")
            Point(i) = points.Add(offs(i), elevs(i), code)
            For j As Integer = 1 To i - 1
                If SamePoint(offs(i), elevs(i), offs(j), elevs(j)) Then Point(i).IsHidden = True : Exit For
            Next
        Next
        Dim pss As Integer = If(g3 + g2 = 0, 3, If(g3 = 0, 5, 7))
        If toggles.Substring(6, 1).ToUpper = "Y" Then Point(pss).Codes.Add(GetBCLaneCodes(bcSurfaceType.kTop, bcCodesType.kPSS))

        Dim minDepth As Double = If(landXmlWarn, 0.001, 0.0)
        Dim depths() As Double = {g1, g2, g3}
        Dim layers() As bcSurfaceType = {bcSurfaceType.kGran1, bcSurfaceType.kGran2, bcSurfaceType.kGran3}
        Dim lowest As Integer = -1
        For k As Integer = 0 To 2
            If depths(k) > minDepth Then lowest = k
        Next
        Dim twoPoints(1) As Point
        For k As Integer = 0 To 2
            If depths(k) <= minDepth Then Continue For
            Dim top As Integer = 2 * k + 1, bottom As Integer = 2 * k + 2, outer As Integer = 2 * k + 3
            ' The face runs from the outer point of the last layer above that has depth.
            Dim faceStart As Integer = 1
            For m As Integer = k - 1 To 0 Step -1
                If depths(m) > minDepth Then faceStart = 2 * m + 3 : Exit For
            Next
            twoPoints(0) = Point(faceStart) : twoPoints(1) = Point(outer)
            Link(2 * k + 1) = links.Add(twoPoints, GetBCLaneCodes(bcSurfaceType.kTop, bcCodesType.kSurface))
            twoPoints(0) = Point(bottom) : twoPoints(1) = Point(outer)
            If k = lowest Then
                Link(2 * k + 2) = links.Add(twoPoints, GetBCLaneCodes(bcSurfaceType.kSubgrade, bcCodesType.kSurface))
                Link(2 * k + 2).Codes.Add(GetBCLaneCodes(bcSurfaceType.kDatum, bcCodesType.kSurface))
            Else
                Dim below As Integer = k + 1
                While depths(below) <= minDepth
                    below += 1
                End While
                Link(2 * k + 2) = links.Add(twoPoints, GetBCLaneCodes(layers(below), bcCodesType.kSurface))
            End If
            twoPoints(0) = Point(If(faceStart = 1, 1, 2 * (faceStart \ 2))) : twoPoints(1) = Point(bottom)
            Link(7 + k) = links.Add(twoPoints, "")
            Dim shapeLinks As New List(Of Link) From {Link(2 * k + 1), Link(2 * k + 2), Link(7 + k)}
            If faceStart > 1 Then shapeLinks.Add(Link(faceStart - 1))
            Shape(k + 1) = shapes.Add(shapeLinks.ToArray(), GetBCLaneCodes(layers(k), bcCodesType.kMaterial))
        Next
        Return Not (vertCut > 0 AndAlso Math.Abs(offs(pss)) >= vertCut - 0.0001)
    End Function

    ''' <summary>
    ''' Where the line through points 1 and 2 meets the line through points 3 and 4. kBoth extends
    ''' both lines without end; kFirst extends only the first, so the meeting point must lie on the
    ''' second segment; kSecond the other way round. False for parallel lines or a meeting point
    ''' off the segment that may not be extended; xi and yi are then left unchanged.
    ''' </summary>
    Public Function Intersect(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double,
                              x4 As Double, y4 As Double, ByRef xi As Double, ByRef yi As Double, extension As ExtensionType) As Boolean
        Dim dx1 As Double = x2 - x1, dy1 As Double = y2 - y1, dx2 As Double = x4 - x3, dy2 As Double = y4 - y3
        Dim denominator As Double = dx1 * dy2 - dy1 * dx2
        If Math.Abs(denominator) < 0.000000000001 Then Return False
        Dim t As Double = ((x3 - x1) * dy2 - (y3 - y1) * dx2) / denominator
        Dim u As Double = ((x3 - x1) * dy1 - (y3 - y1) * dx1) / denominator
        Const eps As Double = 0.000000001
        If extension = ExtensionType.kFirst AndAlso (u < -eps OrElse u > 1 + eps) Then Return False
        If extension = ExtensionType.kSecond AndAlso (t < -eps OrElse t > 1 + eps) Then Return False
        xi = x1 + t * dx1
        yi = y1 + t * dy1
        Return True
    End Function

    Public Function DistanceBetween(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
    End Function

    ''' <summary>Two points closer than 0.0001 are the same.</summary>
    Public Function SamePoint(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
        Return DistanceBetween(x1, y1, x2, y2) < 0.0001
    End Function

    Public Sub SwapInteger(ByRef a As Integer, ByRef b As Integer)
        Dim t As Integer = a : a = b : b = t
    End Sub

    Public Sub SwapLong(ByRef a As Long, ByRef b As Long)
        Dim t As Long = a : a = b : b = t
    End Sub

    ''' <summary>The largest value of an enumeration.</summary>
    Public Function EnumMax(enumType As Type) As Integer
        Return [Enum].GetValues(enumType).Cast(Of Object)().Max(Function(v) Convert.ToInt32(v))
    End Function

    ''' <summary>
    ''' With USERS1 holding "TOP" the Top and Datum surfaces are kept apart: a link coded both Top
    ''' and Datum keeps only Top.
    ''' </summary>
    Public Sub MakeTopDatumLinksUnique(links As LinkCollection)
        Dim topCode As String = GetBCLaneCodes(bcSurfaceType.kTop, bcCodesType.kSurface)
        Dim datumCode As String = GetBCLaneCodes(bcSurfaceType.kDatum, bcCodesType.kSurface)
        For Each link As Link In links
            If link.Codes.Contains(topCode) AndAlso link.Codes.Contains(datumCode) Then link.Codes.Remove(datumCode)
        Next
    End Sub

End Module
