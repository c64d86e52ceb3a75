' Builds a rock-cut ditch and its optional backslope to rock as a corridor sub-assembly.
' GetLogicalNamesImplement and GetInputParametersImplement register the surface and target names
' and the defaulted parameters, and DrawImplement reads them back under the same keys.
' DrawImplement lays the granular side-slope layers through BCCommon, then places the inside and
' outside ditch bottom points from whichever of the Ditch Offset and Ditch Elevation targets
' resolved. It then samples up to four rock surfaces to widen the ditch for deep cuts, optionally
' daylights a backslope, and writes the inputs back. All geometry is held in the parallel
' Xint/Yint arrays relative to the origin point: slot 7 is the shoulder, 8 and 9 the ditch bottom,
' 10 the break point and 11 the daylight point.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil
Imports Autodesk.Civil.Runtime

''' <summary>
''' Overrides three hooks of SATemplate, each calling the base version first except DrawImplement.
''' The class constants below are the defaults registered as inputs, and DrawImplement repeats the
''' same values locally as fallbacks.
''' </summary>
Public Class BCRockDitch
    Inherits SATemplate
    ''' <summary>
    ''' Passed as the source name to every Utilities.RecordError, RecordWarning and RecordInfo call
    ''' and to BCCommon.GetSubgradeSuper.
    ''' </summary>
    Const SASName As String = "BCRockDitch"
    ''' <summary>
    ''' 0 leaves WInDir at +1 so outward offsets are positive; 1 makes WInDir -1 and flips every
    ''' horizontal run.
    ''' </summary>
    Const SideDefault As Integer = 0
    Const Gran12SlopeDefault As Double = 0.5
    Const Gran3SlopeDefault As Double = 0.5
    ''' <summary>
    ''' Used as fall per unit run. A run of 1.2 at 0.5 drops 0.6, and a depth of 0.3 needs a run of
    ''' 0.3 / 0.5 = 0.6.
    ''' </summary>
    Const ForeSlopeDefault As Double = 0.5
    Const DitchDepthDefault As Double = 0.3
    ''' <summary>
    ''' 1 gives a single ditch bottom point, with Xint(9) equal to Xint(8). 2 gives a flat bottom of
    ''' width IDW or ODW between points 8 and 9. Points 8 and the inside ditch link are added only
    ''' for these two values.
    ''' </summary>
    Const DitchTypeDefault As Integer = 1
    Const IDWDefault As Double = 1.25
    Const ODWDefault As Double = 2.75
    ''' <summary>
    ''' Cross fall of the flat bottom per unit width. At the default IDW of 1.25 the outside point
    ''' sits 1.25 * 0.05 = 0.0625 below the inside point.
    ''' </summary>
    Const IDSDefault As Double = 0.05
    ''' <summary>
    ''' Only 1 builds the backslope to a daylight point. Any other value adds points 10 and 11 as
    ''' hidden points at the ditch bottom.
    ''' </summary>
    Const DaylightDefault As Integer = 0
    ''' <summary>
    ''' Passed as the projection slope for the daylight search. In layout mode it is used as rise
    ''' over run, so a rise of 1.2 needs a run of 3.6.
    ''' </summary>
    Const BackSlopeDefault As Double = 1 / 3
    ''' <summary>
    ''' Consulted only for a flat-bottom ditch without an offset target, when choosing between IDW
    ''' and ODW.
    ''' </summary>
    Const RockCheckDefault As Integer = 1
    Const Catch1Default As Double = 3
    Const Catch2Default As Double = 4
    Const Catch3Default As Double = 5
    ''' <summary>
    ''' Thresholds compared with DRockCutHeight in DrawImplement. Above 8 selects CW2, and above 16
    ''' selects CW3 for a single-point ditch.
    ''' </summary>
    Const Height1Default As Double = 8
    Const Height2Default As Double = 16
    ''' <summary>
    ''' Projection slope passed to IntersectSurface for the three rock checks at points 7, 8 and 9.
    ''' </summary>
    Const RockCheckSlopeDefault As Double = 4
    Const SurfacesDefault As String = ""
    Const DefaultSlopeDefault As Double = -0.02
    Const Gran1DepthDefault As Double = 0.15
    Const Gran2DepthDefault As Double = 0.15
    Const Gran3DepthDefault As Double = 0.3
    ''' <summary>
    ''' A comma-separated list. Each non-blank entry is added as a code on the daylight point.
    ''' </summary>
    Const ToeCodesDefault As String = "PTC,PTO"
    Const UseSuperelevationDefault As Integer = 0
    Const SlopeDirectionDefault As Integer = 0
    ''' <summary>
    ''' A string of Y/N flags. DrawImplement passes it to BCCommon.SideSlopeDraw and reads positions
    ''' 7 to 11 itself for the DitchIn, DitchOut, PBC, PTC and PTO labels. Shorter strings are
    ''' padded with N.
    ''' </summary>
    Const PointLabelTogglesDefault As String = "NNYNYNYYYYYY"
    Const SubgradeDefaultSlopeDefault As Double = -0.03
    ''' <summary>
    ''' Passed to BCCommon.GetSubgradeSuper. In layout mode only its zero test matters: zero copies
    ''' the lane slope onto the subgrade.
    ''' </summary>
    Const SubgradeSuperelevationDefault As Integer = 3
    Const SubgradeUseSuperelevationDefault As Integer = 0

    ''' <summary>
    ''' The Rock Surface, A1, A2 and A3 names and the Ditch Offset and Ditch Elevation names must
    ''' match the strings that DrawImplement uses to look up pzc, pOtgc and ptc. A renamed key makes
    ''' that lookup throw, and the surface or target is then skipped.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        ' The base call runs first, so the names it registers sit in the same collection ahead of
        ' these.
        MyBase.GetLogicalNamesImplement(corridorState)

        Dim pl As ParamLong

        Dim p As ParamLongCollection = corridorState.ParamsLong

        pl = p.Add("Rock Surface", ParamLogicalNameType.Surface)
        pl.DisplayName = "Rock Surface"

        pl = p.Add("Rock Surface A1", ParamLogicalNameType.Surface)
        pl.DisplayName = "Rock Surface A1"

        pl = p.Add("Rock Surface A2", ParamLogicalNameType.Surface)
        pl.DisplayName = "Rock Surface A2"

        pl = p.Add("Rock Surface A3", ParamLogicalNameType.Surface)
        pl.DisplayName = "Rock Surface A3"

        pl = p.Add("Subgrade Alignment", ParamLogicalNameType.OffsetTarget)
        pl.DisplayName = "Subgrade Alignment"

        pl = p.Add("Ditch Offset", ParamLogicalNameType.OffsetTarget)
        pl.DisplayName = "Ditch Offset"

        pl = p.Add("Ditch Elevation", ParamLogicalNameType.ElevationTarget)
        pl.DisplayName = "Ditch Elevation"

    End Sub

    ''' <summary>
    ''' Registers every input under the key that DrawImplement reads with GetParameter and saves
    ''' again at the end. A key spelled differently in either place silently falls back to the
    ''' default.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        Dim p1 As ParamLong
        Dim pD As ParamDoubleCollection = corridorState.ParamsDouble
        Dim pL As ParamLongCollection = corridorState.ParamsLong
        Dim pS As ParamStringCollection = corridorState.ParamsString

        pL.Add("Side", SideDefault)
        pD.Add("Gran12S", Gran12SlopeDefault)
        pD.Add("Gran3S", Gran3SlopeDefault)
        pD.Add("ForeSlope", ForeSlopeDefault)
        pD.Add("DitchDepth", DitchDepthDefault)
        p1 = pL.Add("DitchType", DitchTypeDefault)
        pD.Add("IDW", IDWDefault)
        pD.Add("ODW", ODWDefault)
        pD.Add("IDS", IDSDefault)
        pL.Add("BMode", DaylightDefault)
        pD.Add("BKS", BackSlopeDefault)
        pS.Add("ToeCodes", ToeCodesDefault)
        p1 = pL.Add("RockHeightCheck", RockCheckDefault)
        pD.Add("RockHeight1", Height1Default)
        pD.Add("RockHeight2", Height2Default)
        pD.Add("RockCheckSlope", RockCheckSlopeDefault)
        pD.Add("CW1", Catch1Default)
        pD.Add("CW2", Catch2Default)
        pD.Add("CW3", Catch3Default)
        pD.Add("DefaultSlope", DefaultSlopeDefault)
        pD.Add("Gran1Depth", Gran1DepthDefault)
        pD.Add("Gran2Depth", Gran2DepthDefault)
        pD.Add("Gran3Depth", Gran3DepthDefault)
        pL.Add("UseSuperelevation", UseSuperelevationDefault)
        pL.Add("SlopeDirection", SlopeDirectionDefault)
        pS.Add("PointLabelToggles", PointLabelTogglesDefault)
        pD.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        pL.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
        pL.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)
    End Sub

    ' C Versions < 1.1 may not have parameter string defined.  The following is necessary when testing to see if they do.
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object) As Object
        ' The result is primed with vDefault, and oParams is typed Object, so Value is late-bound
        ' and works on the long, double and string collections alike. Any exception from a missing
        ' key or a failed conversion keeps the default. For example, a corridor without ToeCodes
        ' yields "PTC,PTO".
        GetParameter = vDefault
        Try
            GetParameter = oParams.Value(sParamID)
        Catch ex As Exception
            GetParameter = vDefault
        End Try
    End Function

    ''' <summary>
    ''' Reads and validates the parameters, resolves slopes and targets, and draws the side slope.
    ''' It then positions points 8 and 9, samples rock to adjust them, adds the ditch points and
    ''' links, and builds the backslope. Points and links are added only after the two ordering
    ''' checks pass. Several early Exit Sub paths leave the section with the side slope alone, or
    ''' with nothing at all in layout mode.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        ' +1 or -1 multiplier applied to every outward run, so one set of formulas serves both
        ' sides.
        Dim WInDir As Double

        Dim pointTargetExists As Boolean
        Dim elevationTargetExists As Boolean

        Dim ditchElevationTarget As Double
        Dim targetStation As Double
        Dim targetOffset As Double

        Dim bForce3 As Boolean
        Dim bLabelPTC As Boolean
        Dim bLabelPBC As Boolean
        Dim bLabelDitchIn As Boolean
        Dim bLabelDitchOut As Boolean
        Dim bLabelPTO As Boolean

        Dim returnPoint As PointInMem
        Dim DTargetOffset As Double
        Dim alignmentId As ObjectId
        Dim alignTemp As Autodesk.Civil.DatabaseServices.Alignment

        Dim DLaneSlope As Double
        Dim Sde As Long
        Dim GranWd12S As Double
        Dim GranWd3S As Double
        Dim DDepth As Double
        Dim DFSlope As Double
        Dim DBSlope As Double
        Dim DODW As Double
        Dim DIDS As Double
        Dim DesSlp As Double
        Dim SGradeSlp As Double
        Dim Gran1D As Double
        Dim Gran2D As Double
        Dim Gran3D As Double
        Dim SESlpDir As Long

        Dim OffTarIn As Double
        Dim DitUse As Long
        Dim DIDW As Double
        Dim DBMode As Long
        Dim Btoe As String
        Dim UseRock As Long
        Dim DRockHeight1 As Double
        Dim DRockHeight2 As Double
        Dim Rck1C As Double
        Dim RockSl As Double
        Dim DCatch1 As Double
        Dim DCatch2 As Double
        Dim DCatch3 As Double
        Dim SG1SupE As Long
        Dim PointLabelToggles As String
        Dim VerNo As String
        Dim SubgradeSupE As Long
        Dim SubgradeUseSuperElevation As Long

        ' These local constants shadow the class constants with equal values. They are the
        ' fallbacks for GetParameter and the replacements when validation rejects an input.
        Const SideDefault As Integer = 0
        Const Gran12SlopeDefault As Double = 1 / 2
        Const Gran3SlopeDefault As Double = 1 / 2
        Const ForeSlopeDefault As Double = 1 / 2
        Const DitchDepthDefault As Double = 3 / 10
        Const DitchTypeDefault As Integer = 1
        Const IDWDefault As Double = 1.25
        Const ODWDefault As Double = 2.75
        Const IDSDefault As Double = 1 / 20
        Const DaylightDefault As Integer = 0
        Const BackSlopeDefault As Double = 1 / 3
        Const RockCheckDefault As Integer = 1
        Const Catch1Default As Double = 3
        Const Catch2Default As Double = 4
        Const Catch3Default As Double = 5
        Const Height1Default As Double = 8
        Const Height2Default As Double = 16
        Const RockCheckSlopeDefault As Double = 4
        Const DefaultSlopeDefault As Double = -2 / 100
        Const Gran1DepthDefault As Double = 0.15
        Const Gran2DepthDefault As Double = 0.15
        Const Gran3DepthDefault As Double = 0.3
        Const ToeCodesDefault As String = "PTC,PTO"
        Const UseSuperelevationDefault As Integer = 0
        Const SlopeDirectionDefault As Integer = 0
        Const PointLabelTogglesDefault As String = "NNYNYNYYYYYY"
        Const SubgradeDefaultSlopeDefault As Double = -0.03
        Const SubgradeSuperelevationDefault As Integer = 3
        Const SubgradeUseSuperelevationDefault As Integer = 0

        Dim ptc As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim pOtgc As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim PDc As ParamDoubleCollection = corridorState.ParamsDouble
        Dim Plc As ParamLongCollection = corridorState.ParamsLong
        Dim pzc As ParamSurfaceCollection = corridorState.ParamsSurface
        Dim PStrc As ParamStringCollection = corridorState.ParamsString
        Dim PtsC As PointCollection = corridorState.Points
        Dim LnksC As LinkCollection = corridorState.Links
        Dim ShpsC As ShapeCollection = corridorState.Shapes
        Dim db As Database = HostApplicationServices.WorkingDatabase
        Dim tm As TransactionManager = db.TransactionManager

        ' Parsed with Val further down. Above 1.01 the ToeCodes input is read, and below 1.1 the
        ' toe codes are rebuilt from the PTC/PTO label flags.
        VerNo = Utilities.GetVersion(corridorState)

        Sde = GetParameter(Plc, "Side", SideDefault)
        GranWd12S = GetParameter(PDc, "Gran12S", Gran12SlopeDefault)
        GranWd3S = GetParameter(PDc, "Gran3S", Gran3SlopeDefault)
        DFSlope = GetParameter(PDc, "ForeSlope", ForeSlopeDefault)
        DDepth = GetParameter(PDc, "DitchDepth", DitchDepthDefault)
        DitUse = GetParameter(Plc, "DitchType", DitchTypeDefault)
        ' DIDW is the normal flat-bottom width and DODW the wider one used for high rock cuts;
        ' both are saved back under their own keys.
        DIDW = GetParameter(PDc, "IDW", IDWDefault)
        DODW = GetParameter(PDc, "ODW", ODWDefault)
        DIDS = GetParameter(PDc, "IDS", IDSDefault)
        DBMode = GetParameter(Plc, "BMode", DaylightDefault)
        DBSlope = GetParameter(PDc, "BKS", BackSlopeDefault)
        Btoe = ToeCodesDefault
        ' With older versions Btoe keeps "PTC,PTO" even if a ToeCodes value exists.
        If (Val(VerNo) > 1.01) Then Btoe = GetParameter(PStrc, "ToeCodes", ToeCodesDefault)
        UseRock = GetParameter(Plc, "RockHeightCheck", RockCheckDefault)
        DRockHeight1 = GetParameter(PDc, "RockHeight1", Height1Default)
        DRockHeight2 = GetParameter(PDc, "RockHeight2", Height2Default)
        RockSl = GetParameter(PDc, "RockCheckSlope", RockCheckSlopeDefault)
        ' CW1 is the catch width for a low rock cut, CW2 for the middle band, and CW3 for cuts
        ' above RockHeight2. Keep these in step with the save block at the end.
        DCatch1 = GetParameter(PDc, "CW1", Catch1Default)
        DCatch2 = GetParameter(PDc, "CW2", Catch2Default)
        DCatch3 = GetParameter(PDc, "CW3", Catch3Default)
        DesSlp = GetParameter(PDc, "DefaultSlope", DefaultSlopeDefault)
        Gran1D = GetParameter(PDc, "Gran1Depth", Gran1DepthDefault)
        Gran2D = GetParameter(PDc, "Gran2Depth", Gran2DepthDefault)
        Gran3D = GetParameter(PDc, "Gran3Depth", Gran3DepthDefault)
        SG1SupE = GetParameter(Plc, "UseSuperelevation", UseSuperelevationDefault)
        SESlpDir = GetParameter(Plc, "SlopeDirection", SlopeDirectionDefault)
        PointLabelToggles = GetParameter(PStrc, "PointLabelToggles", PointLabelTogglesDefault)
        SGradeSlp = GetParameter(PDc, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        SubgradeSupE = GetParameter(Plc, "SubgradeSuperelevation", SubgradeSuperelevationDefault)
        SubgradeUseSuperElevation = GetParameter(Plc, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        'ERROR CHECKING

        BCCommon.SetBCLaneCodes() ' force default values

        ' Only negative depths are rejected; zero is accepted. Each rejected value is passed to
        ' RecordError and replaced by its default, and drawing continues.
        If (Gran1D < 0.0) Then
            Utilities.RecordError(corridorState, CorridorError.InvalidParamValue, "Gran1Depth", SASName)
            Gran1D = Gran1DepthDefault
        End If
        If (Gran2D < 0.0) Then
            Utilities.RecordError(corridorState, CorridorError.InvalidParamValue, "Gran2Depth", SASName)
            Gran2D = Gran2DepthDefault
        End If
        If (Gran3D < 0.0) Then
            Utilities.RecordError(corridorState, CorridorError.InvalidParamValue, "Gran3Depth", SASName)
            Gran3D = Gran3DepthDefault
        End If
        If (DDepth < 0.0) Then
            Utilities.RecordError(corridorState, CorridorError.InvalidParamValue, "DitchDepth", SASName)
            DDepth = DitchDepthDefault
        End If
        If (DIDW < 0.0) Then
            Utilities.RecordError(corridorState, CorridorError.InvalidParamValue, "IDW", SASName)
            DIDW = IDWDefault
        End If
        If (DODW < 0.0) Then
            Utilities.RecordError(corridorState, CorridorError.InvalidParamValue, "ODW", SASName)
            DODW = ODWDefault
        End If

        WInDir = 1.0
        ' Only the value 1 flips the side. Any other value, not just 0, draws with positive
        ' offsets.
        If Sde = 1 Then WInDir = -1.0

        ' SDS flips the lane and subgrade cross slopes when SlopeDirection is 1. A DefaultSlope of
        ' -0.02 then becomes +0.02.
        Dim SDS As Double = 1.0
        If SESlpDir.Equals(1) Then SDS = -1.0

        ' alignTemp stays Nothing unless the superelevation lookup opens the alignment.
        ' GetSubgradeSuper receives it either way.
        alignTemp = Nothing
        returnPoint = New PointInMem
        ' Fills alignmentId and returnPoint with the origin station, offset and elevation. Every
        ' relative Xint/Yint value is later added to these.
        Utilities.GetAlignmentAndOrigin(corridorState, alignmentId, returnPoint)

        Dim DSubgradeSlope As Double
        ' Starts at the class default. Both branches below overwrite it before it is used.
        DSubgradeSlope = SubgradeDefaultSlopeDefault

        'If offset target exists at input then its called in shaping mode=2, so we can use additional resources below
        'If offset target is not set at input then the drawing is being done in layout or insertion mode, call from the AutoCAD command line
        If corridorState.Mode = 1 Then ' check for layout mode
            'If in layout mode then
            If (Gran1D + Gran2D + Gran3D) = 0.0 Then
                ' With all three layer depths zero there is nothing to draw, so the method returns
                ' before any point is added.
                Utilities.RecordWarning(corridorState, CorridorError.None, "Side slope materials have no depth", SASName)
                Exit Sub
            End If
            ' Layout mode has no alignment data, so the design slope is used directly. With
            ' SubgradeSuperelevation 0 the subgrade follows it; any other value uses
            ' SubgradeDefaultSlope.
            DLaneSlope = DesSlp * SDS
            If SubgradeSupE = 0 Then
                DSubgradeSlope = DLaneSlope
            Else
                DSubgradeSlope = SGradeSlp * SDS
            End If
        Else

            ' Nothing until the lookup succeeds. A missing Ditch Offset target throws into the
            ' empty Catch, which leaves pointTargetExists False.
            Dim offImp As WidthOffsetTarget = Nothing
            Dim slpElevTar As SlopeElevationTarget

            Try
                offImp = pOtgc.Value("Ditch Offset")
                ' OffTarIn receives the target offset measured like returnPoint.Offset. A False
                ' return only records a warning, and the ditch then falls back to elevation or
                ' default sizing.
                If Utilities.CalcAlignmentOffsetToThisAlignment(alignmentId, returnPoint.Station, offImp, Utilities.GetSide(Sde), OffTarIn, targetStation, targetOffset) Then

                    ' A target on the inner side of the origin stops the draw. For example, on
                    ' side 0 an origin at 5.0 with a target at 3.0 passes NoConvergence to
                    ' RecordError and exits before any point is added.
                    If (((OffTarIn > returnPoint.Offset) And (Sde = 1)) Or ((OffTarIn < returnPoint.Offset) And (Sde = 0))) Then
                        Utilities.RecordError(corridorState, CorridorError.NoConvergence, "Ditch offset target", SASName)
                        Exit Sub
                    End If

                    ' DTargetOffset is a signed horizontal offset from the origin. The sign follows the side: an
                    ' origin at 5.0 and a target at 12.0 on the right give 7.0, while a left-side target 7.0
                    ' further out gives -7.0.
                    DTargetOffset = Math.Abs(OffTarIn - returnPoint.Offset) * WInDir

                    pointTargetExists = True
                Else
                    Utilities.RecordWarning(corridorState, CorridorError.TargetPointNotDefined, "Ditch Offset", SASName)

                End If
            Catch
            End Try

            ' Without superelevation the design slope is used unchanged. In the other branch
            ' DesSlp is set first, so a failed alignment open or lookup keeps it.
            If (SG1SupE = 0) Then
                DLaneSlope = DesSlp
            Else
                DLaneSlope = DesSlp
                Try
                    alignTemp = CType(tm.GetObject(alignmentId, OpenMode.ForRead, False), Autodesk.Civil.DatabaseServices.Alignment)
                    ' Values 1 to 8 each pick one superelevation segment. Any other value leaves
                    ' DLaneSlope at DesSlp.
                    Select Case SG1SupE
                        Case 1
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                        Case 2
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                        Case 3
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                        Case 4
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                        Case 5
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                        Case 6
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                        Case 7
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)
                        Case 8
                            DLaneSlope = alignTemp.GetCrossSlopeAtStation(returnPoint.Station, SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                    End Select
                Catch
                End Try
            End If

            ' Subgrade Superelevation
            DSubgradeSlope = BCCommon.GetSubgradeSuper(SubgradeSupE, SubgradeUseSuperElevation, DLaneSlope, SGradeSlp, DesSlp, alignTemp, returnPoint.Station, corridorState, tm, SASName)

            ' The sign is applied after both slopes are final, so superelevated and default slopes
            ' flip together.
            DLaneSlope = DLaneSlope * SDS
            DSubgradeSlope = DSubgradeSlope * SDS

            'PROFILE TARGET TYPES

            Try
                ' The elevation is stored relative to the origin. A target at 102.0 with the
                ' origin at 100.5 gives 1.5. A missing target throws into the outer Catch, and a
                ' failed GetElevation only records a warning.
                slpElevTar = ptc.Value("Ditch Elevation")
                Try
                    ditchElevationTarget = slpElevTar.GetElevation(alignmentId, returnPoint.Station, Utilities.GetSide(Sde)) - returnPoint.Elevation
                    elevationTargetExists = True
                Catch
                    Utilities.RecordWarning(corridorState, CorridorError.TargetPointNotDefined, "Ditch Elevation", SASName)
                End Try
            Catch

            End Try
        End If


        ' The index slots match the Xint/Yint slots. BCCommon.SideSlopeDraw fills the lower PtId
        ' slots, and this method adds 8 to 11.
        Dim PtId(11) As Point
        Dim LkId(13) As Link
        Dim ShId(3) As Autodesk.Civil.DatabaseServices.Shape
        Dim LkId2(1) As Point
        Dim Xint(11) As Double
        Dim Yint(11) As Double
        Dim WdthITC As Double
        Dim DDitchWidth As Double
        Dim iBackStart As Integer
        Dim bForce1 As Boolean
        Dim bForce2 As Boolean
        Dim iDaylightSurface As Integer
        Dim DRockCutHeight As Double
        Dim Rck2C As Double
        Dim Rck3C As Double
        Dim RckSrf1 As Double
        Dim RckSrf2 As Double
        Dim RckSrf3 As Double
        Dim DDaylightElev As Double
        Dim bBreakAtToe As Boolean
        Dim bFlatBack As Boolean
        Dim bDBFound As Boolean
        Dim bDBBreak As Boolean
        Dim ToeList() As String
        Dim ISub As Integer

        Dim InPt As PointInMem
        Dim RockId As ObjectId
        Dim PtRock As IPoint
        Dim bRockFound3 As Boolean
        Dim bRockFound1 As Boolean
        Dim bRockFound2 As Boolean

        ' Padding with N guarantees the Substring calls up to index 11 stay in range. "NNY"
        ' becomes "NNYNNNNNNNNN".
        If PointLabelToggles.Length < 12 Then
            PointLabelToggles = PointLabelToggles + StrDup(12 - PointLabelToggles.Length, "N"c)
        End If

        ' SideSlopeCalc fills the layer coordinates in Xint/Yint and SideSlopeDraw adds their
        ' points to PtId. Both must run before Xint(1) and the shoulder slots are read below.
        BCCommon.SideSlopeCalc(Xint, Yint, Gran1D, Gran2D, Gran3D, 0, WInDir, DLaneSlope, GranWd12S, GranWd3S, DSubgradeSlope, SESlpDir.Equals(1))
        BCCommon.SideSlopeDraw(PtsC, LnksC, ShpsC, PtId, LkId, ShId, Xint, Yint, Gran1D, Gran2D, Gran3D, False, 0, PointLabelToggles)

        Dim Shlder As Integer
        ' The shoulder is the outermost layer with depth: slot 3 when Gran2 and Gran3 are both
        ' zero, 5 when only Gran3 is zero, otherwise 7. Copying it into slot 7 lets the ditch code
        ' always read slot 7, while Shlder keeps the real PtId index for the first link.
        Xint(7) = Xint(If((Gran3D + Gran2D) = 0.0, 3, If(Gran3D = 0.0, 5, 7)))
        Yint(7) = Yint(If((Gran3D + Gran2D) = 0.0, 3, If(Gran3D = 0.0, 5, 7)))
        Shlder = If((Gran3D + Gran2D) = 0.0, 3, If(Gran3D = 0.0, 5, 7))

        ' Projects the foreslope 100 units out from the shoulder. At ForeSlope 0.5 this point sits
        ' 50 below it.
        Xint(0) = Xint(7) + WInDir * 100.0
        Yint(0) = Yint(7) - (100.0 * DFSlope)

        ' Horizontal distance from the first side-slope point to the shoulder. The catch widths
        ' are measured from Xint(1), so this is subtracted to get the foreslope run.
        WdthITC = Math.Abs(Xint(7) - Xint(1))
        ' DDitchWidth is the width from Xint(1) to the ditch bottom when the foreslope falls exactly
        ' DDepth. For example, WdthITC 2.0, DDepth 0.3 and ForeSlope 0.5 give 2.6.
        DDitchWidth = DDepth / DFSlope + WdthITC

        ' Elevation target alone: the foreslope runs down to the target. With Yint(7) -0.6, a
        ' target of -1.2 and ForeSlope 0.5, the run is 1.2. A flat bottom then adds IDW at the IDS
        ' fall.
        If elevationTargetExists.Equals(True) And pointTargetExists.Equals(False) Then
            If ditchElevationTarget < Yint(7) Then
                Xint(8) = Xint(7) + (WInDir * ((Yint(7) - ditchElevationTarget) / DFSlope))
                Yint(8) = ditchElevationTarget
                If DitUse = 1 Then
                    Xint(9) = Xint(8)
                    Yint(9) = Yint(8)
                Else
                    Xint(9) = Xint(8) + (WInDir * DIDW)
                    Yint(9) = Yint(8) - (DIDW * DIDS)
                End If
            Else
                ' A target at or above the shoulder gives a zero-depth ditch anchored on the
                ' shoulder.
                Xint(8) = Xint(7)
                Yint(8) = Yint(7)
                Utilities.RecordInfo(corridorState, CorridorError.None, "Inside ditch point target elevation is at or above the subgrade shoulder(PSS) elevation, ditch depth has been set at zero", SASName)
                If DitUse = 1 Then
                    Xint(9) = Xint(8)
                    Yint(9) = Yint(8)
                ElseIf DitUse = 2 Then
                    Xint(9) = Xint(8) + (WInDir * DIDW)
                    Yint(9) = Yint(8) - (DIDW * DIDS)
                End If
            End If
        End If

        ' Offset target alone: it must lie outward of the shoulder along WInDir, otherwise the
        ' ditch collapses onto the shoulder below.
        If pointTargetExists.Equals(True) And elevationTargetExists.Equals(False) Then
            If (DTargetOffset * WInDir) > (Xint(7) * WInDir) Then

                If DitUse.Equals(1) Then
                    Xint(8) = DTargetOffset
                    ' Multiplying by WInDir makes the run positive on either side. With WInDir -1,
                    ' Xint(7) -2 and a target at -4, the run is (-4 + 2) * -1 = 2, so the drop is
                    ' 1.0 at ForeSlope 0.5.
                    Yint(8) = Yint(7) - ((DTargetOffset - Xint(7)) * DFSlope * WInDir)
                    Xint(9) = Xint(8)
                    Yint(9) = Yint(8)
                Else
                    If DitUse.Equals(2) Then
                        ' For a flat bottom the depth stays at DitchDepth and the offset target
                        ' fixes only the outside bottom point. A target at or inside point 8 gives
                        ' zero width.
                        Xint(8) = Xint(7) + WInDir * DDepth / DFSlope
                        Yint(8) = Yint(7) - DDepth
                        If (DTargetOffset * WInDir) > (Xint(8) * WInDir) Then
                            Xint(9) = DTargetOffset
                            Yint(9) = Yint(8) - ((DTargetOffset - Xint(8)) * DIDS * WInDir)
                        Else
                            Utilities.RecordInfo(corridorState, CorridorError.None, "Ditch width is zero, due to offset target being at or inside the first ditch point", SASName)
                            Xint(9) = Xint(8)
                            Yint(9) = Yint(8)
                        End If
                    End If
                End If
            Else
                If DitUse.Equals(1) Then
                    Utilities.RecordInfo(corridorState, CorridorError.None, "Ditch depth below PSS is zero, due to offset target being at or inside the PSS point", SASName)
                Else
                    Utilities.RecordInfo(corridorState, CorridorError.None, "Ditch depth below PSS and ditch width are zero, due to offset target being at or inside the PSS point", SASName)
                End If
                ' Both ditch points collapse onto the shoulder. The later ordering checks then
                ' pass with zero runs.
                Xint(8) = Xint(7)
                Yint(8) = Yint(7)
                Xint(9) = Xint(8)
                Yint(9) = Yint(8)
            End If
        End If

        ' Both targets: a single-point ditch takes the offset and elevation directly. A flat
        ' bottom takes its inside point from the elevation along the foreslope and its outside
        ' point from the offset.
        If pointTargetExists.Equals(True) And elevationTargetExists.Equals(True) Then
            If DitUse = 1 Then
                Xint(8) = DTargetOffset
                Yint(8) = ditchElevationTarget
                ' Rejects a target point inward of or above the shoulder and falls back to the
                ' shoulder. The foreslope between shoulder and point is then whatever the two
                ' targets imply, not ForeSlope.
                If (Xint(8) * WInDir) <= (Xint(7) * WInDir) Or Yint(8) > Yint(7) Then
                    Utilities.RecordInfo(corridorState, CorridorError.None, "Offset and/or elevation targets are at, above, or inside the PSS point, ditch depth is set at zero", SASName)
                    Xint(8) = Xint(7)
                    Yint(8) = Yint(7)
                End If
                Xint(9) = Xint(8)
                Yint(9) = Yint(8)
            ElseIf DitUse = 2 Then
                If ditchElevationTarget < Yint(7) Then
                    Xint(8) = Xint(7) + (WInDir * ((Yint(7) - ditchElevationTarget) / DFSlope))
                    Yint(8) = ditchElevationTarget
                Else
                    Utilities.RecordInfo(corridorState, CorridorError.None, "Inside ditch point target elevation is at or above the subgrade shoulder(PSS) elevation, ditch depth has been set at zero", SASName)
                    Xint(8) = Xint(7)
                    Yint(8) = Yint(7)
                End If

                If (DTargetOffset * WInDir) > (Xint(8) * WInDir) Then
                    Xint(9) = DTargetOffset
                    Yint(9) = Yint(8) - ((DTargetOffset - Xint(8)) * DIDS * WInDir)
                Else
                    Utilities.RecordInfo(corridorState, CorridorError.None, "Ditch width is zero, due to offset target being at or inside the first ditch point", SASName)
                    Xint(9) = Xint(8)
                    Yint(9) = Yint(8)
                End If
            End If
        End If

        ' No targets: a single-point ditch uses the CW1 catch width, and a flat bottom uses
        ' DitchDepth and IDW. With depth 0.3 and ForeSlope 0.5 the inside point is 0.6 out and 0.3
        ' down, and the outside point is 1.25 further and 0.0625 lower.
        If pointTargetExists.Equals(False) And elevationTargetExists.Equals(False) Then
            If DitUse = 1 Then
                ' Math.Max keeps the catch width no narrower than DDitchWidth, so the ditch is at
                ' least DDepth deep. For example, CW1 3.0 and WdthITC 2.0 give a run of 1.0 and,
                ' at ForeSlope 0.5, a drop of 0.5.
                Xint(8) = Xint(7) + (WInDir * (Math.Max(DCatch1, DDitchWidth) - WdthITC))
                Yint(8) = Yint(7) - ((Math.Max(DCatch1, DDitchWidth) - WdthITC) * DFSlope)
                Xint(9) = Xint(8)
                Yint(9) = Yint(8)
            Else
                If DitUse = 2 Then
                    Xint(8) = Xint(7) + WInDir * DDepth / DFSlope
                    Yint(8) = Yint(7) - DDepth
                    Xint(9) = Xint(8) + (WInDir * DIDW)
                    Yint(9) = Yint(8) - (DIDW * DIDS)
                End If
            End If
        End If

        ' Guards against point 8 falling inward of the shoulder, which targets can cause. The
        ' method returns with only the side slope drawn, and the info message is recorded only in
        ' mode 2.
        If (WInDir * (Xint(8) - Xint(7))) < 0.0 Then
            If corridorState.Mode = 2 Then Utilities.RecordInfo(corridorState, CorridorError.None, "Inside ditch point offset is less than subgrade shoulder(PSS) offset", SASName)
            Exit Sub
        End If

        ' Same guard for the outside bottom point falling inward of the inside point.
        If (WInDir * (Xint(9) - Xint(8))) < 0.0 Then
            If corridorState.Mode = 2 Then Utilities.RecordInfo(corridorState, CorridorError.None, "Outside ditch point offset is less than inside ditch point offset", SASName)
            Exit Sub
        End If

        ' satisfied
        Rck1C = returnPoint.Elevation + Yint(7)
        Rck2C = returnPoint.Elevation + Yint(8)
        Rck3C = returnPoint.Elevation + Yint(9)
        RckSrf1 = Rck1C + 1
        RckSrf2 = Rck2C + 1
        RckSrf3 = Rck3C + 1
        bForce1 = True
        bForce2 = True
        bForce3 = True

        bRockFound1 = False
        bRockFound2 = False
        bRockFound3 = False

        'GET SURFACE INTERSECTIONS
        'Rock line checks
        bLabelDitchIn = If(PointLabelToggles.Substring(7, 1).ToUpper().Equals("Y"), True, False)
        bLabelDitchOut = If(PointLabelToggles.Substring(8, 1).ToUpper().Equals("Y"), True, False)
        bLabelPBC = If(PointLabelToggles.Substring(9, 1).ToUpper().Equals("Y"), True, False)
        bLabelPTC = If(PointLabelToggles.Substring(10, 1).ToUpper().Equals("Y"), True, False)
        bLabelPTO = If(PointLabelToggles.Substring(11, 1).ToUpper().Equals("Y"), True, False)

        ' For versions below 1.1, PTC on alone gives "PTC", PTO on alone gives "PTO", and both off
        ' gives none. Both on keeps Btoe as it was.
        If Val(VerNo) < 1.1 Then
            If bLabelPTC And bLabelPTO = False Then
                Btoe = "PTC"
            End If
            If bLabelPTO And bLabelPTC = False Then
                Btoe = "PTO"
            End If
            If bLabelPTC = False And bLabelPTO = False Then
                Btoe = ""
            End If
        End If

        InPt = New PointInMem
        Dim iRockSurface As Integer

        ' Tries the four rock surfaces in order: Rock Surface, A1, A2, A3. For each design point
        ' it keeps the highest elevation found across all of them. Layout mode skips sampling, so
        ' the 1-above defaults stand.
        For iRockSurface = 1 To 4
            If corridorState.Mode = 1 Then Exit For
            ' A surface parameter that is not set throws here, and only that surface is skipped.
            Try
                Select Case iRockSurface
                    Case 3 : RockId = pzc.Value("Rock Surface A2")
                    Case 2 : RockId = pzc.Value("Rock Surface A1")
                    Case 1 : RockId = pzc.Value("Rock Surface")
                    Case Else : RockId = pzc.Value("Rock Surface A3")
                End Select

                'Top point surface intersection
                Try
                    InPt.Station = returnPoint.Station
                    InPt.Offset = returnPoint.Offset + Xint(7)
                    InPt.Elevation = returnPoint.Elevation + Yint(7)

                    ' Searches from the shoulder point toward the side given by Sde at
                    ' RockCheckSlope. A hit replaces the stored value only if it is the first or
                    ' is higher than the one kept.
                    PtRock = corridorState.IntersectSurface(RockId, alignmentId, InPt, If(Sde.Equals(1), False, True), RockSl)
                    If PtRock IsNot Nothing AndAlso (bRockFound1 = False Or bRockFound1 And (PtRock.Elevation > RckSrf1)) Then
                        RckSrf1 = PtRock.Elevation
                        bRockFound1 = True
                    End If
                Catch
                End Try

                'Ditch bottom inside point surface intersection
                Try
                    InPt.Station = returnPoint.Station
                    InPt.Offset = returnPoint.Offset + Xint(8)
                    InPt.Elevation = returnPoint.Elevation + Yint(8)
                    PtRock = corridorState.IntersectSurface(RockId, alignmentId, InPt, If(Sde.Equals(1), False, True), RockSl)
                    If PtRock IsNot Nothing AndAlso (bRockFound2 = False Or bRockFound2 And (PtRock.Elevation > RckSrf2)) Then
                        RckSrf2 = PtRock.Elevation
                        bRockFound2 = True
                    End If
                Catch
                End Try

                ' A single-point ditch has coincident points 8 and 9, so the inside result is
                ' reused instead of intersecting twice.
                If DitUse = 1 Then
                    RckSrf3 = RckSrf2
                    bRockFound3 = bRockFound2
                Else
                    'Ditch bottom outside point surface intersection
                    Try
                        InPt.Station = returnPoint.Station
                        InPt.Offset = returnPoint.Offset + Xint(9)
                        InPt.Elevation = returnPoint.Elevation + Yint(9)
                        PtRock = corridorState.IntersectSurface(RockId, alignmentId, InPt, If(Sde.Equals(1), False, True), RockSl)
                        If PtRock IsNot Nothing AndAlso (bRockFound3 = False Or bRockFound3 And (PtRock.Elevation > RckSrf3)) Then
                            RckSrf3 = PtRock.Elevation
                            bRockFound3 = True
                        End If
                    Catch
                    End Try
                End If
            Catch
            End Try
        Next

        ' True where rock lies above the design point.
        bForce1 = (Rck1C < RckSrf1)
        bForce2 = (Rck2C < RckSrf2)
        bForce3 = (Rck3C < RckSrf3)
        ' Rock height above the inside ditch bottom, taken at the outside point. Rock at 112.5
        ' over a bottom at 100.0 gives 12.5: above RockHeight1 (8) but not RockHeight2 (16), so a
        ' single-point ditch takes CW2.
        DRockCutHeight = RckSrf3 - Rck2C

        ' Rock-based resizing applies to a single-point ditch only with no targets, and to a flat
        ' bottom only without an offset target. Target-driven positions are otherwise kept.
        If DitUse = 1 Then
            If pointTargetExists.Equals(False) And elevationTargetExists.Equals(False) Then
                If DRockCutHeight > DRockHeight2 Then
                    Xint(8) = Xint(7) + (WInDir * ((Math.Max(DCatch3, DDitchWidth)) - WdthITC))
                    Yint(8) = Yint(7) - ((Math.Max(DCatch3, DDitchWidth) - WdthITC) * DFSlope)
                Else
                    If DRockCutHeight > DRockHeight1 Then
                        Xint(8) = Xint(7) + (WInDir * (Math.Max(DCatch2, DDitchWidth) - WdthITC))
                        Yint(8) = Yint(7) - ((Math.Max(DCatch2, DDitchWidth) - WdthITC) * DFSlope)
                    Else
                        Xint(8) = Xint(7) + (WInDir * (Math.Max(DCatch1, DDitchWidth) - WdthITC))
                        Yint(8) = Yint(7) - ((Math.Max(DCatch1, DDitchWidth) - WdthITC) * DFSlope)
                    End If
                End If
                Xint(9) = Xint(8)
                Yint(9) = Yint(8)
            End If
        Else
            If pointTargetExists.Equals(False) Then
                ' And binds tighter than Or, so ODW applies when the cut exceeds RockHeight1 with
                ' RockHeightCheck 1, or whenever it exceeds 10. A cut of 9 with RockHeightCheck 0
                ' keeps IDW, while 11 takes ODW either way.
                If DRockCutHeight > DRockHeight1 And UseRock = 1 Or DRockCutHeight > 10 Then
                    Xint(9) = Xint(8) + (WInDir * DODW)
                    Yint(9) = Yint(8) - (DODW * DIDS)
                Else
                    Xint(9) = Xint(8) + (WInDir * DIDW)
                    Yint(9) = Yint(8) - (DIDW * DIDS)
                End If
            End If
        End If

        If corridorState.Mode = 2 Then
            ' 0.299999 lets a depth of exactly 0.3 pass despite rounding. The messages are
            ' recorded only in mode 2.
            If (Yint(7) - Yint(8) < 0.299999) Then Utilities.RecordInfo(corridorState, CorridorError.None, "Rock ditch depth below subgrade shoulder may be insufficient, depth = " + (Yint(7) - Yint(8)).ToString("0.000") + ", standards requirement = 0.3m", SASName)
            If DitUse = 1 And (DRockCutHeight > 10) Then Utilities.RecordInfo(corridorState, CorridorError.None, "Rock cut height = " + (DRockCutHeight).ToString("0.000m") + ", exceeds 10.0m, a geotechnical review for remediation stabilization is required", SASName)
        End If

        If DitUse = 1 Or DitUse = 2 Then
            If DitUse = 1 Then
                ' The single point of a type 1 ditch carries the kPD2 code, the same code as the
                ' outside point of a type 2 ditch. The inside point of a type 2 ditch carries
                ' kPD1.
                PtId(8) = PtsC.Add(Xint(8), Yint(8), If(bLabelDitchIn, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD2), ""))
            Else
                PtId(8) = PtsC.Add(Xint(8), Yint(8), If(bLabelDitchIn, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD1), ""))
            End If

            'top Link
            LkId2(0) = PtId(Shlder)
            LkId2(1) = PtId(8)
            ' Starts at PtId(Shlder) rather than PtId(7), because the shoulder point was added by
            ' SideSlopeDraw under its own layer slot.
            LkId(10) = LnksC.Add(LkId2, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
            LkId(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
            LkId(10).Codes.Add("DitchIn")
        End If

        If DitUse = 2 Then
            PtId(9) = PtsC.Add(Xint(9), Yint(9), If(bLabelDitchOut, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD2), ""))
            'top Link
            LkId2(0) = PtId(8)
            LkId2(1) = PtId(9)
            LkId(11) = LnksC.Add(LkId2, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
            LkId(11).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
            LkId(11).Codes.Add("Ditch")

        Else
            ' For a single-point ditch a hidden point at the same spot still fills PtId(9).
            PtId(9) = PtsC.Add(Xint(9), Yint(9), "")
            PtId(9).IsHidden = True
        End If

        ' Do the ditchback

        If DBMode = 1 Then
            ' The backslope starts from the outermost ditch point, and a break point later moves
            ' the start to 10.
            If DitUse = 1 Then iBackStart = 8 Else iBackStart = 9
            bDBFound = False
            bDBBreak = False

            For iDaylightSurface = 1 To 4
                If corridorState.Mode = 1 Then
                    ' Layout mode builds a nominal backslope without surfaces. A zero backslope or
                    ' a run over 2.5 draws a flat 2.5 run. Otherwise it rises as far above the
                    ' shoulder as the ditch lies below it: with Yint(7) -0.6 and the ditch at
                    ' -1.2, Yint(11) is 0.0, and at 1/3 the run is 3.6.
                    bFlatBack = If(((Yint(11) - Yint(iBackStart)) / DBSlope) > 2.5, True, False)
                    If (DBSlope = 0) Or bFlatBack Then
                        Yint(11) = Yint(iBackStart)
                        Xint(11) = Xint(iBackStart) + WInDir * 2.5
                    Else
                        Yint(11) = Yint(7) - Yint(iBackStart) + Yint(7)
                        Xint(11) = Xint(iBackStart) + WInDir * (Yint(11) - Yint(iBackStart)) / DBSlope
                    End If
                    bDBFound = True
                    Exit For
                Else
                    Try
                        Select Case iDaylightSurface
                            Case 3 : RockId = pzc.Value("Rock Surface A2")
                            Case 2 : RockId = pzc.Value("Rock Surface A1")
                            Case 1 : RockId = pzc.Value("Rock Surface")
                            Case Else : RockId = pzc.Value("Rock Surface A3")
                        End Select
                        Try
                            InPt.Station = returnPoint.Station
                            InPt.Offset = returnPoint.Offset + Xint(iBackStart)
                            InPt.Elevation = returnPoint.Elevation + Yint(iBackStart)
                            ' Uses the backslope as projection slope. Among all surfaces the
                            ' highest daylight wins, and its offset and elevation are converted
                            ' back to origin-relative values.
                            PtRock = corridorState.IntersectSurface(RockId, alignmentId, InPt, Not (Sde = 1), DBSlope)
                            If PtRock IsNot Nothing AndAlso (bDBFound = False Or bDBFound And (PtRock.Elevation > DDaylightElev)) Then
                                DDaylightElev = PtRock.Elevation
                                bDBFound = True
                                Xint(11) = PtRock.Offset - returnPoint.Offset
                                Yint(11) = PtRock.Elevation - returnPoint.Elevation
                            End If
                        Catch
                        End Try
                    Catch
                    End Try
                End If
            Next

            If bDBFound Then
                ' Interpolates where the cut line crosses the shoulder elevation. From (3.0, -1.2)
                ' to daylight (6.0, 1.8) with the shoulder at -0.6, the fraction is 0.6 / 3.0 =
                ' 0.2, giving x 3.6.
                If Yint(11) > Yint(iBackStart) Then
                    Yint(10) = Yint(7)
                    Xint(10) = Xint(iBackStart) + (((Yint(10) - Yint(iBackStart)) / (Yint(11) - Yint(iBackStart))) * (Xint(11) - Xint(iBackStart)))
                    ' A crossing within 0.005 of daylight is merged into it and bBreakAtToe is set, so
                    ' the PBC code goes onto the toe point instead of a separate break point.
                    If (Math.Abs(Yint(10) - Yint(11)) < 0.005) And (Math.Abs(Xint(10) - Xint(11)) < 0.005) Then
                        Xint(10) = Xint(11)
                        Yint(10) = Yint(11)
                        bBreakAtToe = True
                    Else
                        ' A break point is made only when daylight is above the shoulder and the
                        ' ditch point below it. The cut link then starts from it (iBackStart = 10).
                        If (Yint(11) > Yint(7)) And (Yint(7) > Yint(iBackStart)) Then bDBBreak = True
                    End If
                End If
                If bDBBreak Then
                    PtId(10) = PtsC.Add(Xint(10), Yint(10), If(bLabelPBC, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC), ""))
                    ' Rock ditchback Contraint link
                    LkId2(0) = PtId(iBackStart)
                    LkId2(1) = PtId(10)
                    LkId(12) = LnksC.Add(LkId2, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    LkId(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    LkId(12).Codes.Add("DitchOut")
                    iBackStart = 10
                Else
                    ' Without a break, PtId(10) is still added hidden at the daylight point.
                    PtId(10) = PtsC.Add(Xint(11), Yint(11), "")
                    PtId(10).IsHidden = True
                End If

                PtId(11) = PtsC.Add(Xint(11), Yint(11), "")

                'Add Toe Point Codes
                Try
                    ' Blank entries from doubled commas are skipped, and TryAdd is used when
                    ' adding codes. Any exception while adding leaves the remaining codes off.
                    ToeList = Btoe.Split(","c)
                    For ISub = 0 To ToeList.GetUpperBound(0)
                        If ToeList(ISub).Trim <> "" Then PtId(11).Codes.TryAdd(ToeList(ISub))
                    Next
                Catch
                End Try

                ' When the break merged into the toe, the PBC code moves onto the daylight point.
                If bBreakAtToe And bLabelPBC Then PtId(11).Codes.TryAdd(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))

                ' The cut link runs from the ditch point, or from the break point when one was
                ' added.
                LkId2(0) = PtId(iBackStart)
                LkId2(1) = PtId(11)
                LkId(13) = LnksC.Add(LkId2, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                LkId(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                LkId(13).Codes.Add("Cut")
            Else

                ' No daylight was found on any surface, so points 10 and 11 are hidden at the
                ' outside ditch point and no cut link is drawn.
                PtId(10) = PtsC.Add(Xint(9), Yint(9), "")
                PtId(10).IsHidden = True
                PtId(11) = PtsC.Add(Xint(9), Yint(9), "")
                PtId(11).IsHidden = True
            End If
        Else
            PtId(10) = PtsC.Add(Xint(9), Yint(9), "")
            PtId(10).IsHidden = True
            PtId(11) = PtsC.Add(Xint(9), Yint(9), "")
            PtId(11).IsHidden = True
        End If

        ' When the AutoCAD USERS1 system variable contains TOP in any case,
        ' BCCommon.MakeTopDatumLinksUnique is applied to the links.
        Dim sUsers1 As String = Application.GetSystemVariable("USERS1")
        If sUsers1.ToUpper.Contains("TOP") Then BCCommon.MakeTopDatumLinksUnique(LnksC)

        'Save Parameters
        Plc.Add("Side", Sde)
        PDc.Add("Gran12S", GranWd12S)
        PDc.Add("Gran3S", GranWd3S)
        PDc.Add("ForeSlope", DFSlope)
        ' Saves the drawn depth below the shoulder, not the input. A target-driven or rock-driven
        ' ditch therefore stores its actual depth, for example 0.6 instead of 0.3.
        PDc.Add("DitchDepth", Yint(7) - Yint(8))
        Plc.Add("DitchType", DitUse)
        PDc.Add("IDW", DIDW)
        PDc.Add("ODW", DODW)
        PDc.Add("IDS", DIDS)
        Plc.Add("RockHeightCheck", UseRock)
        PDc.Add("RockHeight1", DRockHeight1)
        PDc.Add("RockHeight2", DRockHeight2)
        PDc.Add("RockCheckSlope", RockSl)
        PDc.Add("CW1", DCatch1)
        PDc.Add("CW2", DCatch2)
        PDc.Add("CW3", DCatch3)
        PDc.Add("DefaultSlope", DesSlp)
        PDc.Add("Gran1Depth", Gran1D)
        PDc.Add("Gran2Depth", Gran2D)
        PDc.Add("Gran3Depth", Gran3D)
        Plc.Add("UseSuperelevation", SG1SupE)
        Plc.Add("SlopeDirection", SESlpDir)
        PDc.Add("SubgradeDefaultSlope", SGradeSlp)
        Plc.Add("SubgradeSuperelevation", SubgradeSupE)
        Plc.Add("SubgradeUseSuperelevation", SubgradeUseSuperElevation)

    End Sub


End Class
