' Checks a cross-section against an existing ground surface and reports whether the chosen cut or
' fill type matches, as a Civil 3D subassembly. It adds no points or links except the preview link
' drawn in layout mode. DrawImplement reads the parameters and targets that
' GetLogicalNamesImplement and GetInputParametersImplement register, then builds the offset and
' elevation arrays for the subgrade shoulder and ditch. It samples the surface at up to four of
' those points and writes the resolved parameter values back. Last, it records a severe user error
' when the sampled flags contradict the Type setting.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.Runtime
Imports VelreRio.BCCommon

Public Class BCCutFillCheck
    Inherits SATemplate

    ''' <summary>
    ''' Passed as the source name in every error, warning and info record this class makes, so the
    ''' messages can be traced back to this subassembly.
    ''' </summary>
    Private Const SASName As String = "BCCutFillCheck"
    Private Const SideDefault As Integer = 0
    Private Const LayoutWidthDefault As Double = 6.0
    Private Const LayoutGradeDefault As Double = 1.0
    ''' <summary>
    ''' Zero is the "Cut" entry of the Type enumeration added in GetInputParametersImplement;
    ''' DrawImplement inverts this value into its own internal flag.
    ''' </summary>
    Private Const TypeDefault As Integer = 0
    Private Const ForceDefault As Integer = 0
    Private Const Gran12SlopeDefault As Double = 0.25
    Private Const Gran3SlopeDefault As Double = 0.25
    Private Const ForeSlopeDefault As Double = 0.25
    Private Const DitchDepthDefault As Double = 0.3
    Private Const DitchTypeDefault As Integer = 1
    Private Const DitchTargetDefault As Integer = 0
    Private Const IDWDefault As Double = 1.0
    Private Const ODWDefault As Double = 1.0
    Private Const IDSDefault As Double = 0.05
    Private Const ODSDefault As Double = 0.333333333333333
    Private Const DefaultSlopeDefault As Double = -0.02
    Private Const Gran1DepthDefault As Double = 0.15
    Private Const Gran2DepthDefault As Double = 0.15
    Private Const Gran3DepthDefault As Double = 0.3
    Private Const UseSuperelevationDefault As Integer = 0
    Private Const SlopeDirectionDefault As Integer = 0
    Private Const SubgradeDefaultSlopeDefault As Double = -0.03
    Private Const SubgradeSuperelevationDefault As Integer = 3
    Private Const SubgradeUseSuperelevationDefault As Integer = 0


    ''' <summary>
    ''' The four logical names added here are the keys that DrawImplement later passes to Value on
    ''' the offset-target, elevation-target and surface collections, so a renamed entry here makes
    ''' the lookup there throw and fall into its Catch path.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        Call MyBase.GetLogicalNamesImplement(corridorState)

        'for set parameters
        Dim m_oParam As ParamLong
        With corridorState.ParamsLong
            m_oParam = .Add("Ditch Offset", ParamLogicalNameType.OffsetTarget)
            m_oParam.DisplayName = "Ditch Offset"
            m_oParam = .Add("Ditch Elevation", ParamLogicalNameType.ElevationTarget)
            m_oParam.DisplayName = "Ditch Elevation"
            m_oParam = .Add("Subgrade Alignment", ParamLogicalNameType.OffsetTarget)
            m_oParam.DisplayName = "Subgrade Alignment"
            m_oParam = .Add("Existing Surface", ParamLogicalNameType.Surface)
            m_oParam.DisplayName = "Existing Surface"
        End With
    End Sub

    ''' <summary>
    ''' Every name added here is read back in DrawImplement through GetParameter and written again
    ''' near its end under the same name, so a name changed in one place must be changed in all
    ''' three.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)

        Call MyBase.GetInputParametersImplement(corridorState)

        With corridorState.ParamsDouble
            'layout and slope Family
            .Add("LayoutWidth", LayoutWidthDefault)
            .Add("LayoutGrade", LayoutGradeDefault)
            .Add("Gran12S", Gran12SlopeDefault)
            .Add("Gran3S", Gran3SlopeDefault)
            .Add("ForeSlope", ForeSlopeDefault)
            'dithces
            .Add("DitchDepth", DitchDepthDefault)
            .Add("IDW", IDWDefault)
            .Add("ODW", ODWDefault)
            .Add("IDS", IDSDefault)
            .Add("ODS", ODSDefault)
            'foreslopes & subslopes
            .Add("DefaultSlope", DefaultSlopeDefault)
            'surface gravels
            .Add("Gran1Depth", Gran1DepthDefault)
            .Add("Gran2Depth", Gran2DepthDefault)
            .Add("Gran3Depth", Gran3DepthDefault)
            'slopes
            .Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)

        End With

        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            'layout and slope Family
            Dim ptrParam As ParamLong
            ' The enum data maps Cut to 0 and Fill to 1; DrawImplement turns 0 into an internal
            ' layout type of 1 and any other value into 0, and converts it back when writing the
            ' parameters.
            ptrParam = .Add("Type", TypeDefault)  'Type of daylight cut or fill
            With ptrParam
                .AddEnumData("Cut", "Cut", 0)
                .AddEnumData("Fill", "Fill", 1)
            End With
            ptrParam = .Add("Force", ForceDefault)
            'dithces
            Dim oparam As ParamLong
            oparam = .Add("DitchType", DitchTypeDefault)
            oparam = .Add("DitchTarget", DitchTargetDefault)
            'foreslopes & subslopes
            .Add("UseSuperelevation", UseSuperelevationDefault)
            .Add("SlopeDirection", SlopeDirectionDefault)
            .Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
            .Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        End With

    End Sub
    ''' <summary>
    ''' The collection is typed as Object, so Value is called late-bound; a missing name or any
    ''' other exception returns vDefault unchanged, and the caller converts the returned Object
    ''' implicitly to its own variable type.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object) As Object

        Dim vParamOut As Object = vDefault

        Try
            vParamOut = oParams.Value(sParamID)
        Catch
            vParamOut = vDefault
        End Try

        Return vParamOut

    End Function
    ''' <summary>
    ''' Reads the parameter only when the numeric prefix of sVersion, as parsed by Val, is strictly
    ''' greater than dVersionTest: with a test of 1.11, version "1.2" reads the stored value, while
    ''' "1.11" or "1.1" return vDefault without touching the collection.
    ''' </summary>
    Private Function GetParameterVersion(ByVal oParams As Object, ByVal sParamID As String,
        ByVal vDefault As Object, ByVal sVersion As String, ByVal dVersionTest As Double) As Object

        Dim vParamOut As Object = vDefault

        If Val(sVersion) > dVersionTest Then
            Try
                vParamOut = oParams.Value(sParamID)
            Catch
                vParamOut = vDefault
            End Try
        End If

        Return vParamOut

    End Function
    ''' <summary>
    ''' Runs in two modes: layout mode draws a single preview link and returns; otherwise it
    ''' resolves the ditch geometry, samples the surface, writes parameters back and judges cut or
    ''' fill. Any Exit Sub before the write-back label leaves the parameter collections as they were
    ''' read.
    ''' </summary>
    Protected Overrides Sub DrawImplement(corridorState As CorridorState)
        'steps
        ' get parameters
        ' compute Ditch Offset or Elevation if present
        ' perform core layout sub calcs - with and without parameters
        ' - layout width, surface gravels, ditch 
        ' - Foreslopes - with and without parameters
        ' - daylight cut and fill check

        'from core layout sas
        Dim bHaveDitchOffset As Boolean
        Dim bHaveDitchElev As Boolean
        Dim dDitchOffset As Double
        Dim dDitchElev As Double
        Dim dDitchDepth As Double
        Dim dSubgradeRatio As Double
        Dim db As Database
        Dim dLayoutWidth As Double
        Dim dLayoutGrade As Double
        Dim lLayoutType As Long
        Dim lDitchType As Long
        Dim oDitchTargets As ParamOffsetTargetCollection
        Dim oElevTargets As ParamElevationTargetCollection
        Dim oSurface As ParamSurfaceCollection
        Dim dIDW As Double
        Dim dODW As Double
        Dim dIDS As Double
        Dim dODS As Double
        Dim dDefaultSlope As Double
        Dim dSubgradeDefaultSlope As Double
        Dim dFore_Slope As Double
        Dim lForce As Long
        Dim lUseSuper As Long
        Dim dPointSuper As Double
        Dim lSuperDir As Long
        Dim lSuperType As Long
        Dim lSubgradeUseSuper As Long
        Dim lDitchTarget As Long
        Dim dGran1Depth As Double
        Dim dGran2Depth As Double
        Dim dGran3Depth As Double
        Dim dGran12Slope As Double
        Dim dGran3Slope As Double
        Dim lSide As Long
        Dim dMult As Double
        Dim oParamD As ParamDoubleCollection
        Dim oParamL As ParamLongCollection
        Dim oParamS As ParamStringCollection
        Dim dSuperevationDirMult As Double
        Dim sVersion As String
        Dim dPointOffset As Double
        Dim dXOnTarget As Double
        Dim dYOnTarget As Double
        Dim tx As Double
        Dim ty As Double
        Dim points As PointCollection
        Dim links As LinkCollection
        Dim pointAttrib As PointInMem
        Dim alnId As ObjectId

        oDitchTargets = corridorState.ParamsOffsetTarget
        oElevTargets = corridorState.ParamsElevationTarget
        oParamD = corridorState.ParamsDouble
        oParamL = corridorState.ParamsLong
        oSurface = corridorState.ParamsSurface
        oParamS = corridorState.ParamsString
        points = corridorState.Points
        links = corridorState.Links

        'get working DB for Surface usage
        db = HostApplicationServices.WorkingDatabase
        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager

        'get version
        sVersion = Utilities.GetVersion(corridorState)


        'get paramaters
        lSide = GetParameter(oParamL, "Side", SideDefault)
        dLayoutWidth = GetParameter(oParamD, "LayoutWidth", LayoutWidthDefault)
        dLayoutGrade = GetParameter(oParamD, "LayoutGrade", LayoutGradeDefault)
        lLayoutType = GetParameter(oParamL, "Type", TypeDefault)
        ' Inverts the stored enum: Type 0 (Cut) becomes lLayoutType 1 and every other value,
        ' including Fill (1), becomes 0; all later tests use this inverted value.
        If lLayoutType = 0 Then lLayoutType = 1 Else lLayoutType = 0
        lForce = GetParameter(oParamL, "Force", ForceDefault)
        dGran12Slope = GetParameter(oParamD, "Gran12S", Gran12SlopeDefault)
        dGran3Slope = GetParameter(oParamD, "Gran3S", Gran3SlopeDefault)
        dFore_Slope = GetParameter(oParamD, "ForeSlope", ForeSlopeDefault)
        dDitchDepth = GetParameter(oParamD, "DitchDepth", DitchDepthDefault)
        lDitchType = GetParameter(oParamL, "DitchType", DitchTypeDefault)
        ' DitchTarget is only read for subassembly versions above 1.11; older versions always use
        ' DitchTargetDefault, which sends the ditch logic below to its final Else branch whenever
        ' a target is present.
        lDitchTarget = GetParameterVersion(oParamL, "DitchTarget", DitchTargetDefault, sVersion, 1.11)
        dIDW = GetParameter(oParamD, "IDW", IDWDefault)
        dODW = GetParameter(oParamD, "ODW", ODWDefault)
        dIDS = GetParameter(oParamD, "IDS", IDSDefault)
        dODS = GetParameter(oParamD, "ODS", ODSDefault)
        dDefaultSlope = GetParameter(oParamD, "DefaultSlope", DefaultSlopeDefault)
        dGran1Depth = GetParameter(oParamD, "Gran1Depth", Gran1DepthDefault)
        dGran2Depth = GetParameter(oParamD, "Gran2Depth", Gran2DepthDefault)
        dGran3Depth = GetParameter(oParamD, "Gran3Depth", Gran3DepthDefault)
        lUseSuper = GetParameter(oParamL, "UseSuperelevation", UseSuperelevationDefault)
        lSuperDir = GetParameter(oParamL, "SlopeDirection", SlopeDirectionDefault)
        dSubgradeDefaultSlope = GetParameter(oParamD, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        lSuperType = GetParameter(oParamL, "SubgradeSuperelevation", SubgradeSuperelevationDefault)
        lSubgradeUseSuper = GetParameter(oParamL, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        'super seedings
        If dGran1Depth < 0.0 Then
            Utilities.RecordError(corridorState, CorridorError.BadOptional, "Gran1Depth", SASName)
            dGran1Depth = 0.15
        End If
        If dGran2Depth < 0.0 Then
            Utilities.RecordError(corridorState, CorridorError.BadOptional, "Gran2Depth", SASName)
            dGran2Depth = 0.15
        End If
        If dGran3Depth < 0.0 Then
            Utilities.RecordError(corridorState, CorridorError.BadOptional, "Gran3Depth", SASName)
            dGran3Depth = 0.3
        End If
        If dDitchDepth < 0.0 Then
            Utilities.RecordError(corridorState, CorridorError.BadOptional, "DitchDepth", SASName)
            dDitchDepth = 0.3
        End If
        If dIDW < 0.0 Then
            Utilities.RecordError(corridorState, CorridorError.BadOptional, "IDW", SASName)
            dIDW = 1.0
        End If
        If dODW < 0.0 Then
            Utilities.RecordError(corridorState, CorridorError.BadOptional, "ODW", SASName)
            dODW = 1.0
        End If
        ' A zero or negative layout width is reset to the default silently, with no error record,
        ' unlike the depth and width checks above.
        If dLayoutWidth <= 0.0 Then
            dLayoutWidth = LayoutWidthDefault
        End If

        '###############################################
        'from core layout alignment stuff
        '###############################################

        'set orientation
        dMult = 1.0
        ' Side 1 mirrors the section: every relative offset below is multiplied by dMult, so
        ' "outward" means increasing offset on side 0 and decreasing offset on side 1.
        If lSide = 1 Then dMult = -1.0

        'Second alignment - superevlation direction multiplier
        dSuperevationDirMult = 1.0
        ' SlopeDirection 1 flips the sign of both cross slopes after they are resolved; any other
        ' value keeps them as read.
        If lSuperDir.Equals(1L) Then
            dSuperevationDirMult = -1.0
        End If

        Dim acAlignment As Alignment = Nothing

        pointAttrib = New PointInMem
        ' Fills alnId with the baseline alignment and pointAttrib with the origin's station,
        ' offset and elevation; every offset and elevation below is relative to this origin until
        ' the surface sampling adds them back.
        Call Utilities.GetAlignmentAndOrigin(corridorState, alnId, pointAttrib)
        ' Only a starting value; it is replaced by the result of BCCommon.GetSubgradeSuper before
        ' the side-slope arrays are built.
        dSubgradeRatio = SubgradeDefaultSlopeDefault

        '###############################################
        'end from core layout alignment stuff
        '###############################################

        If corridorState.Mode = CorridorMode.kLayoutParametersMode Then
            Dim dLayoutSign As Double = 1.0 ' positive
            If lLayoutType = 0 Then dLayoutSign = -1.0 'negative
            Dim PointCenter As Point = points.Add(0, 0, "")
            PointCenter.IsHidden = False
            ' Example: width 6, grade 1 (its sign is ignored through Abs), side 0 and Type Cut
            ' place the end point at (6, 6); Type Fill on side 1 places it at (-6, -6).
            Dim PointLayout As Point = points.Add(dMult * dLayoutWidth, dLayoutSign * dLayoutWidth * Math.Abs(dLayoutGrade), "")
            Dim oLayoutPoints(1) As Point
            Dim oLayoutLinks(1) As Link
            oLayoutPoints(0) = PointCenter
            oLayoutPoints(1) = PointLayout
            oLayoutLinks(0) = links.Add(oLayoutPoints, "")
            With corridorState
                .LayoutModeDisplayType = CorridorLayoutModeDisplay.kDisplayThisMode
                ' The code's own note says this warning record defines the layout size; it is
                ' logged on every layout-mode call.
                .RecordError(CorridorError.BadWidth, CorridorErrorLevel.kWarning, "", SASName, False) 'defines layout size
            End With
            Exit Sub
        End If

        'skip the subassembly
        If lForce = 1 Then Exit Sub

        'throw fatal error
        If lForce = 2 Then
            ' Force 2 always raises the severe user message and stops, whatever the surface would
            ' have shown.
            corridorState.RecordError(CorridorError.kUserMsg1, CorridorErrorLevel.kSevere, "", SASName, False)
            Exit Sub
        End If


        'get ditch offset target
        Dim oDitchOffsetTarget As WidthOffsetTarget
        ' Any exception in this block, for example when no "Ditch Offset" target is assigned and
        ' Value throws, is swallowed and leaves bHaveDitchOffset False, so the ditch is then
        ' solved from parameters alone.
        Try
            oDitchOffsetTarget = Nothing
            oDitchOffsetTarget = oDitchTargets.Value("Ditch Offset")
            If Utilities.CalcAlignmentOffsetToThisAlignment(alnId, pointAttrib.Station, oDitchOffsetTarget,
                        Utilities.GetSide(lSide), dPointOffset, dXOnTarget, dYOnTarget) = True Then
                ' The target must lie at or beyond the origin on the active side (greater offset
                ' for side 0, smaller for side 1); a target on the wrong side stops the
                ' subassembly with a BadTarget error.
                If (dPointOffset > pointAttrib.Offset And lSide = 1) Or (dPointOffset < pointAttrib.Offset And lSide = 0) Then
                    Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch offset target", SASName)
                    Exit Sub
                End If
                ' Converts the absolute target offset into a signed offset from the origin: origin
                ' offset 2 and target 12 on side 0 give 10; origin 2 and target -8 on side 1 give
                ' 10 times -1, that is -10.
                dDitchOffset = Math.Abs(dPointOffset - pointAttrib.Offset) * dMult
                bHaveDitchOffset = True
            Else
                'no target is ok, just revert to default
                Utilities.RecordWarning(corridorState, CorridorError.BadParam, "Ditch Offset", SASName)
            End If
        Catch

        End Try
        'get superelevation slope
        If lUseSuper = 0 Then
            ' With UseSuperelevation 0 the cross slope is simply DefaultSlope and the alignment is
            ' never opened, so acAlignment stays Nothing when passed to GetSubgradeSuper.
            dPointSuper = dDefaultSlope
        Else
            dPointSuper = dDefaultSlope
            Try
                acAlignment = tm.GetObject(alnId, OpenMode.ForRead, False)
                ' Each value 1 to 8 reads one superelevation segment's cross slope at the origin
                ' station; any other value, or an exception while opening the alignment or reading
                ' the slope, keeps DefaultSlope.
                Select Case lUseSuper
                    Case 1
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                    Case 2
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                    Case 3
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                    Case 4
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                    Case 5
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                    Case 6
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                    Case 7
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                    Case 8
                        dPointSuper = acAlignment.GetCrossSlopeAtStation(pointAttrib.Station,
                                        SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)
                End Select
            Catch
            End Try
        End If
        'if subgrage super is needed get slope
        dSubgradeRatio = BCCommon.GetSubgradeSuper(lSuperType, lSubgradeUseSuper, dPointSuper, dSubgradeDefaultSlope,
            dDefaultSlope, acAlignment, pointAttrib.Station, corridorState, tm, SASName)

        'adjust for side
        dPointSuper *= dSuperevationDirMult
        ' The point slope and the subgrade ratio are flipped together so both sides of the section
        ' keep the same relative sign; with SlopeDirection 1, -0.02 becomes 0.02.
        dSubgradeRatio *= dSuperevationDirMult
        'end get slope parameters
        '################################
        'get ditch elevation target override if present
        Dim oDitchElevtarget As SlopeElevationTarget
        ' The outer Catch covers a missing "Ditch Elevation" target silently, while the inner
        ' Catch records a warning when the target exists but GetElevation fails at this station
        ' and side.
        Try
            oDitchElevtarget = oElevTargets.Value("Ditch Elevation")
            Try
                ' The target elevation is made relative to the origin elevation, so dDitchElev is
                ' on the same basis as the dElevSides values it is compared with.
                dDitchElev = oDitchElevtarget.GetElevation(alnId, pointAttrib.Station, Utilities.GetSide(lSide)) - pointAttrib.Elevation
                bHaveDitchElev = True
            Catch
                Utilities.RecordWarning(corridorState, CorridorError.BadParam, "Ditch Elevation", SASName)
            End Try
        Catch
        End Try

        'set side slope variables
        Dim dOffsetSides(10) As Double
        ' Eleven slots, 0 to 10, filled first by BCCommon.SideSlopeCalc; in the code below index 7
        ' is the subgrade shoulder (PSS), 8 the inside ditch point (PD1), 9 the second ditch point
        ' (PDC), 10 the outer point of the ditch, and 0 the far end of the foreslope.
        Dim dElevSides(10) As Double
        'set side slope variables
        Call BCCommon.SideSlopeCalc(dOffsetSides, dElevSides, dGran1Depth, dGran2Depth, dGran3Depth, 0.0, dMult, dPointSuper, dGran12Slope, dGran3Slope, dSubgradeRatio, lSuperDir.Equals(1L))
        'set shoulder slope to default
        dOffsetSides(7) = dOffsetSides(If(((dGran3Depth + dGran2Depth) = 0.0), 3, If(dGran3Depth = 0.0, 5, 7)))
        ' The shoulder point is taken from the bottom of the deepest gravel layer present: index 3
        ' when Gran2 and Gran3 depths are both zero, index 5 when only Gran3 is zero, otherwise
        ' index 7 keeps its own value.
        dElevSides(7) = dElevSides(If(((dGran3Depth + dGran2Depth) = 0.0), 3, If(dGran3Depth = 0.0, 5, 7)))
        'extend shoulder slope 100 feet
        dOffsetSides(0) = dOffsetSides(7) + (dMult * 100)
        ' The foreslope is extended 100 units outward so the PSS-to-index-0 segment can be
        ' intersected with ditch lines; with PSS at (7.5, -0.5) on side 0 and ForeSlope 0.25,
        ' index 0 becomes (107.5, -25.5).
        dElevSides(0) = dElevSides(7) - (100 * dFore_Slope)

        '###########################################################
        '############ define PD1, PDC, TC1, PSS if targets are present
        '###########################################################
        If bHaveDitchOffset Or bHaveDitchElev Then
            'egdge ditch types use revers slope, cliff does not
            If lDitchType = 1 Or lDitchType = 4 Then
                ' For ditch types 1 and 4 with both targets, PD1 is placed exactly on the targets,
                ' but only if the offset is at or beyond PSS on the active side and the elevation
                ' is strictly below PSS; otherwise the subassembly stops.
                If bHaveDitchOffset = True And bHaveDitchElev = True Then
                    If (lSide = 1 And dDitchOffset <= dOffsetSides(7)) Or (lSide = 0 And dDitchOffset >= dOffsetSides(7)) Then
                        If dDitchElev < dElevSides(7) Then
                            'define PD1
                            dOffsetSides(8) = dDitchOffset
                            dElevSides(8) = dDitchElev
                        Else
                            Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                            Exit Sub
                        End If
                    Else
                        Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target offset is inside subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If
                ElseIf bHaveDitchOffset = True Then
                    'intersect with old PD1 with PSS-TC1
                    If (lSide = 1 And dDitchOffset <= dOffsetSides(7)) Or (lSide = 0 And dDitchOffset >= dOffsetSides(7)) Then

                        Dim X1 As Double
                        Dim X2 As Double
                        Dim X3 As Double
                        Dim X4 As Double
                        ' A vertical line at the target offset (from elevation 100 down to 0) is
                        ' intersected with the extended foreslope, so PD1 lands on the foreslope
                        ' at that offset: PSS (7.5, -0.5), ForeSlope 0.25 and offset 10 give PD1
                        ' (10, -1.125).
                        X1 = dDitchOffset
                        X2 = 100.0
                        X3 = X1
                        X4 = 0.0
                        Call BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                                    X1, X2, X3, X4, tx, ty, BCCommon.ExtensionType.kBoth)
                        'PDC elevation target was found so write it to slop array
                        dOffsetSides(8) = tx
                        dElevSides(8) = ty
                    Else
                        Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target offset is inside subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If
                Else
                    If dDitchElev < dElevSides(7) Then
                        'intersect with PSS-TC1 with elevation with those elevation extended 100 fts
                        'slope line
                        Dim X1 As Double
                        Dim X2 As Double
                        Dim X3 As Double
                        Dim X4 As Double
                        ' A horizontal line at the target elevation, extended both ways by kBoth
                        ' so side 1 also works, meets the foreslope: PSS (7.5, -0.5), ForeSlope
                        ' 0.25 and target -1.5 give PD1 at offset 11.5.
                        X1 = 0.0
                        X2 = dDitchElev
                        X3 = 100.0
                        X4 = X2
                        Call BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                                    X1, X2, X3, X4, tx, ty, BCCommon.ExtensionType.kBoth)
                        'PD1 was found and dDitchElev used so write it to slop array
                        dOffsetSides(8) = tx
                        dElevSides(8) = ty
                    Else
                        Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                        Exit Sub
                    End If

                End If
                'write in PIS point for foreslope
                dOffsetSides(9) = dOffsetSides(8) + (dMult * dIDW)
                dElevSides(9) = dElevSides(8) - (dIDW * dIDS)
                dOffsetSides(10) = dOffsetSides(9) + (dMult * dODW)
                dElevSides(10) = dElevSides(9) + (dODW * dODS)
            Else
                ' DitchTarget 2 always takes PD1 from DitchDepth, ignoring the targets there, and
                ' uses the targets only to place PDC.
                If lDitchTarget.Equals(2L) Then
                    'this gives us a V ditch and were back
                    'define intersection with TC1-PSS with ditch offset
                    Dim X1 As Double
                    Dim X2 As Double
                    Dim X3 As Double
                    Dim X4 As Double
                    X1 = 0.0
                    ' PD1 sits DitchDepth below PSS on the foreslope: PSS (7.5, -0.5), depth 0.3
                    ' and ForeSlope 0.25 give PD1 (8.7, -0.8).
                    X2 = dElevSides(7) - dDitchDepth
                    X3 = 100.0
                    X4 = X2
                    Call BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                                X1, X2, X3, X4, tx, ty, BCCommon.ExtensionType.kBoth)
                    dOffsetSides(8) = tx
                    dElevSides(8) = ty

                    'get name PD1 offset and elevation
                    If bHaveDitchOffset = True And bHaveDitchElev = True Then
                        ' With both targets, PDC is taken directly from them, provided its offset
                        ' is at or beyond PD1 on the active side.
                        If (lSide = 1 And dDitchOffset <= dOffsetSides(8)) Or (lSide = 0 And dDitchOffset >= dOffsetSides(8)) Then
                            dOffsetSides(9) = dDitchOffset
                            dElevSides(9) = dDitchElev
                        Else
                            Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                            Exit Sub
                        End If
                    ElseIf bHaveDitchOffset = True Then
                        If (lSide = 1 And dDitchOffset <= dOffsetSides(8)) Or (lSide = 0 And dDitchOffset >= dOffsetSides(8)) Then
                            dOffsetSides(9) = dDitchOffset
                            ' PDC elevation falls at IDS per unit of horizontal distance from PD1:
                            ' PD1 (8.7, -0.8), offset 10 and IDS 0.05 give -0.865.
                            dElevSides(9) = dElevSides(8) - (System.Math.Abs(dOffsetSides(9) - dOffsetSides(8)) * dIDS)
                        Else
                            Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                            Exit Sub
                        End If
                    Else
                        dElevSides(9) = dDitchElev
                        ' With only an elevation, the PDC offset is the elevation difference from
                        ' PD1 divided by IDS, taken outward: a 0.1 drop at IDS 0.05 puts PDC 2
                        ' units beyond PD1.
                        dOffsetSides(9) = dOffsetSides(8) + (dMult * System.Math.Abs((dElevSides(8) - dElevSides(9)) / dIDS))
                    End If
                    'write in PIS point for foreslope
                    dOffsetSides(10) = dOffsetSides(9) + (dMult * dODW)
                    dElevSides(10) = dElevSides(9) + (dODW * dODS)
                Else 'with user defined targets, we ahve 3 cases depending on the slope targets available
                    ' DitchTarget 1 with an elevation target puts PD1 on the foreslope at that
                    ' elevation; a PDC offset from the offset target must then lie at or beyond
                    ' PD1, and PDC elevation is derived from IDS.
                    If lDitchTarget.Equals(1L) And bHaveDitchElev Then
                        If bHaveDitchOffset Then
                            If (lSide = 1 And dDitchOffset <= dOffsetSides(7)) Or (lSide = 0 And dDitchOffset >= dOffsetSides(7)) Then
                                If dDitchElev < dElevSides(7) Then
                                    'intersect with PSS-TC1 with elevation
                                    Dim X1 As Double
                                    Dim X2 As Double
                                    Dim X3 As Double
                                    Dim X4 As Double
                                    X1 = 0.0
                                    X2 = dDitchElev
                                    X3 = 100.0
                                    X4 = X2
                                    Call BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                                                X1, X2, X3, X4, tx, ty, BCCommon.ExtensionType.kBoth)
                                Else
                                    Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                                    Exit Sub
                                End If
                                ' The offset target must not fall inside the computed PD1 on the
                                ' active side, since the inside ditch slope runs outward from PD1
                                ' to PDC.
                                If (lSide = 1 And dDitchOffset <= tx) Or (lSide = 0 And dDitchOffset >= tx) Then
                                    dOffsetSides(8) = tx
                                    dElevSides(8) = ty
                                    dOffsetSides(9) = dDitchOffset
                                    ' PDC drops from PD1 at IDS per unit: PD1 (11.5, -1.5), offset
                                    ' 13 and IDS 0.05 give PDC (13, -1.575).
                                    dElevSides(9) = ty - (System.Math.Abs(dDitchOffset - tx) * dIDS)
                                Else
                                    Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                "Ditch target offset is unsolvable - inside ditch point(PD1) offset is inside the ditch center point(PDC) offset", SASName)
                                    Exit Sub
                                End If
                            Else
                                Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                                Exit Sub
                            End If
                        Else
                            'intersect with PSS-TC1 with elevation
                            If dDitchElev < dElevSides(7) Then
                                Dim X1 As Double
                                Dim X2 As Double
                                Dim X3 As Double
                                Dim X4 As Double
                                X1 = 0.0
                                X2 = dDitchElev
                                X3 = 100.0
                                X4 = X2
                                Call BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                                            X1, X2, X3, X4, tx, ty, BCCommon.ExtensionType.kBoth)
                            Else
                                Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                                Exit Sub
                            End If
                            dOffsetSides(8) = tx
                            dElevSides(8) = ty
                            ' Without an offset target, PDC is placed IDW outward from PD1 and IDW
                            ' times IDS lower.
                            dOffsetSides(9) = tx + (dMult * dIDW)
                            dElevSides(9) = ty - (dIDW * dIDS)
                        End If
                    Else 'ditch elevation, slope, and offset
                        ' Both targets fix PDC; a line from PDC sloping at IDS, extended both
                        ' ways, is intersected with the foreslope to find PD1, which must lie
                        ' between PSS and PDC.
                        If bHaveDitchOffset And bHaveDitchElev Then
                            ' intersect sGR3 with ditch slope
                            ' -- call the results PD1 if it is on the highway side of PDC
                            If (lSide = 1 And dDitchOffset <= dOffsetSides(7)) Or (lSide = 0 And dDitchOffset >= dOffsetSides(7)) Then
                                Dim X3 As Double
                                Dim X4 As Double
                                dOffsetSides(9) = dDitchOffset
                                dElevSides(9) = dDitchElev
                                ' The second end of the inside ditch slope line is 100 units
                                ' outward and 100 times IDS lower than PDC.
                                X3 = dOffsetSides(9) + (dMult * 100.0)
                                X4 = dElevSides(9) - (100 * dIDS)
                                If BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                                   dOffsetSides(9), dElevSides(9), X3, X4, tx, ty, BCCommon.ExtensionType.kBoth) = True Then
                                    ' The intersection is accepted only when its offset is between
                                    ' PSS and PDC inclusive on the active side; a failed or
                                    ' out-of-range intersection stops the subassembly.
                                    If (lSide.Equals(1L) AndAlso (tx <= dOffsetSides(7)) AndAlso (tx >= dOffsetSides(9))) OrElse
                                        (lSide.Equals(0L) AndAlso (tx >= dOffsetSides(7)) AndAlso (tx <= dOffsetSides(9))) Then
                                        dOffsetSides(8) = tx
                                        dElevSides(8) = ty
                                    Else
                                        'PD1 is beyond PDC
                                        Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                          "Ditch offset / elevation targets are unsolvable - " _
                                                          & "calculated inside ditch point(PD1) offset is not between the subgrade shoulder(PSS)" _
                                                          & " offset and the second ditch point(PDC) offset", SASName)
                                        Exit Sub
                                    End If
                                Else
                                    'no intersectino
                                    Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                          "Ditch offset / elevation targets are unsolvable - " _
                                                          & "inside ditch slope cannot intersect with ditch foreslope", SASName)
                                    Exit Sub
                                End If
                            Else
                                Utilities.RecordError(corridorState, CorridorError.BadTarget, "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                                Exit Sub
                            End If
                        ElseIf bHaveDitchOffset Then
                            Dim X1 As Double
                            Dim X2 As Double
                            Dim X3 As Double
                            Dim X4 As Double
                            ' With only an offset target, PDC sits at the target and PD1 IDW
                            ' inward on the foreslope: PSS (7.5, -0.5), offset 10, IDW 1,
                            ' ForeSlope 0.25 and IDS 0.05 give PD1 (9, -0.875) and PDC (10,
                            ' -0.925).
                            X1 = dDitchOffset - (dMult * dIDW) 'dPC X
                            ' Dividing the signed offset difference by dMult gives a positive
                            ' outward distance on either side, which times ForeSlope is the drop
                            ' below PSS.
                            X2 = dElevSides(7) - (((X1 - dOffsetSides(7)) / dMult) * dFore_Slope) ' dPC Y
                            X3 = dDitchOffset
                            X4 = X2 - (dIDW * dIDS)

                            ' PD1 must be at or beyond PSS on the active side, and PDC at or
                            ' beyond PD1; either failure stops the subassembly with its own
                            ' message.
                            If (lSide.Equals(1L) AndAlso (X1 <= dOffsetSides(7))) OrElse (lSide.Equals(0L) AndAlso (X1 >= dOffsetSides(7))) Then
                                If (lSide.Equals(1L) AndAlso (X3 <= X1)) OrElse (lSide.Equals(0L) AndAlso (X3 >= X1)) Then
                                    dOffsetSides(8) = X1
                                    dElevSides(8) = X2
                                    dOffsetSides(9) = X3
                                    dElevSides(9) = X4
                                Else
                                    'PD1 is beyond PDC
                                    Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                          "Ditch target offset is unsolvable - " _
                                                          & "inside ditch point(PD1) offset is outside the second ditch point(PDC) offset", SASName)
                                    Exit Sub
                                End If
                            Else
                                Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                          "Ditch target offset is unsolvable - " _
                                                          & "inside ditch point(PD1) offset is inside the subgrade shoulder(PSS) offset", SASName)
                                Exit Sub
                            End If
                        Else
                            'neither present
                            Dim X1 As Double
                            Dim X2 As Double
                            Dim X3 As Double
                            Dim X4 As Double
                            ' Only the elevation target is present here: PDC is at that elevation,
                            ' PD1 is IDW times IDS higher on the foreslope, so target -1.5, IDW 1,
                            ' IDS 0.05 and PSS (7.5, -0.5) give PD1 (11.3, -1.45) and PDC (12.3,
                            ' -1.5).
                            X2 = dDitchElev + dIDW * dIDS
                            X1 = dOffsetSides(7) + (dMult * ((dElevSides(7) - X2) / dFore_Slope))
                            X3 = X1 + (dMult * dIDW)
                            X4 = dDitchElev

                            ' A PD1 found inward of PSS, which happens when the target lies above
                            ' PSS, stops the subassembly here instead of producing a reversed
                            ' ditch.
                            If (lSide.Equals(1L) AndAlso (X1 <= dOffsetSides(7))) OrElse (lSide.Equals(0L) AndAlso (X1 >= dOffsetSides(7))) Then
                                If (lSide.Equals(1L) AndAlso (X3 <= X1)) OrElse (lSide.Equals(0L) AndAlso (X3 >= X1)) Then
                                    dOffsetSides(8) = X1
                                    dElevSides(8) = X2
                                    dOffsetSides(9) = X3
                                    dElevSides(9) = X4
                                Else
                                    'PD1 is beyond PDC
                                    Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                          "Ditch elevation target is unsolvable - " _
                                                          & "inside ditch point(PD1) offset is outside the second ditch point(PDC) offset", SASName)
                                    Exit Sub
                                End If
                            Else
                                Utilities.RecordError(corridorState, CorridorError.BadTarget,
                                                      "Ditch elevation target is unsolvable - " _
                                                      & "inside ditch point(PD1) offset is inside the subgrade shoulder(PSS) offset", SASName)
                                Exit Sub
                            End If
                        End If
                    End If
                    'write in PIS point for foreslope
                    dOffsetSides(10) = dOffsetSides(9) + (dMult * dODW)
                    dElevSides(10) = dElevSides(9) + (dODW * dODS)
                End If


            End If
            'overwrite ditch height based on above
            dDitchDepth = (dElevSides(7) - dElevSides(8))

            ' With targets, DitchDepth, IDW and ForeSlope are recomputed from the solved points,
            ' and these derived values are what gets written back into the parameters below.
            dIDW = Math.Abs(dOffsetSides(9) - dOffsetSides(8))
            dFore_Slope = ((dElevSides(7) - dElevSides(8)) / Math.Abs(dOffsetSides(8) - dOffsetSides(7)))
        Else
            'no targets are present, we just set up a shoulder dither and leave
            'get elevation of intersection and slope
            'define intersection with TC1-PSS with ditch offset
            Dim X1 As Double
            Dim X2 As Double
            Dim X3 As Double
            Dim X4 As Double
            ' Without targets, PD1 comes from DitchDepth on the foreslope, then PDC and the outer
            ' point come from IDW/IDS and ODW/ODS, and the stored parameters are left as entered.
            X1 = 0.0
            X2 = dElevSides(7) - dDitchDepth
            X3 = 100.0
            X4 = X2
            Call BCCommon.Intersect(dOffsetSides(7), dElevSides(7), dOffsetSides(0), dElevSides(0),
                        X1, X2, X3, X4, tx, ty, BCCommon.ExtensionType.kBoth)
            dOffsetSides(8) = tx
            dElevSides(8) = ty
            dOffsetSides(9) = dOffsetSides(8) + (dMult * dIDW)
            dElevSides(9) = dElevSides(8) - (dIDW * dIDS)
            dOffsetSides(10) = dOffsetSides(9) + (dMult * dODW)
            dElevSides(10) = dElevSides(9) + (dODW * dODS)
        End If
        '##########################################################
        '############ end define ditch targets
        '##########################################################

        'define ditch types
        If lDitchType = 1 Or lDitchType = 4 Then
            ' Ditch types 1 and 4 collapse PDC onto PD1, so only PD1 remains as a distinct ditch
            ' point.
            dOffsetSides(9) = dOffsetSides(8)
            dElevSides(9) = dElevSides(8)
        End If
        ' Types 1, 2, 4 and 5 collapse the outer point onto PDC; any other type keeps all three
        ' ditch points distinct.
        If lDitchType = 2 Or lDitchType = 1 Or lDitchType = 5 Or lDitchType = 4 Then
            dOffsetSides(10) = dOffsetSides(9)
            dElevSides(10) = dElevSides(9)
        End If

        'end define ditch points
        '########################################
        'end from core layout sub elev calc
        '#######################################


        Dim Shoulder1 As Double
        Dim Shoulder2 As Double
        Dim Shoulder3 As Double
        Dim Shoulder4 As Double

        ' Adding the origin elevation turns the relative design elevations into absolute ones that
        ' can be compared with surface elevations.
        Shoulder1 = pointAttrib.Elevation + dElevSides(7)
        Shoulder2 = pointAttrib.Elevation + dElevSides(8)
        Shoulder3 = pointAttrib.Elevation + dElevSides(9)
        Shoulder4 = pointAttrib.Elevation + dElevSides(10)


        ' Each search value starts one unit above its design elevation; a value that
        ' CalcElevationOnSurface does not replace therefore makes its flag below come out True.
        Dim Shoulder1Search As Double = Shoulder1 + 1.0
        Dim Shoulder2Search As Double = Shoulder2 + 1.0
        Dim Shoulder3Search As Double = Shoulder3 + 1.0
        Dim Shoulder4Search As Double = Shoulder4 + 1.0
        '##############################################
        '## end calc shoulder elevations for normal DaylightSB 
        '#############################################

        '########################################################
        ' set cuts and fills
        '########################################################
        Dim bFill1 As Boolean = True
        Dim bFill2 As Boolean = True
        Dim bFill3 As Boolean = True
        Dim bFill4 As Boolean = True

        Dim bOnSurface1 As Boolean = False
        Dim bOnSurface2 As Boolean = False
        Dim bOnSurface3 As Boolean = False
        Dim bOnSurface4 As Boolean = False

        ' Only declared and initialised here.
        Dim iForcePoint As Integer = 4

        Try
            Dim oSurf As ObjectId
            ' A failed lookup of the "Existing Surface" target throws to the outer Catch, which
            ' treats the missing surface as fatal.
            oSurf = oSurface.Value("Existing Surface")

            Try
                ' Samples are taken at the alignment offset plus each relative offset, at
                ' pointAttrib.Station, the station of the origin on that alignment.
                bOnSurface1 = Utilities.CalcElevationOnSurface(tm, oSurf, alnId,
                                        pointAttrib.Station, (pointAttrib.Offset + dOffsetSides(7)), Shoulder1Search)
                bOnSurface2 = Utilities.CalcElevationOnSurface(tm, oSurf, alnId,
                                        pointAttrib.Station, (pointAttrib.Offset + dOffsetSides(8)), Shoulder2Search)
                ' For types 1 and 4 points 3 and 4 mirror point 2, because those ditch points
                ' coincide with PD1; the GoTo leaves the Try block, so the Finally clause still
                ' runs and sets all four flags first.
                If lDitchType.Equals(1L) Or lDitchType.Equals(4L) Then
                    Shoulder3 = Shoulder2
                    Shoulder4 = Shoulder2
                    Shoulder3Search = Shoulder2Search
                    Shoulder4Search = Shoulder2Search
                    GoTo WriteRemoteValues

                End If
                bOnSurface3 = Utilities.CalcElevationOnSurface(tm, oSurf, alnId,
                                        pointAttrib.Station, (pointAttrib.Offset + dOffsetSides(9)), Shoulder3Search)
                ' For types 2 and 5 the outer point coincides with PDC, so point 4 copies point 3
                ' without a second surface sample.
                If lDitchType = 2 Or lDitchType = 5 Then
                    Shoulder4 = Shoulder3
                    Shoulder4Search = Shoulder3Search
                    GoTo WriteRemoteValues
                End If
                bOnSurface4 = Utilities.CalcElevationOnSurface(tm, oSurf, alnId, pointAttrib.Station,
                                        (pointAttrib.Offset + dOffsetSides(10)), Shoulder4Search)

            Catch
            Finally
                ' Each flag is True when the design elevation is below its search value; an
                ' exception during sampling is swallowed, so unsampled points keep their seeded
                ' values and report True.
                bFill1 = (Shoulder1 < Shoulder1Search)  'TRUE FILL
                bFill2 = (Shoulder2 < Shoulder2Search)  'TRUE FILL
                bFill3 = (Shoulder3 < Shoulder3Search)  'TRUE FILL
                bFill4 = (Shoulder4 < Shoulder4Search)  'TRUE FILL
            End Try

        Catch
            'not having a surface is an error      
            Utilities.RecordInfo(corridorState, CorridorError.kInfoMsg, "BCCutFillCheck requires a surface target", SASName)
            ' The surface is mandatory: an info message explains it, the severe user message
            ' follows, and leaving here skips the parameter write-back.
            corridorState.RecordError(CorridorError.kUserMsg1, CorridorErrorLevel.kSevere, "", SASName, False) 'defines a missing surface
            Exit Sub
        End Try
' Reached either by falling through after all four samples or by the GoTo jumps for ditch types 1,
' 2, 4 and 5.
WriteRemoteValues:
        '##########################################################
        ' write values needed for remote
        '##########################################################

        oParamL.Add("Side", lSide)
        ' Every value is written back under the name it was read from, including any depth, width
        ' or slope that was reset or recomputed above.
        oParamD.Add("LayoutWidth", dLayoutWidth)
        oParamD.Add("LayoutGrade", dLayoutGrade)

        ' Undoes the inversion made when reading: internal layout type 1 is stored as Type 0
        ' (Cut), anything else as Type 1 (Fill).
        If lLayoutType = 1 Then
            oParamL.Add("Type", 0)
        Else
            oParamL.Add("Type", 1)
        End If

        oParamL.Add("Force", lForce)
        oParamD.Add("Gran12S", dGran12Slope)
        oParamD.Add("Gran3S", dGran3Slope)
        ' After a target solution this is the slope derived from PSS to PD1, not the value the
        ' user entered.
        oParamD.Add("ForeSlope", dFore_Slope)
        oParamD.Add("DitchDepth", dDitchDepth)
        oParamL.Add("DitchType", lDitchType)
        oParamL.Add("DitchTarget", lDitchTarget)
        oParamD.Add("IDW", dIDW)
        oParamD.Add("ODW", dODW)
        oParamD.Add("IDS", dIDS)
        oParamD.Add("ODS", dODS)
        oParamD.Add("DefaultSlope", dDefaultSlope)
        oParamD.Add("Gran1Depth", dGran1Depth)
        oParamD.Add("Gran2Depth", dGran2Depth)
        oParamD.Add("Gran3Depth", dGran3Depth)
        oParamL.Add("UseSuperelevation", lUseSuper)
        oParamL.Add("SlopeDirection", lSuperDir)
        oParamD.Add("SubgradeDefaultSlope", dSubgradeDefaultSlope)
        oParamL.Add("SubgradeSuperelevation", lSuperType)
        oParamL.Add("SubgradeUseSuperelevation", lSubgradeUseSuper)

        If lForce = 1 Then Exit Sub

        ' ############################################
        ' 'Main layout sub
        ' ############################################

        If lLayoutType = 1 And (bFill1 = True Or bFill2 = True Or bFill3 = True Or bFill4 = True) Then Exit Sub
        ' Type Cut (internal 1) is reported as a severe error only when all four flags are False;
        ' the line above already left quietly when any flag was True.
        If lLayoutType = 1 Then
            'shouldn't be
            corridorState.RecordError(CorridorError.kUserMsg1, CorridorErrorLevel.kSevere, "", SASName, False)
        ElseIf lLayoutType = 0 And (bFill1 = True Or bFill2 = True Or bFill3 = True Or bFill4 = True) Then
            ' Type Fill (internal 0) is reported as a severe error when any of the four flags is
            ' True; with all four False the method ends without a message.
            corridorState.RecordError(CorridorError.kUserMsg1, CorridorErrorLevel.kSevere, "", SASName, False)
        End If


    End Sub

End Class
