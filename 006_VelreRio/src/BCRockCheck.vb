Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports System.Math

''' <summary>
''' Assembly component that places a ditch beside the subgrade shoulder (PSS), locates its points
''' from optional offset and elevation targets, tests them against up to four rock surfaces, and
''' reports through corridor errors and output parameters.
''' </summary>
Public Class BCRockCheck
    Inherits SATemplate
    Const SASName As String = "BCRockCheck"
#Region "Properties"
    'input
    Const SideDefault As Integer = 0    '0=left, 1=right
    Const LayoutWidthDefault As Double = 7.5
    Const LayoutGradeDefault As Double = 1
    Const TypeDefault As Integer = 0    '0=rock, 1=notrock
    Const ForceDefault As Integer = 0   '0=no, 1=yes, 2=dbug
    ''' <summary>
    ''' VB's / operator always divides as Double, so 1 / 2 is 0.5 and not 0.
    ''' </summary>
    Const Gran12SlopeDefault As Double = 1 / 2
    Const Gran3SlopeDefault As Double = 1 / 2
    Const ForeSlopeDefault As Double = 1 / 2
    Const DitchDepthDefault As Double = 0.3
    Const DitchTypeDefault As Integer = 1   '0=none, 1=Ditch at PSS, 2=Inslope ditch

    Const IDWDefault As Double = 1.25
    Const ODWDefault As Double = 2.75

    ''' <summary>
    ''' 1 / 20 is 0.05, the drop per unit width across the inside ditch.
    ''' </summary>
    Const IDSDefault As Double = 1 / 20 '1:20 bottom of ditch slope
    Const RockCheckDefault As Integer = 1   '0=no, 1=yes
    Const Catch1Default As Double = 3
    Const Catch2Default As Double = 4
    Const Catch3Default As Double = 5
    Const Height1Default As Double = 8
    Const Height2Default As Double = 16
    Const RockCheckSlopeDefault As Double = 4
    Const SurfacesDefault As String = ""
    Const DefaultSlopeDefault As Double = -0.02
    Const Gran1DepthDefault As Double = 0.15
    Const Gran2DepthDefault As Double = 0.15
    Const Gran3DepthDefault As Double = 0.3
    Const UseSuperelevationDefault As Integer = 0
    Const SlopeDirectionDefault As Integer = 0  'o=back, 1=front
    Const SubgradeDefaultSlopeDefault As Double = -0.03
    Const SubgradeSuperelevationDefault As Integer = 3  '0=crown slope, 1=-3%, 2=-4%, 3=-5%, 4=-6%, 5=-7%, 6=-8%, 7=-9%, 8=-10%
    Const SubgradeUseSuperelevationDefault As Integer = 0   '0=use crown, 1=divided slope then crown, 2=use divided slope, 3=use profile

#End Region

#Region "GetLogicalNamesImplement"
    ''' <summary>
    ''' These names must match the keys looked up in DrawImplement; "Rock Surface" is the only
    ''' required target there, and the rest are optional.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(
                                       ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        With corridorState.ParamsLong
            With .Add("Rock Surface", 1)
                .DisplayName = "Rock Surface"
            End With
            With .Add("Rock Surface A1", 1)
                .DisplayName = "Rock Surface A1"
            End With
            With .Add("Rock Surface A2", 1)
                .DisplayName = "Rock Surface A2"
            End With
            With .Add("Rock Surface A3", 1)
                .DisplayName = "Rock Surface A3"
            End With

            With .Add("Subgrade Alignment", 4)
                .DisplayName = "Subgrade Alignment"
            End With

            'Ditch offset target behaves like an insloper offset target.
            'At grade points are targeted/read to/from this grade break.
            With .Add("Ditch Offset", 4)
                .DisplayName = "Ditch Offset"
            End With

            With .Add("Ditch Elevation", 5)    'elevation
                .DisplayName = "Ditch Elevation"
            End With
        End With
    End Sub
#End Region

#Region "Input Parameters"
    Protected Overrides Sub GetInputParametersImplement(
                                        ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        ' The keys added here must match those read with GetParameter and those added again at the
        ' end of DrawImplement.
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            corridorState.ParamsDouble.Add("LayoutWidth", LayoutWidthDefault)
            corridorState.ParamsDouble.Add("LayoutGrade", LayoutGradeDefault)
            With .Add("Type", TypeDefault)
                .AddEnumData("Rock", "Rock Cut", 0)
                .AddEnumData("NotRock", "Not Rock", 1)
            End With
            'Force 0=no, 1=yes, 2=dbug
            .Add("Force", ForceDefault)

            corridorState.ParamsDouble.Add("Gran12S", Gran12SlopeDefault)
            corridorState.ParamsDouble.Add("Gran3S", Gran3SlopeDefault)
            corridorState.ParamsDouble.Add("ForeSlope", ForeSlopeDefault)
            corridorState.ParamsDouble.Add("DitchDepth", DitchDepthDefault)
            With .Add("DitchType", DitchTypeDefault)
            End With

            'Ditch Parameters set the bottom of ditch at the PSS, and (IDW, IDS) are used to place the inside ditch point.
            corridorState.ParamsDouble.Add("IDW", IDWDefault)   'Inside Ditch Width
            corridorState.ParamsDouble.Add("ODW", ODWDefault)   'Outside Ditch Width
            corridorState.ParamsDouble.Add("IDS", IDSDefault)   'Inside ditch slope left, 1:20, 0.05 means down, 20, -0.05 means up
            'RockHeightCheck 0=no, 1=yes
            With .Add("RockHeightCheck", RockCheckDefault)
            End With
            corridorState.ParamsDouble.Add("RockHeight1", Height1Default)
            corridorState.ParamsDouble.Add("RockHeight2", Height2Default)
            corridorState.ParamsDouble.Add("RockCheckSlope", RockCheckSlopeDefault)
            corridorState.ParamsDouble.Add("CW1", Catch1Default)
            corridorState.ParamsDouble.Add("CW2", Catch2Default)
            corridorState.ParamsDouble.Add("CW3", Catch3Default)
            corridorState.ParamsDouble.Add("DefaultSlope", DefaultSlopeDefault)
            corridorState.ParamsDouble.Add("Gran1Depth", Gran1DepthDefault)
            corridorState.ParamsDouble.Add("Gran2Depth", Gran2DepthDefault)
            corridorState.ParamsDouble.Add("Gran3Depth", Gran3DepthDefault)
            corridorState.ParamsLong.Add("UseSuperelevation", UseSuperelevationDefault)
            corridorState.ParamsLong.Add("SlopeDirection", SlopeDirectionDefault)

            corridorState.ParamsDouble.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
            corridorState.ParamsLong.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
            corridorState.ParamsLong.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        End With
    End Sub
#End Region

#Region "Draw"
    ''' <summary>
    ''' Late-bound read of one parameter; when the lookup throws (for example, a missing key), the
    ''' default comes back instead, so a misspelled key fails silently.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object,
                                           ByVal sParamID As String,
                                           ByVal vDefault As Object) As Object
        Dim vRtn As Object = vDefault
        Try
            vRtn = oParams.Value(sParamID)
        Catch
            vRtn = vDefault
        End Try
        Return vRtn
    End Function

    ''' <summary>
    ''' The order is fixed: read and clamp inputs, handle layout mode and Force, resolve targets and
    ''' slopes, build points 7 to 9, test the rock surfaces, publish parameters, then decide the
    ''' outcome.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        Dim docTrans As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        'get input parameters
        Dim nSide As Long = GetParameter(corridorState.ParamsLong, "Side", SideDefault)
        Dim dLayoutWidth As Double = GetParameter(corridorState.ParamsDouble, "LayoutWidth", LayoutWidthDefault)
        Dim dLayoutGrade As Double = GetParameter(corridorState.ParamsDouble, "LayoutGrade", LayoutGradeDefault)
        Dim nType As Long = GetParameter(corridorState.ParamsLong, "Type", TypeDefault)
        Dim nForce As Long = GetParameter(corridorState.ParamsLong, "Force", ForceDefault)
        Dim dGran12S As Double = GetParameter(corridorState.ParamsDouble, "Gran12S", Gran12SlopeDefault)
        Dim dGran3S As Double = GetParameter(corridorState.ParamsDouble, "Gran3S", Gran3SlopeDefault)
        Dim dForeSlope As Double = GetParameter(corridorState.ParamsDouble, "ForeSlope", ForeSlopeDefault)
        Dim dDitchDepth As Double = GetParameter(corridorState.ParamsDouble, "DitchDepth", DitchDepthDefault)
        Dim nDitchType As Long = GetParameter(corridorState.ParamsLong, "DitchType", DitchTypeDefault)
        'inside ditch point located with IDW and IDS.
        Dim dIDW As Double = GetParameter(corridorState.ParamsDouble, "IDW", IDWDefault)
        Dim dODW As Double = GetParameter(corridorState.ParamsDouble, "ODW", ODWDefault)
        Dim dIDS As Double = GetParameter(corridorState.ParamsDouble, "IDS", IDSDefault)
        Dim nRockHeightCheck As Long = GetParameter(corridorState.ParamsLong, "RockHeightCheck", RockCheckDefault)
        Dim dRockHeight1 As Double = GetParameter(corridorState.ParamsDouble, "RockHeight1", Height1Default)
        Dim dRockHeight2 As Double = GetParameter(corridorState.ParamsDouble, "RockHeight2", Height2Default)
        Dim dRockCheckSlope As Double = GetParameter(corridorState.ParamsDouble, "RockCheckSlope", RockCheckSlopeDefault)
        Dim dCW1 As Double = GetParameter(corridorState.ParamsDouble, "CW1", Catch1Default)
        Dim dCW2 As Double = GetParameter(corridorState.ParamsDouble, "CW2", Catch2Default)
        Dim dCW3 As Double = GetParameter(corridorState.ParamsDouble, "CW3", Catch3Default)
        Dim dDefaultSlope As Double = GetParameter(corridorState.ParamsDouble, "DefaultSlope", DefaultSlopeDefault)
        Dim dGran1Depth As Double = GetParameter(corridorState.ParamsDouble, "Gran1Depth", Gran1DepthDefault)
        Dim dGran2Depth As Double = GetParameter(corridorState.ParamsDouble, "Gran2Depth", Gran2DepthDefault)
        Dim dGran3Depth As Double = GetParameter(corridorState.ParamsDouble, "Gran3Depth", Gran3DepthDefault)
        Dim nUseSuperelevation As Long = GetParameter(corridorState.ParamsLong, "UseSuperelevation", UseSuperelevationDefault)
        Dim nSlopeDirection As Long = GetParameter(corridorState.ParamsLong, "SlopeDirection", SlopeDirectionDefault)
        Dim dSubgradeDefaultSlope As Double = GetParameter(corridorState.ParamsDouble, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        Dim nSubgradeSuperelevation As Long = GetParameter(corridorState.ParamsLong, "SubgradeSuperelevation", SubgradeSuperelevationDefault)
        Dim nSubgradeUseSuperelevation As Long = GetParameter(corridorState.ParamsLong, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        Dim sVersion As String = Utilities.GetVersion(corridorState)

        'defend against negative depths
        If dGran1Depth < 0 Then
            Utilities.RecordError(corridorState, CorridorError.AppError, "Gran1Depth", SASName)
            dGran1Depth = 0.15
        End If
        If dGran2Depth < 0 Then
            Utilities.RecordError(corridorState, CorridorError.AppError, "Gran2Depth", SASName)
            dGran2Depth = 0.15
        End If
        If dGran3Depth < 0 Then
            Utilities.RecordError(corridorState, CorridorError.AppError, "Gran3Depth", SASName)
            dGran3Depth = 0.3
        End If
        If dDitchDepth < 0 Then
            Utilities.RecordError(corridorState, CorridorError.AppError, "DitchDepth", SASName)
            dDitchDepth = 0.3
        End If
        ' Negative widths and depths are reset and logged; the granular and ditch depths use
        ' literal values that equal their defaults.
        If dIDW < 0 Then
            Utilities.RecordError(corridorState, CorridorError.AppError, "IDW", SASName)
            dIDW = IDWDefault
        End If
        If dODW < 0 Then
            Utilities.RecordError(corridorState, CorridorError.AppError, "ODW", SASName)
            dODW = ODWDefault
        End If
        ' A width of zero or less is reset without logging, because layout mode needs a visible
        ' link.
        If dLayoutWidth <= 0 Then dLayoutWidth = LayoutWidthDefault

        ' Every offset below is multiplied by nSign, so "outside" means farther from the alignment
        ' on either side.
        Dim nSign As Double = 1   '1 for  left, -1 for right
        If nSide = 1 Then nSign = -1
        ' nReverse flips the cross slopes when SlopeDirection is 1; it is applied only after
        ' GetSubgradeSuper has run.
        Dim nReverse As Double = 1
        If nSlopeDirection.Equals(1) Then nReverse = -1

        Dim AlignmentDB As Alignment = Nothing

        Dim Origin As PointInMem = New PointInMem
        Dim AlignmentId As ObjectId
        Call Utilities.GetAlignmentAndOrigin(corridorState, AlignmentId, Origin)

        Dim dSubgradeSlope As Double = SubgradeDefaultSlopeDefault

        ' Layout mode draws one sample link and stops, so no targets or surfaces are read in that
        ' mode.
        If corridorState.Mode = CorridorMode.Layout Then
            Dim nLayoutSign As Double = 1
            If nType = 1 Then nLayoutSign = -1
            Dim point1 As Point = corridorState.Points.Add(0, 0, "")
            point1.IsHidden = True
            ' A rock type slopes the link up by LayoutWidth times the absolute LayoutGrade; a
            ' not-rock type slopes it down by the same amount.
            Dim point2 As Point = corridorState.Points.Add(nSign * dLayoutWidth, nLayoutSign * dLayoutWidth * Abs(dLayoutGrade), "")
            Dim link1 As Link = corridorState.Links.Add(New Point() {point1, point2}, "")
            'Set LayoutModeDisplayType to None for code speed. 
            corridorState.LayoutModeDisplayType = CorridorLayoutModeDisplay.None
            'Warn user that layout mode output is not normal.
            corridorState.RecordError(CorridorError.AppLayoutModeError, CorridorErrorLevel.Warning, "", SASName, False)
            Exit Sub
        End If

        'don't draw rock ditch if forced to NO
        If nForce = 1 Then Exit Sub
        ' Force 1 ends with no output; Force 2 also flags a partial cross section. Neither one
        ' publishes output parameters.
        If nForce = 2 Then
            corridorState.RecordError(CorridorError.AppPartialCrossSection, CorridorErrorLevel.Error, "", SASName, False)
            Exit Sub
        End If

        'Ditch Offset target and elevation target are optional.  If not provided, 
        'the PSS insloper will be used to set the ditch width.  If one of the targets
        'is provided, both Offset and Elevation targets will used for the ditch width.
        'No targets may be provided if using ditchtype 1: bottom of ditch at PSS.
        'Also, in SlopeAndWidth mode, the user may enter a lowStr in the subass tool
        'palette that specifies either Width or Elevation instead of the default targets.

        Dim dDtchOffTgt As Double

        Dim bIsDitchOffTarget As Boolean
        Try
            ' Value throws when no "Ditch Offset" target is set; the Catch below then leaves
            ' bIsDitchOffTarget False.
            Dim ditchOT As WidthOffsetTarget = Nothing

            'look for offset target "Ditch Offset", will throw an exception if not provided
            ditchOT = corridorState.ParamsOffsetTarget.Value("Ditch Offset")

            'look for ALIGNMENT offset target "Ditch Offset", returns true and sets offset for end point 1 of alignment baseline if provided,
            '   returns flase if "Ditch Offset" is not provided, throws exception if "Ditch Offset" not alignment target.
            If Utilities.CalcAlignmentOffsetToThisAlignment(AlignmentId, Origin.Station, ditchOT, Utilities.GetSide(nSide), dDtchOffTgt, Nothing, Nothing) Then
                'CalcAlignmentOffsetToThisAlignment gives dDtchOffTarget as distance from alignment,
                'Check if Ditch offset target behind PSS
                If (nSide = 1 And dDtchOffTgt > Origin.Offset) Or (nSide = 0 And dDtchOffTgt < Origin.Offset) Then
                    ' A target behind the PSS stops the whole draw, even though the target itself
                    ' is optional.
                    Utilities.RecordError(corridorState, CorridorError.AppTargetBehindPSS, "Ditch offset target", SASName)
                    'no further drawing desired.
                    Return
                End If
                ' Converts the result to an offset from the origin with the side sign. For
                ' example, on the right with the origin at -10 and the target at -14, it gives -4.
                dDtchOffTgt = Abs(dDtchOffTgt - Origin.Offset) * nSign
                bIsDitchOffTarget = True
            Else
                Utilities.RecordWarning(corridorState, CorridorError.AppOptionalMissing, "Ditch Offset", SASName)
            End If
        Catch e As Exception
            ' just don't take the offset target
        End Try

        Dim dLaneSlope As Double

        ' Any value outside 1 to 8, and any failure to read the alignment, leaves the slope at
        ' DefaultSlope. AlignmentDB is opened only here, so it stays Nothing when superelevation
        ' is off.
        If nUseSuperelevation = 0 Then
            dLaneSlope = dDefaultSlope
        Else
            dLaneSlope = dDefaultSlope
            Try
                AlignmentDB = docTrans.GetObject(AlignmentId, OpenMode.ForRead, False)

                Select Case nUseSuperelevation
                    Case 1
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.LeftOutLane, True)
                    Case 2
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.RightOutLane, True)
                    Case 3
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.RightOutShoulder, True)
                    Case 4
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.LeftOutShoulder, True)
                    Case 5
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.LeftInLane, True)
                    Case 6
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.RightInLane, True)
                    Case 7
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.RightInShoulder, True)
                    Case 8
                        dLaneSlope = AlignmentDB.GetCrossSlopeAtStation(Origin.Station, SuperelevationCrossSegmentType.LeftInShoulder, True)
                End Select
            Catch
            End Try
        End If

        dSubgradeSlope = BCCommon.GetSubgradeSuper(nSubgradeSuperelevation, nSubgradeUseSuperelevation, dLaneSlope, dSubgradeDefaultSlope, dDefaultSlope, AlignmentDB, Origin.Station, corridorState, docTrans, SASName)

        dLaneSlope = dLaneSlope * nReverse
        dSubgradeSlope = dSubgradeSlope * nReverse

        Dim dSubElevTgt As Double
        Dim bIsElevationTarget As Boolean
        Try
            ' The outer Catch covers a missing target. The inner one logs a warning when a target
            ' exists but gives no elevation at this station. dSubElevTgt is relative to the origin
            ' elevation.
            Dim ditchEL As SlopeElevationTarget = corridorState.ParamsElevationTarget.Value("Ditch Elevation")
            Try
                dSubElevTgt = ditchEL.GetElevation(AlignmentId, Origin.Station, Utilities.GetSide(nSide)) - Origin.Elevation
                bIsElevationTarget = True
            Catch e As Exception
                Utilities.RecordWarning(corridorState, CorridorError.AppOptionalMissing, "Ditch Elevation", SASName)
            End Try
        Catch
        End Try

        Dim dX(10) As Double, dY(10) As Double   ' dX and dY must start at 0!
        ' After SideSlopeCalc, index 7 becomes the PSS. It is taken from the last layer with
        ' depth: point 3 if Gran2 and Gran3 are both zero, point 5 if only Gran3 is zero,
        ' otherwise point 7.
        Call BCCommon.SideSlopeCalc(dX, dY, dGran1Depth, dGran2Depth, dGran3Depth, 0, nSign, dLaneSlope, dGran12S, dGran3S, dSubgradeSlope, nSlopeDirection.Equals(1))

        '7 is the slope and shoulder
        dX(7) = dX(If(dGran3Depth + dGran2Depth = 0, 3, If(dGran3Depth = 0, 5, 7)))
        dY(7) = dY(If(dGran3Depth + dGran2Depth = 0, 3, If(dGran3Depth = 0, 5, 7)))

        'point 0 was set at shoulder, now set at the front slope moved up to meet rock at PSS.
        dX(0) = dX(7) + nSign * 100
        ' This point lies 100 units out along the foreslope, so with ForeSlope 0.5 it is 50 below
        ' the PSS.
        dY(0) = dY(7) - 100 * dForeSlope

        'Calculate the width of the side slope formed by the front slope and bottom of ditch
        Dim dIDW1 As Double = Abs(dX(7) - dX(1))
        ' ForeSlope is a divisor here and below, so it must be non-zero. With depth 0.3, ForeSlope
        ' 0.5 and dIDW1 1.0, the width is 0.6 + 1.0 = 1.6, measured from point 1.
        Dim dDitchWidth As Double = (dDitchDepth / dForeSlope) + dIDW1

        'Set elevations of points immediately inside and outside the rock ditch point.
        Dim elev1 As Double
        Dim elev2 As Double
        Dim elev3 As Double

        'If ditch type is "no ditch":  nDitchType = 0
        'If ditch type is "bottom of ditch at PSS":  nDitchType = 1
        'if ditch type is "Inslope ditch": nDitchType = 2
        'Ditch type cannot change in corridor

        If bIsElevationTarget.Equals(True) And bIsDitchOffTarget.Equals(False) Then
            'if rock out of range, then bottom of ditch is as close to the shoulder as
            'possible based on Y(3) and Box Culvert Subgrade
            If dSubElevTgt < dY(7) Then
                ' Point 8 is where the foreslope from the PSS reaches the target elevation. For
                ' example, PSS at -0.6, target at -1.6 and ForeSlope 0.5 put it 2.0 out.
                dX(8) = dX(7) + nSign * ((dY(7) - dSubElevTgt) / dForeSlope)
                dY(8) = dSubElevTgt
                ' Any DitchType other than 1, including 0, takes the inslope geometry in this
                ' branch. The default IDW 1.25 and IDS 0.05 drop point 9 by 0.0625.
                If nDitchType = 1 Then
                    'bottom of ditch at PSS
                    dX(9) = dX(8)
                    dY(9) = dY(8)
                Else
                    'inslope ditch
                    dX(9) = dX(8) + nSign * dIDW
                    dY(9) = dY(8) - dIDW * dIDS
                End If
            Else
                'rock is above subgrade shoulder, depth is zero
                dX(8) = dX(7)
                dY(8) = dY(7)
                Utilities.RecordInfo(corridorState, CorridorError.Information, "Inside ditch point target elevation is at or above the subgrade shoulder(PSS) elevation, ditch depth has been set at zero", SASName)
                If nDitchType = 1 Then
                    'bottom of ditch at PSS
                    dX(9) = dX(8)
                    dY(9) = dY(8)
                ElseIf nDitchType = 2 Then
                    'inslope ditch
                    dX(9) = dX(8) + nSign * dIDW
                    dY(9) = dY(8) - dIDW * dIDS
                End If
            End If
        End If

        If bIsDitchOffTarget.Equals(True) And bIsElevationTarget.Equals(False) Then
            'Offset Target Only
            'Set offset points immediately inside and outside the rock ditch point.
            If dDtchOffTgt * nSign > dX(7) * nSign Then
                ' The comparison is multiplied by nSign, so it means "outside the PSS" on both
                ' sides.
                If nDitchType.Equals(1) Then
                    dX(8) = dDtchOffTgt
                    ' (target − X7) × nSign is the positive horizontal run. For example, on the
                    ' right with X7 at -3 and the target at -5, the run is 2, and ForeSlope 0.5
                    ' drops the point by 1.
                    dY(8) = dY(7) - (dDtchOffTgt - dX(7)) * dForeSlope * nSign
                    'bottom of ditch at PSS
                    dX(9) = dX(8)
                    dY(9) = dY(8)
                ElseIf nDitchType.Equals(2) Then
                    'inslope ditch
                    dX(8) = dX(7) + nSign * (dDitchDepth / dForeSlope)
                    ' The inslope ditch ignores the target for point 8; the target sets only the
                    ' outer end of the ditch bottom.
                    dY(8) = dY(7) - dDitchDepth
                    'Use inslope ditch, but must check the offset target is outside the first inslope ditch point.
                    If dDtchOffTgt * nSign > dX(8) * nSign Then
                        dX(9) = dDtchOffTgt
                        dY(9) = dY(8) - (dDtchOffTgt - dX(8)) * dIDS * nSign
                    Else
                        'Ditch width is zero
                        Utilities.RecordInfo(corridorState, CorridorError.Information, "Ditch width is zero, due to offset target being at or inside the first ditch point", SASName)
                        dX(9) = dX(8)
                        dY(9) = dY(8)
                    End If
                End If
            Else
                'rock is at or above PSS, ditch height is zero, ditch width is zero (also.)
                If nDitchType.Equals(1) Then
                    Utilities.RecordInfo(corridorState, CorridorError.Information, "Ditch depth below PSS is zero, due to offset target being at or inside the PSS point", SASName)
                Else
                    Utilities.RecordInfo(corridorState, CorridorError.Information, "Ditch depth below PSS and ditch width are zero, due to offset target being at or inside the PSS point", SASName)
                End If
                dX(8) = dX(7)
                dY(8) = dY(7)
                dX(9) = dX(8)
                dY(9) = dY(8)
            End If
        End If

        If bIsDitchOffTarget.Equals(True) And bIsElevationTarget.Equals(True) Then
            'Elevation and Offset Targets
            'Set points immediately inside and outside the rock ditch point.
            'Set the rock ditch point.
            If nDitchType = 1 Then
                'bottom of ditch at PSS
                'Check if Ditch out out of range.
                dX(8) = dDtchOffTgt
                ' With both targets, point 8 sits exactly on the target point, unless the target
                ' is inside or above the PSS. In that case it falls back to the PSS.
                dY(8) = dSubElevTgt
                'If rock elevation below bottom of inslope ditch or rock offset inside of PSS, just go to PSS 
                If dX(8) * nSign <= dX(7) * nSign Or dY(8) > dY(7) Then
                    Utilities.RecordInfo(corridorState, CorridorError.Information, "Offset and/or elevation targets are at, above, or inside the PSS point, ditch depth is set at zero", SASName)
                    dX(8) = dX(7) 'rock above bottom of ditch goes to bottom of ditch
                    dY(8) = dY(7)  'rock inside of PSS goes to PSS
                End If
                dX(9) = dX(8)
                dY(9) = dY(8)
            ElseIf nDitchType = 2 Then
                'inslope ditch
                'Set Inside ditch point based on the Subgrade slope target and Subgrade elevation target.
                If dSubElevTgt < dY(7) Then
                    dX(8) = dX(7) + nSign * ((dY(7) - dSubElevTgt) / dForeSlope)
                    dY(8) = dSubElevTgt
                Else
                    'rock is above subgrade shoulder, depth is zero
                    Utilities.RecordInfo(corridorState, CorridorError.Information, "Inside ditch point target elevation is at or above the subgrade shoulder(PSS) elevation, ditch depth has been set at zero", SASName)
                    dX(8) = dX(7)
                    dY(8) = dY(7)
                End If
                'Use inslope ditch, but must check the offset target is outside the first inslope ditch point.
                If dDtchOffTgt * nSign > dX(8) * nSign Then
                    dX(9) = dDtchOffTgt
                    dY(9) = dY(8) - (dDtchOffTgt - dX(8)) * dIDS * nSign
                Else
                    'Ditch width is zero
                    Utilities.RecordInfo(corridorState, CorridorError.Information, "Ditch width is zero, due to offset target being at or inside the first ditch point", SASName)
                    dX(9) = dX(8)
                    dY(9) = dY(8)
                End If
            End If
        End If

        If bIsDitchOffTarget.Equals(False) And bIsElevationTarget.Equals(False) Then
            If nDitchType = 1 Then
                ' Point 8 is at least CW1 out from point 1, then re-measured from the PSS. With
                ' CW1 3, dIDW1 1.0 and a ditch width of 1.6, it lies 2.0 out and 1.0 lower at
                ' ForeSlope 0.5. DitchType 0 sets neither point here.
                dX(8) = dX(7) + nSign * (Max(dCW1, dDitchWidth) - dIDW1)
                dY(8) = dY(7) - (Max(dCW1, dDitchWidth) - dIDW1) * dForeSlope
                dX(9) = dX(8)
                dY(9) = dY(8)
            ElseIf nDitchType = 2 Then
                'inslope ditch
                dX(8) = dX(7) + nSign * (dDitchDepth / dForeSlope)
                dY(8) = dY(7) - dDitchDepth
                dX(9) = dX(8) + nSign * dIDW
                dY(9) = dY(8) - dIDW * dIDS
            End If
        End If

        'Rock Check always performed

        If (nSign * (dX(8) - dX(7))) < 0 Then
            ' Points must run outward from 7 to 8 to 9; otherwise the draw ends with no parameters
            ' published. The message is shown only in Design mode.
            If corridorState.Mode = CorridorMode.Design Then Utilities.RecordInfo(corridorState, CorridorError.Information, "Inside ditch point offset is less than subgrade shoulder(PSS) offset", SASName)
            Exit Sub
        ElseIf (nSign * (dX(9) - dX(8))) < 0 Then
            If corridorState.Mode = CorridorMode.Design Then Utilities.RecordInfo(corridorState, CorridorError.Information, "Outside ditch point offset is less than inside ditch point offset", SASName)
            Exit Sub
        End If

        elev1 = Origin.Elevation + dY(7)
        elev2 = Origin.Elevation + dY(8)
        elev3 = Origin.Elevation + dY(9)

        ' Each check starts one unit above its design point. If no surface is hit, the matching
        ' bForce is still True, so later tests pair bForce with bFound1.
        Dim dRockCheckElev1 As Double = elev1 + 1
        Dim dRockCheckElev2 As Double = elev2 + 1
        Dim dRockCheckElev3 As Double = elev3 + 1

        Dim bForce1 As Boolean = True
        Dim bForce2 As Boolean = True
        Dim bForce3 As Boolean = True

        Dim bFound1 As Boolean = False
        Dim bFound2 As Boolean = False
        Dim bFound3 As Boolean = False

        Dim inPt As PointInMem = New PointInMem

        Dim intGrid As Integer
        ' Each design point keeps the highest rock elevation found across all four surfaces, so
        ' the order of the surfaces does not change the result.
        For intGrid = 1 To 4
            If corridorState.Mode = CorridorMode.Layout Then Exit For
            Try
                Dim rockId As ObjectId
                Select Case intGrid
                    Case 1
                        ' Value throws when a surface is not assigned. For "Rock Surface", the
                        ' Catch below ends the draw; for A1 to A3, that surface is skipped.
                        rockId = corridorState.ParamsSurface.Value("Rock Surface")
                    Case 2
                        rockId = corridorState.ParamsSurface.Value("Rock Surface A1")
                    Case 3
                        rockId = corridorState.ParamsSurface.Value("Rock Surface A2")
                    Case 4
                        rockId = corridorState.ParamsSurface.Value("Rock Surface A3")
                End Select

                Dim intPtRock As IPoint

                Try
                    inPt.Station = Origin.Station
                    inPt.Offset = Origin.Offset + dX(7)
                    inPt.Elevation = Origin.Elevation + dY(7)
                    ' inPt is reused for all three points. Its offset is absolute (origin plus
                    ' signed dX), and the search side is left unless Side is 1.
                    intPtRock = corridorState.IntersectSurface(rockId, AlignmentId, inPt, (nSide <> 1), dRockCheckSlope)
                    If intPtRock IsNot Nothing Then
                        ' A failed or empty intersection leaves the previous best value unchanged,
                        ' because the Catch is empty.
                        If bFound1.Equals(False) Or (bFound1 And (intPtRock.Elevation > dRockCheckElev1)) Then
                            dRockCheckElev1 = intPtRock.Elevation
                            bFound1 = True
                        End If
                    End If
                Catch
                End Try

                Try
                    inPt.Station = Origin.Station
                    inPt.Offset = Origin.Offset + dX(8)
                    inPt.Elevation = Origin.Elevation + dY(8)
                    intPtRock = corridorState.IntersectSurface(rockId, AlignmentId, inPt, (nSide <> 1), dRockCheckSlope)
                    If intPtRock IsNot Nothing Then
                        If bFound2.Equals(False) Or (bFound2 And (intPtRock.Elevation > dRockCheckElev2)) Then
                            dRockCheckElev2 = intPtRock.Elevation
                            bFound2 = True
                        End If
                    End If
                Catch
                End Try

                'if ditch type is not bottom of ditch at PSS
                If nDitchType = 1 Then
                    'bottom of ditch at PSS
                    dRockCheckElev3 = dRockCheckElev2
                    ' With the ditch bottom at the PSS, point 9 equals point 8, so its result is
                    ' copied and the third intersection is skipped.
                    bFound3 = bFound2
                    GoTo DitchIsPSS
                End If

                Try
                    inPt.Station = Origin.Station
                    inPt.Offset = Origin.Offset + dX(9)
                    inPt.Elevation = Origin.Elevation + dY(9)
                    intPtRock = corridorState.IntersectSurface(rockId, AlignmentId, inPt, (nSide <> 1), dRockCheckSlope)
                    If intPtRock IsNot Nothing Then
                        If bFound3.Equals(False) Or (bFound3 And (intPtRock.Elevation > dRockCheckElev3)) Then
                            dRockCheckElev3 = intPtRock.Elevation
                            bFound3 = True
                        End If
                    End If
                Catch
                End Try

DitchIsPSS:

            Catch e As Exception
                ' Only the first surface is mandatory; a missing A1 to A3 is ignored.
                If intGrid = 1 Then
                    Utilities.RecordInfo(corridorState, CorridorError.Information, "BCRockCheck requires a surface target", SASName)
                    corridorState.RecordError(CorridorError.AppPartialCrossSection, CorridorErrorLevel.Error, "", SASName, False)
                    Exit Sub
                End If
            End Try
        Next intGrid

        ' True means rock lies above the design point. With no hit on any surface, each stays True
        ' because of the one-unit start.
        bForce1 = (elev1 < dRockCheckElev1)
        bForce2 = (elev2 < dRockCheckElev2)
        bForce3 = (elev3 < dRockCheckElev3)

        'output section to add parameters before preventing output for forced out ditch
        corridorState.ParamsLong.Add("Side", nSide)
        corridorState.ParamsDouble.Add("LayoutWidth", dLayoutWidth)
        corridorState.ParamsDouble.Add("LayoutGrade", dLayoutGrade)
        corridorState.ParamsLong.Add("Type", nType)
        corridorState.ParamsLong.Add("Force", nForce)
        corridorState.ParamsDouble.Add("Gran12S", dGran12S)
        corridorState.ParamsDouble.Add("Gran3S", dGran3S)
        corridorState.ParamsDouble.Add("ForeSlope", dForeSlope)

        ' This publishes the computed depth of point 8 below the PSS, not the input. A point 8
        ' that is 1.0 below the PSS gives 1.0.
        corridorState.ParamsDouble.Add("DitchDepth", dY(7) - dY(8))

        corridorState.ParamsLong.Add("DitchType", nDitchType)
        'Inside ditch point located with IDW and IDS.
        corridorState.ParamsDouble.Add("IDW", dIDW)
        corridorState.ParamsDouble.Add("ODW", dODW)
        corridorState.ParamsDouble.Add("IDS", dIDS)
        corridorState.ParamsLong.Add("RockHeightCheck", nRockHeightCheck)
        corridorState.ParamsDouble.Add("RockHeight1", dRockHeight1)
        corridorState.ParamsDouble.Add("RockHeight2", dRockHeight2)
        corridorState.ParamsDouble.Add("RockCheckSlope", dRockCheckSlope)
        corridorState.ParamsDouble.Add("CW1", dCW1)
        corridorState.ParamsDouble.Add("CW2", dCW2)
        corridorState.ParamsDouble.Add("CW3", dCW3)
        corridorState.ParamsDouble.Add("DefaultSlope", dDefaultSlope)
        corridorState.ParamsDouble.Add("Gran1Depth", dGran1Depth)
        corridorState.ParamsDouble.Add("Gran2Depth", dGran2Depth)
        corridorState.ParamsDouble.Add("Gran3Depth", dGran3Depth)
        corridorState.ParamsLong.Add("UseSuperelevation", nUseSuperelevation)
        corridorState.ParamsLong.Add("SlopeDirection", nSlopeDirection)

        corridorState.ParamsDouble.Add("SubgradeDefaultSlope", dSubgradeDefaultSlope)
        corridorState.ParamsLong.Add("SubgradeSuperelevation", nSubgradeSuperelevation)
        corridorState.ParamsLong.Add("SubgradeUseSuperelevation", nSubgradeUseSuperelevation)

        If nForce = 1 Then Exit Sub
        ' Rock type: when rock is found above the outer ditch point, it ends quietly; otherwise it
        ' flags a partial cross section. Not-rock type: it flags one only when rock is found above
        ' that point.
        If nType = 0 And bFound1 And bForce3 Then Exit Sub
        If nType = 0 Then
            corridorState.RecordError(CorridorError.AppPartialCrossSection, CorridorErrorLevel.Error, "", SASName, False)
        ElseIf (nType = 1 And bFound1 And bForce3) Then
            corridorState.RecordError(CorridorError.AppPartialCrossSection, CorridorErrorLevel.Error, "", SASName, False)
        End If

    End Sub

#End Region

End Class
