' Builds a barrier or curb cross-section as a Civil 3D corridor subassembly. The Get*Implement
' overrides register two targets and the input parameters. DrawImplement reads those inputs and
' resolves the offset, elevation and slope from targets or superelevation. GetBarrierPoints then
' turns a comma-separated outline into offset/elevation pairs, rotated and shifted, with
' PointRotate doing the rotation. DrawImplement finally adds the points, links and one closed
' shape to the corridor state.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Public Class BCBarrier
    Inherits SATemplate

    ''' <summary>
    ''' Filled from corridorState at each DrawImplement call, just before points, links and the
    ''' shape are added.
    ''' </summary>
    Dim oCorridorPoints As PointCollection
    Dim oCorridorLinks As LinkCollection
    Dim oCorridorShapes As ShapeCollection

    Private Const SASName As String = "BCBarrier"

    ''' <summary>
    ''' Defaults registered in GetInputParametersImplement and used again by GetParameter when a
    ''' value cannot be read.
    ''' </summary>
    Private Const SideDefault = 0
    Private Const BarrierTypeDefault = 6
    Private Const BarrierInsertionTypeDefault = 0
    Private Const DefaultSlopeDefault As Double = -0.02
    Private Const UseSuperelevationDefault = 0
    Private Const SlopeDirectionDefault = 0
    Private Const PositionOffsetDefault = 0.0
    ''' <summary>
    ''' A valid outline: the x steps (-150+100+50+50+100-150) and the y steps (0+100+0+0-100+0) each
    ''' sum to zero, so the outline closes on its start.
    ''' </summary>
    Private Const CustomBarrierValuesDefault = "-150,0,100,100,50,0,50,0,100,-100,-150,0"
    Private Const PointCodesDefault = "None"
    Private Const VisiblePointsDefault = "None"
    Private Const HidePointsDefault = 0

    ''' <summary>
    ''' Registers the two targets that DrawImplement reads in Design mode by the same names,
    ''' "Barrier Offset" and "Barrier Elevation".
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim oParam As ParamLong
        With corridorState.ParamsLong
            oParam = .Add("Barrier Offset", ParamLogicalNameType.OffsetTarget)
            oParam.DisplayName = "Barrier Offset"
            oParam = .Add("Barrier Elevation", ParamLogicalNameType.ElevationTarget)
            oParam.DisplayName = "Barrier Elevation"
        End With
    End Sub
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("BarrierType", BarrierTypeDefault)
            .Add("BarrierInsertionType", BarrierInsertionTypeDefault)
        End With
        With corridorState.ParamsDouble
            .Add("DefaultSlope", DefaultSlopeDefault)
        End With
        With corridorState.ParamsLong
            .Add("UseSuperelevation", UseSuperelevationDefault)
            .Add("SlopeDirection", SlopeDirectionDefault)
        End With
        With corridorState.ParamsDouble
            .Add("PositionOffset", PositionOffsetDefault)
        End With
        With corridorState.ParamsString
            .Add("CustomBarrierValues", CustomBarrierValuesDefault)
            .Add("PointCodes", PointCodesDefault)
            .Add("VisiblePoints", VisiblePointsDefault)
        End With
        With corridorState.ParamsLong
            .Add("HidePoints", HidePointsDefault)
        End With
    End Sub
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
    End Sub

    ''' <summary>
    ''' Adds a read-only double named "o" plus the name with spaces removed, so "Barrier Slope"
    ''' becomes "oBarrierSlope" with Slope type info. "Crossfall" is tested first, so a name
    ''' containing both words gets Crossfall.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection,
                                   ByRef Name As String, ByRef Value As Double,
                                   ByRef DisplayOrder As Integer)

        Dim oParam As ParamDouble = Nothing

        oParam = oParamsDouble.Add("o" + Name.Replace(" ", ""), Value)

        If Not oParam Is Nothing Then
            oParam.DisplayName = Name
            oParam.Access = ParamAccessType.ReadOnly
            If Name.Contains("Crossfall") Then
                oParam.TypeInfo = TypeInfoDouble.Crossfall
            ElseIf Name.Contains("Slope") Then
                oParam.TypeInfo = TypeInfoDouble.Slope
            Else
                oParam.TypeInfo = TypeInfoDouble.None
            End If
            oParam.DisplayOrder = DisplayOrder
        End If
    End Sub

    ''' <summary>
    ''' Late-bound lookup on any parameter collection. Any exception, such as a name absent from an
    ''' older subassembly, falls back to the default, and the Object result is converted implicitly
    ''' by the caller.
    ''' </summary>
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object) As Object
        Dim vValue As Object = vDefault
        Try
            vValue = oParams.Value(sParamID)
        Catch
            vValue = vDefault
        End Try
        Return vValue
    End Function

    Protected Overrides Sub DrawImplement(corridorState As CorridorState)
        Dim tm As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        Dim oTarget As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim oTargetOffset As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString

        Dim Version As String = Utilities.GetVersion(corridorState)

        Dim Side As Long = GetParameter(oParamsLong, "Side", SideDefault)
        Dim BarrierType As Long = GetParameter(oParamsLong, "BarrierType", BarrierTypeDefault)
        Dim BarrierInsertionType As Long = GetParameter(oParamsLong, "BarrierInsertionType", BarrierInsertionTypeDefault)
        Dim DefaultSlope As Double = GetParameter(oParamsDouble, "DefaultSlope", DefaultSlopeDefault)
        Dim UseSuperelevation As Long = GetParameter(oParamsLong, "UseSuperelevation", UseSuperelevationDefault)
        Dim SlopeDirection As Long = GetParameter(oParamsLong, "SlopeDirection", SlopeDirectionDefault)
        Dim PositionOffset As Double = GetParameter(oParamsDouble, "PositionOffset", PositionOffsetDefault)
        Dim CustomBarrierValues As String = GetParameter(oParamsString, "CustomBarrierValues", CustomBarrierValuesDefault)
        Dim PointCodes As String = GetParameter(oParamsString, "PointCodes", PointCodesDefault)
        Dim VisiblePoints As String
        Dim HidePoints As Long
        ' Val reads the leading number of the version string. Only versions above 1.01 read the
        ' point-visibility inputs; older ones keep every point visible.
        If Val(Version) > 1.01 Then
            VisiblePoints = GetParameter(oParamsString, "VisiblePoints", VisiblePointsDefault)
            HidePoints = GetParameter(oParamsLong, "HidePoints", HidePointsDefault)
        Else
            VisiblePoints = "None"
            HidePoints = 0
        End If

        PointCodes = PointCodes.Replace(" ", "")
        If PointCodes.Length = 0 Then PointCodes = "None"
        ' BarrierType 0 draws nothing at all, without a warning.
        If BarrierType = 0 Then Exit Sub

        Dim BarrierHorizontalFlip As Double = 1
        ' Side 1 mirrors the outline horizontally, and SlopeDirection 1 (below) negates the final
        ' slope.
        If Side = 1 Then BarrierHorizontalFlip = -1

        Dim BarrierVerticalFlip As Double = 1
        If SlopeDirection.Equals(1) Then BarrierVerticalFlip = -1

        Dim oAlignment As Alignment = Nothing
        Dim AlignmentID As ObjectId
        Dim OriginPoint As New PointInMem
        Dim LateralOffset As Double = 0
        Dim VerticalOffset As Double = 0
        Utilities.GetAlignmentAndOrigin(corridorState, AlignmentID, OriginPoint)
        Dim Slope As Double = DefaultSlope
        ' Outside Design mode both offsets stay 0 and Slope stays DefaultSlope.
        If corridorState.Mode = CorridorMode.Design Then

            Dim oOffsetTarget As WidthOffsetTarget
            Dim dAlignmentLateralOffset, dAlignmentLongitudinalOffset, dAlignmentSkew As Double
            ' A missing target throws and is swallowed, leaving LateralOffset 0. A target that
            ' exists but cannot be resolved records a warning instead.
            Try
                oOffsetTarget = Nothing
                oOffsetTarget = oTargetOffset.Value("Barrier Offset")
                If Utilities.CalcAlignmentOffsetToThisAlignment _
                    (AlignmentID, OriginPoint.Station, oOffsetTarget,
                     Utilities.GetSide(Side), dAlignmentLateralOffset,
                     dAlignmentLongitudinalOffset, dAlignmentSkew) Then

                    ' The target's offset is measured from this alignment, so subtracting the
                    ' origin offset makes it relative to the subassembly origin.
                    LateralOffset = dAlignmentLateralOffset - OriginPoint.Offset
                Else
                    Utilities.RecordWarning(corridorState, CorridorError.PointNotValid, "Barrier Offset", SASName)
                End If
            Catch
            End Try

            Dim oElevationTarget As SlopeElevationTarget
            Dim TargetElevation As Double
            Try
                oElevationTarget = oTarget.Value("Barrier Elevation")
                Try
                    TargetElevation = oElevationTarget.GetElevation _
                        (AlignmentID, OriginPoint.Station, Utilities.GetSide(Side))
                    ' Relative to the origin, so a target at 101.2 with the origin at 100.0 lifts
                    ' every point by 1.2.
                    VerticalOffset = TargetElevation - OriginPoint.Elevation
                Catch
                    Utilities.RecordWarning(corridorState, CorridorError.PointNotValid, "Barrier Elevation", SASName)
                End Try
            Catch
            End Try

            If UseSuperelevation = 0 Then
                Slope = DefaultSlope
            Else
                Slope = DefaultSlope
                Try
                    oAlignment = CType _
                                    (tm.GetObject(AlignmentID, OpenMode.ForRead, False),
                                    Alignment)
                    ' Values 1 to 8 pick a superelevation segment. Any other value, or a failure
                    ' reading the alignment, keeps DefaultSlope.
                    Select Case UseSuperelevation
                        Case 1 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                        Case 2 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                        Case 3 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                        Case 4 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                        Case 5 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                        Case 6 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                        Case 7 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)
                        Case 8 : Slope = oAlignment.GetCrossSlopeAtStation(OriginPoint.Station, SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                    End Select
                Catch
                End Try
            End If
        End If
        Slope *= BarrierVerticalFlip

        Dim dcOffsets(0) As Double
        Dim dcElevations(0) As Double
        Dim MaxElevation As Double = 0.0

        ' Outline coordinates come back relative to the origin, already rotated to Slope and
        ' shifted by PositionOffset. MaxElevation is the highest running sum of the outline's raw
        ' y steps.
        If Not GetBarrierPoints(BarrierHorizontalFlip, Slope, PositionOffset, BarrierType,
                              BarrierInsertionType, CustomBarrierValues,
                              dcOffsets, dcElevations, MaxElevation) Then
            Utilities.RecordWarning(corridorState, 0, "Invalid barrier definition", SASName)
            Exit Sub
        End If

        ' Target offsets are added after rotation, so the outline moves rigidly without changing
        ' its tilt.
        For i = 0 To dcOffsets.GetUpperBound(0)
            dcOffsets(i) = dcOffsets(i) + LateralOffset
            dcElevations(i) = dcElevations(i) + VerticalOffset
        Next

        Do While PointCodes.Contains(" =") Or PointCodes.Contains("= ")
            PointCodes = PointCodes.Replace(" =", "=").Replace("= ", "")
        Loop
        VisiblePoints = Utilities.GetNumbers(VisiblePoints)

        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links
        oCorridorShapes = corridorState.Shapes

        ' ptPoints holds a sliding pair: slot 0 is the previous point and slot 1 the current one,
        ' so each pass links the last two points.
        Dim ptPoints(1) As Point
        Dim ptPreviousPoint As Point = Nothing
        ' For N+1 computed positions there are N links. The last position repeats the first, so
        ' only N points are created and the outline closes.
        Dim link(dcOffsets.GetUpperBound(0) - 1) As Link
        Dim CodePosition As Integer, sID As String
        For i = 0 To dcOffsets.GetUpperBound(0)
            ' A code is taken from "Pn=" in PointCodes, where n is the 1-based point number, up to
            ' the next comma. For example, "P2=Top,P3=Back" gives point 2 the code "Top".
            CodePosition = PointCodes.IndexOf("P" + (i + 1).ToString("0") + "=")
            If CodePosition >= 0 Then
                sID = PointCodes.Substring(CodePosition + Len("P" + (i + 1).ToString("0") + "="))
                If sID.Contains(",") Then
                    sID = sID.Substring(0, sID.IndexOf(","))
                End If
            Else
                sID = ""
            End If

            If i < dcOffsets.GetUpperBound(0) Then
                ptPoints(1) = oCorridorPoints.Add(dcOffsets(i), dcElevations(i), sID)
                ' A point is hidden only when it has no code, HidePoints is 1 and its number is
                ' not in the VisiblePoints range.
                ptPoints(1).IsHidden = If((sID.Length.Equals(0) AndAlso HidePoints.Equals(1) AndAlso (Utilities.RangeContains(VisiblePoints, i + 1).Equals(False))), 1, 0)
            Else
                ' For the final position, the first point is reused rather than duplicated,
                ' closing the shape.
                ptPoints(1) = ptPreviousPoint
            End If

            If i = 0 Then
                ptPreviousPoint = ptPoints(1)
            Else
                ' Only the inner links (i from 2 to N-1) get the Curb or Barrier code. The first
                ' and last links get an empty code.
                link(i - 1) = oCorridorLinks.Add(ptPoints, If(i > 1 And i < dcOffsets.GetUpperBound(0), If((MaxElevation < 300), "Curb", "Barrier"), ""))
            End If
            ptPoints(0) = ptPoints(1)

        Next
        ' An outline whose running height stays under 300 raw units is coded Curb, and taller ones
        ' Barrier. The default custom outline peaks at 100, so it becomes Curb.
        oCorridorShapes.Add(link, If((MaxElevation < 300), "Curb", "Barrier"))

    End Sub

    ''' <summary>
    ''' Returns False, leaving the arrays untouched, unless the outline has an even number of values
    ''' and its x and y steps each sum to zero within 0.0001. Because the function name starts as
    ''' False, every GoTo Jump returns failure.
    ''' </summary>
    Private Function GetBarrierPoints(ByVal dFlip As Double, ByVal dSlope As Double, ByVal dLateralOffset As Double,
                                      ByVal vBarrierType As Long, ByVal vBarrierInsertionType As Long, ByVal vCustomBarrierValues As String,
                                      ByRef dcOffsets() As Double, ByRef dcElevations() As Double,
                                      ByRef maxElevation As Double) As Boolean
        Dim sValues As String

        ' Each string lists alternating x and y steps between successive points. Case 8 takes the
        ' user's CustomBarrierValues instead.
        Select Case vBarrierType

            Case 1 ' Type M - Miniature Rail
                sValues = "-150,0,5,60,5,34,20,26,97,72,23,8,23,-8,97,-72,20,-26,5,-34,5,-60,-150,0"
            Case 3 ' Type E - Alberta
                sValues = "-125,0,5,50,11,40,31,28,78,39,78,39,16,4,13,0,13,-150,5,-50,-125,0"
            Case 2 ' Type C - Regina with hidden rail
                sValues = "-150,0,150,75,75,0,75,-75,-150,0"
            Case 7 ' Type C
                sValues = "-230,0,130,385,39,52,61,20,61,-20,39,-52,130,-385,-230,0"
            Case 6 ' Type L
                sValues = "-300,0,10,75,115,178,59,557,116,0,116,0,59,-557,115,-178,10,-75,-300,0"
            Case 5 ' Type L - MTO Rail 2001
                sValues = "-300,0,10,75,115,178,59,557,116,0,107,0,1,-810,-108,0"
            Case 4 ' Type L - MTO RailO.P.S.S. 601
                sValues = "-275,0,10,75,115,178,46,437,104,0,104,0,46,-437,115,-178,10,-75,-275,0"
            Case 8 ' Custom
                sValues = vCustomBarrierValues
            Case Else
                sValues = ""
        End Select

        Dim sArr() As String, dArrSum, dArrSum2 As Double, iArrayIndex As Integer
        Try
            sArr = sValues.Split(",")

            dArrSum = 0
            dArrSum2 = 0
            For iArrayIndex = 0 To sArr.GetUpperBound(0)
                ' Even indexes are x steps and odd indexes are y steps. maxElevation tracks the
                ' peak running height before scaling.
                If (iArrayIndex And 1) = 0 Then
                    dArrSum = dArrSum + sArr(iArrayIndex)
                Else
                    dArrSum2 = dArrSum2 + sArr(iArrayIndex)
                    maxElevation = Math.Max(maxElevation, dArrSum2)
                End If
            Next
            ' An even upper bound means an odd count of values, leaving an x step with no matching
            ' y step.
            If ((Math.Abs(dArrSum) > 0.0001) OrElse (Math.Abs(dArrSum2) > 0.0001) OrElse ((sArr.GetUpperBound(0) And 1) = 0)) Then
                GoTo Jump
            End If
        Catch
            GoTo Jump
        End Try

        ' With 2N values, the arrays get N+1 entries (indexes 0 to N), one per step plus the start
        ' point.
        ReDim dcOffsets((sArr.GetUpperBound(0) + 1) \ 2)
        ReDim dcElevations((sArr.GetUpperBound(0) + 1) \ 2)

        ' Types 1, 3 and 5 reverse the direction the steps are laid out in. Combined by Xor with
        ' the side flip, the two reversals cancel.
        Dim UseFirstPoint As Boolean = ((vBarrierInsertionType = 1) Or (vBarrierInsertionType = 3) Or (vBarrierInsertionType = 5))

        Dim HorizontalDirection As Double = If((dFlip < 0) Xor UseFirstPoint, -1.0, 1.0)

        Dim StartOffset As Double

        ' Types 2 to 5 shift the start by the first or last x step (index UB-1), scaled by 0.001
        ' and the flip. The sign differs between 2/3 and 4/5. Types 0 and 1 start at 0.
        If vBarrierInsertionType = 2 Then
            StartOffset = CDbl(sArr(sArr.GetUpperBound(0) - 1)) * 0.001 * dFlip
        End If
        If vBarrierInsertionType = 3 Then
            StartOffset = CDbl(sArr(0)) * 0.001 * dFlip
        End If
        If vBarrierInsertionType = 4 Then
            StartOffset = -CDbl(sArr(0)) * 0.001 * dFlip
        End If
        If vBarrierInsertionType = 5 Then
            StartOffset = -CDbl(sArr(sArr.GetUpperBound(0) - 1)) * 0.001 * dFlip
        End If

        dcOffsets(0) = StartOffset
        dcElevations(0) = 0.0
        ' Running sums scaled by 0.001. The default outline with type 0 and flip 1 gives offsets
        ' 0, -0.15, -0.05, 0, 0.05, 0.15, 0 and elevations 0, 0, 0.1, 0.1, 0.1, 0, 0.
        For iArrayIndex = 0 To sArr.GetUpperBound(0) Step 2
            dcOffsets(iArrayIndex \ 2 + 1) = _
                dcOffsets(iArrayIndex \ 2) + HorizontalDirection * CDbl(sArr(iArrayIndex)) * 0.001
            dcElevations(iArrayIndex \ 2 + 1) = _
                dcElevations(iArrayIndex \ 2) + CDbl(sArr(iArrayIndex + 1)) * 0.001
        Next

        Dim dAngle As Double
        ' The flip is folded into the angle so a mirrored outline tilts the same way as the road.
        ' A slope of -0.02 gives about -1.15 degrees.
        dAngle = Math.Atan(dSlope * dFlip)
        For iArrayIndex = 0 To dcOffsets.GetUpperBound(0)
            PointRotate(dcOffsets(iArrayIndex), dcElevations(iArrayIndex), 0.0, 0.0, dAngle,
                dcOffsets(iArrayIndex), dcElevations(iArrayIndex))
            dcOffsets(iArrayIndex) = dcOffsets(iArrayIndex) + dLateralOffset
            ' The lateral shift follows the slope line: a shift of 2 at slope -0.02 also lowers
            ' the point by 0.04.
            dcElevations(iArrayIndex) = dcElevations(iArrayIndex) + dLateralOffset * dSlope * dFlip
        Next

        GetBarrierPoints = True

Jump:
        Return GetBarrierPoints
    End Function

    ''' <summary>
    ''' Rotates (inX, inY) counterclockwise by angle radians about (cX, cY). The inputs are ByVal
    ''' copies, so the same variables can be passed as outputs, as GetBarrierPoints does.
    ''' </summary>
    Public Sub PointRotate _
    ( _
       ByVal inX As Double, _
       ByVal inY As Double, _
       ByVal cX As Double, _
       ByVal cY As Double, _
       ByVal angle As Double, _
       ByRef outX As Double, _
       ByRef outY As Double _
    )
        Dim dCos As Double = Math.Cos(angle)
        Dim dSin As Double = Math.Sin(angle)
        inX = inX - cX
        inY = inY - cY
        outX = inX * dCos - inY * dSin + cX
        outY = inX * dSin + inY * dCos + cY
    End Sub

End Class
