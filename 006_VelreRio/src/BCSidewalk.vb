' Builds one side of a corridor cross-section from up to three pieces (an inside boulevard, a
' sidewalk and an outside boulevard), each a material layer over a gravel layer. When curb gravel
' layers are recorded in CurbGravelsPosition it also adds a granular wedge and a datum line. The
' parameter overrides register the names DrawImplement later reads back, so those strings must
' match. DrawImplement computes every vertex by point number into dOffsets and dElevations,
' creates corridor points, merges coincident ones through ReplacementPoints, then joins them into
' links and shapes. IntersectBSBBase, FilterPointSequence and CreateLinksShape turn point-number
' lists into link loops, and AddCodesToLinks tags only links already built.
Imports Autodesk.Civil.DatabaseServices, AD = Autodesk.AutoCAD.DatabaseServices, ACA = Autodesk.Civil, Aut = Autodesk.AutoCAD.ApplicationServices, GALDALIA = VelreRio.BCCommon

''' <summary>
''' All geometry lives in instance fields shared by DrawImplement and its helpers, so each call
''' overwrites the same arrays. The helpers read those arrays directly instead of receiving
''' coordinates as arguments.
''' </summary>
Public Class BCSidewalk : Inherits SATemplate

    ''' <summary>
    ''' Highest point number used. Arrays sized with it hold slots 0..48 and the drawing code uses
    ''' 1..48. Point 48 is always addressed as NumPoints, so changing this constant moves the last
    ''' datum point rather than adding spare room.
    ''' </summary>
    Private Const NumPoints As Integer = 48
    ''' <summary>
    ''' Parallel coordinate arrays indexed by point number. Points 1-6 are inside boulevard
    ''' material, 7-12 its gravel, 13-16 sidewalk concrete, 17-24 sidewalk gravel, 25-30 outside
    ''' boulevard material, 31-36 its gravel, 37-40 curb gravel layer edges, 41-44 datum-reset
    ''' crossings and 45-48 wedge and datum points. Offsets carry the side sign and both values are
    ''' relative to the attachment point.
    ''' </summary>
    Private dOffsets(NumPoints), dElevations(NumPoints) As Double
    Private oCorridorPoints As PointCollection
    Private oCorridorLinks As LinkCollection
    Private oCorridorShapes As ShapeCollection
    ''' <summary>
    ''' Corridor point created for each point number. Slots 41-44 are never filled by Add here,
    ''' which is why the merge loop and link code test entries for Nothing.
    ''' </summary>
    Private oCorridorAddedPoints(NumPoints) As Point
    ''' <summary>
    ''' Links stored in fixed blocks so each shape can be collected from a known range: 1-7 inside
    ''' boulevard, 8-14 its gravel, 15-19 sidewalk concrete, 20-30 sidewalk gravel, 31-36 outside
    ''' boulevard, 37-42 its gravel, and 43 upward for datum and wedge links. AddCodesToLinks scans
    ''' the whole array.
    ''' </summary>
    Private oCorridorAddedLinks(70) As Link

    ''' <summary>
    ''' Maps each point number to the first visible point at the same location, so links built
    ''' afterwards attach to the surviving point instead of a hidden duplicate.
    ''' </summary>
    Private ReplacementPoints(NumPoints) As Integer

    ''' <summary>
    ''' Source name passed with every error, warning and info record this class raises.
    ''' </summary>
    Private Const SASName As String = "BCSidewalk"

    Private Const SideDefault As Integer = 0
    Private Const ConfigurationDefault As Integer = 4
    Private Const SidewalkGravelsDefault As Integer = 1
    Private Const InsideBoulevardWidthDefault As Double = 1.5
    Private Const InsideAddedGravelWidthDefault As Double = 0.0
    Private Const SidewalkWidthDefault As Double = 1.5
    Private Const OutsideBoulevardWidthDefault As Double = 1.5
    Private Const OutsideAddedGravelWidthDefault As Double = 0.0
    Private Const GranWidthDefault As Double = 0.3
    Private Const InsideBoulevardDepthDefault As Double = 0.05
    Private Const InsideBoulevardGravelDepthDefault As Double = 0.0
    Private Const SidewalkDepthDefault As Double = 0.1
    Private Const SidewalkGravelDepthDefault As Double = 0.1
    Private Const OutsideBoulevardDepthDefault As Double = 0.05
    Private Const OutsideBoulevardGravelDepthDefault As Double = 0.0
    Private Const InsideBoulevardSlopeDefault As Double = 0.02
    Private Const SidewalkSlopeDefault As Double = 0.02
    Private Const OutsideBoulevardSlopeDefault As Double = 0.02
    ''' <summary>
    ''' Also acts as a magnitude threshold. A cut or fill slope whose absolute value is within 10 of
    ''' this one gets a zero horizontal step, making its line vertical. With the default, point 47
    ''' sits 100000000 above point 45 at the same offset.
    ''' </summary>
    Private Const CutSlopeDefault As Double = 100000000.0
    ''' <summary>
    ''' Fill line drops 2/3 of a unit for each unit of offset away from point 46, about 0.667.
    ''' </summary>
    Private Const FillSlopeDefault As Double = 2.0 / 3.0
    ''' <summary>
    ''' 0 lets the existing surface test choose cut or fill, 1 forces cut and 2 forces fill.
    ''' </summary>
    Private Const ForceDefault As Integer = 0
    ''' <summary>
    ''' Characters 1 to 4, read as Y or N, gate the PCB, PBV, PSW1 and PSW2 point codes in that
    ''' order. The default leaves PCB off and the others on.
    ''' </summary>
    Private Const PointLabelTogglesDefault As String = "NYYYYYY"


    '-----------------------------------------------------------------------------------
    '   GetLogicalNamesImplement()
    '   Define the names required by this assembly to construct the template
    '-----------------------------------------------------------------------------------
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As ACA.Runtime.CorridorState)

        ' Base registration runs first so this class only adds its own names. Each string must
        ' equal the key DrawImplement looks up, otherwise the lookup throws and is swallowed by
        ' the surrounding Try.
        MyBase.GetLogicalNamesImplement(corridorState)

        Dim lp As ACA.Runtime.ParamLong

        '   Add the corridor parameters
        With corridorState.ParamsLong
            ' The three width names share one type code, the three elevation names another and the
            ' surface a third. This mirrors how DrawImplement reads them from ParamsOffsetTarget,
            ' ParamsElevationTarget and ParamsSurface.
            lp = .Add("Inside Boulevard Width", 4)
            lp.DisplayName = "Inside Boulevard Width"
            lp = .Add("Sidewalk Width", 4)
            lp.DisplayName = "Sidewalk Width"
            lp = .Add("Outside Boulevard Width", 4)
            lp.DisplayName = "Outside Boulevard Width"
            lp = .Add("Inside Sidewalk Elevation", 5)
            lp.DisplayName = "Inside Sidewalk Elevation"
            lp = .Add("Outside Sidewalk Elevation", 5)
            lp.DisplayName = "Outside Sidewalk Elevation"
            lp = .Add("Outside Boulevard Elevation", 5)
            lp.DisplayName = "Outside Boulevard Elevation"
            lp = .Add("Existing Surface", 1)
            lp.DisplayName = "Existing Surface"
        End With

    End Sub 'GetLogicalNamesImplement


    '-----------------------------------------------------------------------------------
    '   GetInputParametersImplement()
    '   Define the input parameters to get from the template drawing file
    '-----------------------------------------------------------------------------------
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As ACA.Runtime.CorridorState)

        ' Names added here are the keys later passed to GetParameter. Because GetParameter
        ' swallows lookup failures, a misspelt key silently yields the default instead of an
        ' error.
        MyBase.GetInputParametersImplement(corridorState)

        Dim ilp As ACA.Runtime.ParamLong
        Dim oParamsD As ACA.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsL As ACA.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim oParamsS As ACA.Runtime.ParamStringCollection = corridorState.ParamsString

        '   Add the corridor parameters (longs)
        oParamsL.Add("Side", SideDefault)
        ' Configuration selects the pieces: 1 inside boulevard only, 2 inside boulevard plus
        ' sidewalk, 3 all three, 4 sidewalk only, 5 sidewalk plus outside boulevard. Other values
        ' build nothing from the widths.
        oParamsL.Add("Configuration", ConfigurationDefault)
        oParamsL.Add("SidewalkGravels", SidewalkGravelsDefault)
        '   Add the corridor parameters (doubles)
        oParamsD.Add("IBWidth", InsideBoulevardWidthDefault)
        oParamsD.Add("IAGWidth", InsideAddedGravelWidthDefault)
        oParamsD.Add("SWWidth", SidewalkWidthDefault)
        oParamsD.Add("OBWidth", OutsideBoulevardWidthDefault)
        oParamsD.Add("OAGWidth", OutsideAddedGravelWidthDefault)
        oParamsD.Add("GranWidth", GranWidthDefault)
        oParamsD.Add("IBDepth", InsideBoulevardDepthDefault)
        oParamsD.Add("IBGDepth", InsideBoulevardGravelDepthDefault)
        oParamsD.Add("SWDepth", SidewalkDepthDefault)
        oParamsD.Add("SWGDepth", SidewalkGravelDepthDefault)
        oParamsD.Add("OBDepth", OutsideBoulevardDepthDefault)
        oParamsD.Add("OBGDepth", OutsideBoulevardGravelDepthDefault)
        ' Slopes are rise per unit of width and are applied as given on either side, since only
        ' offsets are multiplied by the side sign.
        oParamsD.Add("IBSlope", InsideBoulevardSlopeDefault)
        oParamsD.Add("SWSlope", SidewalkSlopeDefault)
        oParamsD.Add("OBSlope", OutsideBoulevardSlopeDefault)
        oParamsD.Add("CutSlope", CutSlopeDefault)
        oParamsD.Add("FillSlope", FillSlopeDefault)
        ilp = oParamsL.Add("Force", ForceDefault)
        '   Add additional corridor parameters (strings)
        oParamsS.Add("PointLabelToggles", PointLabelTogglesDefault)

    End Sub    ' GetInputParametersImplement

    '-----------------------------------------------------------------------------------
    '   GetOutputParametersImplement()
    '   Define the output parameters
    '-----------------------------------------------------------------------------------
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As ACA.Runtime.CorridorState)
        ' None
    End Sub    ' GetOutputParametersImplement

    '-----------------------------------------------------------------------------------
    '   Helper function to get a named parameter but use a default if
    '   for any reason we can't get what we want.
    '-----------------------------------------------------------------------------------
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object) As Object

        '   Assume failure
        GetParameter = vDefault

        Try
            ' Late-bound call on Object, so any collection type with a Value member works. A
            ' missing key, wrong type or null collection all raise and fall into the Catch.
            GetParameter = oParams.Value(sParamID)
        Catch
            ' Any failure returns the caller's default. The caller's declared variable type then
            ' converts the Object result.
            GetParameter = vDefault
        End Try

    End Function 'GetParameter

    '-----------------------------------------------------------------------------------
    '   DrawImplement()
    '   Implement the geometry for the calculation of points
    '-----------------------------------------------------------------------------------
    Protected Overrides Sub DrawImplement(ByVal corridorState As ACA.Runtime.CorridorState)

        ' Runs in a fixed order: read and validate parameters, optionally replace widths and
        ' slopes from targets, compute all 48 coordinates, fit the datum wedge, add and hide
        ' points, merge duplicates, build links and shapes, then attach codes. Later stages read
        ' flags and arrays set by earlier ones, so steps cannot be reordered freely.
        Dim oParamsIL As ACA.Runtime.ParamLongCollection
        Dim oParamsID As ACA.Runtime.ParamDoubleCollection
        Dim oParamsIS As ACA.Runtime.ParamStringCollection
        Dim oParamsET As ACA.Runtime.ParamElevationTargetCollection
        Dim oParamsOT As ACA.Runtime.ParamOffsetTargetCollection
        Dim oParamsISrf As ACA.Runtime.ParamSurfaceCollection
        Dim oAlignment As Alignment
        Dim oAlignmentID As AD.ObjectId
        Dim oPT As PointInMem
        Dim oTargetOffsetBoulevardInside As WidthOffsetTarget
        Dim oTargetOffsetSidewalk As WidthOffsetTarget
        Dim oTargetOffsetBoulevardOutside As WidthOffsetTarget
        Dim oTargetElevationSidewalkInside As SlopeElevationTarget
        Dim oTargetElevationSidewalkOutside As SlopeElevationTarget
        Dim oTargetElevationBoulevardOutside As SlopeElevationTarget
        Dim dIBTargetOffset, dIBTargetElevation, dIBTargetStation As Double
        Dim dSWTargetOffset, dSWTargetElevation, dSWTargetStation As Double
        Dim dOBTargetOffset, dOBTargetElevation, dOBTargetStation As Double
        Dim dShoulderSlope, dSubgradeSlope As Double
        Dim sGran As String
        Dim sDatum As String, sCutInner As String, sFillInner As String, sFillOuter As String
        Dim bHide As Boolean
        Dim sLabelToggles As String
        Dim bPCB As Boolean

        ' Used only when sampling the existing surface for the cut or fill choice.
        Dim oTM As AD.TransactionManager = AD.HostApplicationServices.WorkingDatabase.TransactionManager

        With corridorState

            oParamsET = .ParamsElevationTarget
            oParamsOT = .ParamsOffsetTarget
            oParamsIL = .ParamsLong
            oParamsID = .ParamsDouble
            oParamsIS = .ParamsString
            oParamsISrf = .ParamsSurface
        End With

        '   Get the parameters
        Dim iSide As Long = GetParameter(oParamsIL, "Side", SideDefault)
        Dim iConfiguration As Long = GetParameter(oParamsIL, "Configuration", ConfigurationDefault)
        Dim iSidewalkGravels As Long = GetParameter(oParamsIL, "SidewalkGravels", SidewalkGravelsDefault)
        Dim dIBWidth As Double = GetParameter(oParamsID, "IBWidth", InsideBoulevardWidthDefault)
        Dim dIAGWidth As Double = GetParameter(oParamsID, "IAGWidth", InsideAddedGravelWidthDefault)
        Dim dSWWidth As Double = GetParameter(oParamsID, "SWWidth", SidewalkWidthDefault)
        Dim dOBWidth As Double = GetParameter(oParamsID, "OBWidth", OutsideBoulevardWidthDefault)
        Dim dOAGWidth As Double = GetParameter(oParamsID, "OAGWidth", OutsideAddedGravelWidthDefault)
        Dim dGranWidth As Double = GetParameter(oParamsID, "GranWidth", GranWidthDefault)
        Dim dIBDepth As Double = GetParameter(oParamsID, "IBDepth", InsideBoulevardDepthDefault)
        Dim dIBGDepth As Double = GetParameter(oParamsID, "IBGDepth", InsideBoulevardGravelDepthDefault)
        Dim dSWDepth As Double = GetParameter(oParamsID, "SWDepth", SidewalkDepthDefault)
        Dim dSWGDepth As Double = GetParameter(oParamsID, "SWGDepth", SidewalkGravelDepthDefault)
        Dim dOBDepth As Double = GetParameter(oParamsID, "OBDepth", OutsideBoulevardDepthDefault)
        Dim dOBGDepth As Double = GetParameter(oParamsID, "OBGDepth", OutsideBoulevardGravelDepthDefault)
        Dim dIBSlope As Double = GetParameter(oParamsID, "IBSlope", InsideBoulevardSlopeDefault)
        Dim dSWSlope As Double = GetParameter(oParamsID, "SWSlope", SidewalkSlopeDefault)
        Dim dOBSlope As Double = GetParameter(oParamsID, "OBSlope", OutsideBoulevardSlopeDefault)
        Dim dCutSlope As Double = GetParameter(oParamsID, "CutSlope", CutSlopeDefault)
        Dim dFillSlope As Double = GetParameter(oParamsID, "FillSlope", FillSlopeDefault)
        ' Read as Long like the other integer parameters, so only exact values 1 and 2 override
        ' the automatic choice.
        Dim lForce As Long = GetParameter(oParamsIL, "Force", ForceDefault)


        '   Get the string parameters
        Dim sLabelToggles_Input As String = GetParameter(oParamsIS, "PointLabelToggles", PointLabelTogglesDefault)

        '   Get the drawing and corridor version
        Dim sLibraryVersion As String = GetVersion(corridorState)

        '   Check values
        If dIBWidth < 0.0 Then
            ' Only negative values are rejected and replaced by the default. Zero is accepted and
            ' later means the layer has no width or depth.
            RecordError(corridorState, eCorridorError.BadWidth, "InsideBoulevardWidth", SASName)
            dIBWidth = InsideBoulevardWidthDefault
        End If

        If dIAGWidth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadWidth, "InsideAddedGravelWidth", SASName)
            dIAGWidth = InsideAddedGravelWidthDefault
        End If
        If dSWWidth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadWidth, "SidewalkWidth", SASName)
            dSWWidth = SidewalkWidthDefault
        End If
        If dOBWidth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadWidth, "OutsideBoulevardWidth", SASName)
            dOBWidth = OutsideBoulevardWidthDefault
        End If
        If dOAGWidth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadWidth, "OutsideAddedGravelWidth", SASName)
            dOAGWidth = OutsideAddedGravelWidthDefault
        End If
        If dIBDepth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadDepth, "InsideBoulevardDepth", SASName)
            dIBDepth = InsideBoulevardDepthDefault
        End If
        If dIBGDepth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadDepth, "InsideBoulevardGravelDepth", SASName)
            dIBGDepth = InsideBoulevardGravelDepthDefault
        End If
        If dSWDepth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadDepth, "SidewalkDepth", SASName)
            dSWDepth = SidewalkDepthDefault
        End If
        If dSWGDepth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadDepth, "SidewalkGravelDepth", SASName)
            dSWGDepth = SidewalkGravelDepthDefault
        End If
        If dOBDepth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadDepth, "OutsideBoulevardDepth", SASName)
            dOBDepth = OutsideBoulevardDepthDefault
        End If
        If dOBGDepth < 0.0 Then
            RecordError(corridorState, eCorridorError.BadDepth, "OutsideBoulevardGravelDepth", SASName)
            dOBGDepth = OutsideBoulevardGravelDepthDefault
        End If

        'Adjust GranWidth if necessary
        If iConfiguration = 3 Then        'Both sides
            ' Wedge width may not exceed the combined width of the pieces present in the
            ' configuration. Example: configuration 2 with inside boulevard 0.2, sidewalk 0.05 and
            ' gran width 0.3 clamps gran width to 0.25.
            If dIBWidth + dSWWidth + dOBWidth < dGranWidth Then
                dGranWidth = dIBWidth + dSWWidth + dOBWidth
            End If
        ElseIf iConfiguration = 1 Then    'No sidewalk, inside boulevard only
            If dIBWidth < dGranWidth Then
                dGranWidth = dIBWidth
            End If
        ElseIf iConfiguration = 4 Then    'Sidewalk, no boulevards
            If dSWWidth < dGranWidth Then
                dGranWidth = dSWWidth
            End If
        ElseIf iConfiguration = 2 Then    'Inside boulevard + sidewalk
            If dIBWidth + dSWWidth < dGranWidth Then
                dGranWidth = dIBWidth + dSWWidth
            End If
        ElseIf iConfiguration = 5 Then    'Sidewalk + outside boulevard
            If dSWWidth + dOBWidth < dGranWidth Then
                dGranWidth = dSWWidth + dOBWidth
            End If
        End If

        '   Always define the alignment
        '   Note: If for whatever reason you want to define an alignment, you should do so before you leave this subroutine.
        Dim iSideIndicator As Double = 1.0
        ' Offsets are multiplied by this sign, so side 1 builds toward decreasing offset.
        ' Elevation steps use width times slope unchanged.
        If iSide = 1 Then iSideIndicator = -1.0
        oAlignment = Nothing

        '   Store the origin point
        oPT = New PointInMem

        '   Get the alignment
        GetAlignmentAndOrigin(corridorState, oAlignmentID, oPT) 'Make call to Utilities.vb function to set overall alignment

        ' Working copies of slopes and widths, defaulting to the parameters and overwritten below
        ' when targets resolve in width-and-slope mode.
        Dim dLS As Double = dIBSlope
        Dim dRS As Double = dSWSlope
        Dim dTS As Double = dOBSlope
        Dim dL As Double = dIBWidth
        Dim dR As Double = dSWWidth
        Dim dT As Double = dOBWidth
        Dim dJ As Double = dIAGWidth
        Dim dQ As Double = dOAGWidth


        ' Width targets are processed before elevation targets because each elevation target
        ' divides by the width just resolved.
        If corridorState.Mode = eCorridorMode.kWidthAndSlopeMode Then

            '   1. Set inside boulevard width.
            Try
                oTargetOffsetBoulevardInside = Nothing
                oTargetOffsetBoulevardInside = oParamsOT.Value("Inside Boulevard Width")
                If CalcAlignmentOffsetToThisAlignment(oAlignmentID,
                                               oPT.Station,
                                               oTargetOffsetBoulevardInside,
                                               GetSide(iSide),
                                               dIBTargetOffset,
                                               dIBTargetElevation,
                                               dIBTargetStation) Then
                    ' Rejects a target lying on the wrong side of the attachment point: above the
                    ' origin offset for side 1, below it for side 0. Such a target abandons the
                    ' whole drawing through GetOut, so no points are added for this station.
                    If (dIBTargetOffset > oPT.Offset And iSide = 1) Or (dIBTargetOffset < oPT.Offset And iSide = 0) Then
                        RecordError(corridorState, eCorridorError.BadTargetValue, "Inside boulevard width target", SASName)
                        GoTo GetOut
                    Else
                        If dIBTargetOffset = oPT.Offset Then
                            dL = 0.0
                        Else
                            ' Width is the distance from the origin. Example: origin offset 4.0
                            ' and target offset 6.5 give dL = 2.5.
                            dL = Math.Abs(dIBTargetOffset - oPT.Offset)
                        End If
                    End If
                Else
                    ' Unresolved target keeps the parameter width and only records a warning.
                    RecordWarning(corridorState, eCorridorError.NullTargetValue, "Inside Boulevard Width", SASName)
                End If
            Catch ex As Exception
            End Try

            '   2. Set sidewalk width.
            Try
                oTargetOffsetSidewalk = Nothing
                oTargetOffsetSidewalk = oParamsOT.Value("Sidewalk Width")
                If CalcAlignmentOffsetToThisAlignment(oAlignmentID,
                                               oPT.Station,
                                               oTargetOffsetSidewalk,
                                               GetSide(iSide),
                                               dSWTargetOffset,
                                               dSWTargetElevation,
                                               dSWTargetStation) Then
                    If (dSWTargetOffset > oPT.Offset And iSide = 1) Or (dSWTargetOffset < oPT.Offset And iSide = 0) Then
                        RecordError(corridorState, eCorridorError.BadTargetValue, "Sidewalk width target", SASName)
                        GoTo GetOut
                    Else
                        If dSWTargetOffset = oPT.Offset Then
                            dR = 0.0
                        Else
                            dR = Math.Abs(dSWTargetOffset - oPT.Offset)
                        End If
                        ' Sidewalk target is measured from the origin, so the inside boulevard
                        ' width is removed when that boulevard lies in between. Example:
                        ' configuration 2, dL 2.5, origin 4.0, target 8.0 gives dR = 4.0 - 2.5 =
                        ' 1.5.
                        If (iConfiguration = 2) Or (iConfiguration = 3) Then     'If there is an IB attached to the sidewalk
                            dR = dR - dL
                        ElseIf iConfiguration = 1 Then    'No sidewalk, inside boulevard only
                            dR = 0.0
                        End If
                        ' Target inside the boulevard would give a negative sidewalk width, so it
                        ' is treated as a bad target and drawing stops.
                        If dR < 0 Then
                            RecordError(corridorState, eCorridorError.BadTargetValue, "Sidewalk width target", SASName)
                            GoTo GetOut
                        End If
                    End If
                Else
                    RecordWarning(corridorState, eCorridorError.NullTargetValue, "Sidewalk Width", SASName)
                End If
            Catch ex As Exception
            End Try

            '   3. Set outside boulevard width.
            Try
                oTargetOffsetBoulevardOutside = Nothing
                oTargetOffsetBoulevardOutside = oParamsOT.Value("Outside Boulevard Width")
                If CalcAlignmentOffsetToThisAlignment(oAlignmentID,
                                               oPT.Station,
                                               oTargetOffsetBoulevardOutside,
                                               GetSide(iSide),
                                               dOBTargetOffset,
                                               dOBTargetElevation,
                                               dOBTargetStation) Then
                    If (dOBTargetOffset > oPT.Offset And iSide = 1) Or (dOBTargetOffset < oPT.Offset And iSide = 0) Then
                        RecordError(corridorState, eCorridorError.BadTargetValue, "Outside boulevard width target", SASName)
                        GoTo GetOut
                    Else
                        If dOBTargetOffset = oPT.Offset Then
                            dT = 0.0
                        Else
                            dT = Math.Abs(dOBTargetOffset - oPT.Offset)
                        End If
                        If iConfiguration = 3 Then     'Both sides, inside boulevard + sidewalk + outside boulevard
                            ' Outside boulevard width is what remains past the pieces before it.
                            ' Example: configuration 3, distance 5.0, dR 1.5, dL 2.5 gives dT =
                            ' 1.0. Configurations without an outside boulevard get 0.
                            dT = dT - dR - dL
                        ElseIf iConfiguration = 5 Then      'Sidewalk + outside boulevard
                            dT = dT - dR
                        Else
                            dT = 0.0
                        End If
                        If dT < 0 Then
                            RecordError(corridorState, eCorridorError.BadTargetValue, "Outside boulevard width target", SASName)
                            GoTo GetOut
                        End If
                    End If
                Else
                    RecordWarning(corridorState, eCorridorError.NullTargetValue, "Outside Boulevard Width", SASName)
                End If
            Catch ex As Exception
            End Try

            '   4a. Set inside sidewalk elevation.
            Try
                oTargetElevationSidewalkInside = oParamsET.Value("Inside Sidewalk Elevation")
                Try
                    Dim dElevation As Double = oTargetElevationSidewalkInside.GetElevation(oAlignmentID,
                                                                                   oPT.Station,
                                                                                   GetSide(iSide))
                    ' Slope across the first width from origin to target. Example: origin
                    ' elevation 100.00, target 100.05 and dL 2.5 give dLS = 0.02.
                    dLS = (dElevation - oPT.Elevation) / dL
                Catch ex As Exception
                    RecordWarning(corridorState, eCorridorError.NullTargetValue, "Inside Sidewalk Elevation", SASName)
                End Try
            Catch ex As Exception
            End Try

            '   4b. Set outside sidewalk elevation.
            Try
                oTargetElevationSidewalkOutside = oParamsET.Value("Outside Sidewalk Elevation")
                Try
                    Dim dElevation As Double = oTargetElevationSidewalkOutside.GetElevation(oAlignmentID,
                                                                                   oPT.Station,
                                                                                   GetSide(iSide))
                    Dim dElev0 As Double = oPT.Elevation
                    ' In configurations with an inside boulevard the sidewalk starts at the
                    ' boulevard's outer edge, so the start elevation is raised by dL times dLS
                    ' before dividing by dR.
                    If iConfiguration = 1 Or iConfiguration = 2 Or iConfiguration = 3 Then
                        dElev0 = dElev0 + (dL * dLS)
                    End If
                    ' Example: configuration 2 with start 100.05, target 100.08 and dR 1.5 gives
                    ' dRS = 0.02.
                    dRS = (dElevation - dElev0) / dR
                Catch ex As Exception
                    RecordWarning(corridorState, eCorridorError.NullTargetValue, "Outside Sidewalk Elevation", SASName)
                End Try
            Catch ex As Exception
            End Try

            '   4c. Set outside boulevard elevation.
            Try
                oTargetElevationBoulevardOutside = oParamsET.Value("Outside Boulevard Elevation")
                Try
                    Dim dElevation As Double = oTargetElevationBoulevardOutside.GetElevation(oAlignmentID,
                                                                                   oPT.Station,
                                                                                   GetSide(iSide))
                    Dim dElev0 As Double = oPT.Elevation
                    If iConfiguration = 1 Or iConfiguration = 2 Or iConfiguration = 3 Then
                        dElev0 = dElev0 + (dL * dLS)
                    End If
                    ' Outside boulevard start is found by stacking the preceding pieces' rises,
                    ' inside boulevard then sidewalk, matching the order the coordinates are built
                    ' below.
                    If iConfiguration = 2 Or iConfiguration = 3 Or iConfiguration = 4 Or iConfiguration = 5 Then
                        dElev0 = dElev0 + (dR * dRS)
                    End If
                    dTS = (dElevation - dElev0) / dT
                Catch ex As Exception
                    RecordWarning(corridorState, eCorridorError.NullTargetValue, "Outside Boulevard Elevation", SASName)
                End Try
            Catch ex As Exception
            End Try
        End If

        'Build the coordinates

        '   Set the station position
        Dim dStation As Double = 0.0#

        '   Set the first point
        dOffsets(1) = 0.0#
        ' Point 1 is the attachment point, so every coordinate below is relative to it.
        dElevations(1) = 0.0#

        ' Curb gravel slots 37-44 are cleared each call because the arrays are fields. The code
        ' below fills them only when curb gravel data applies to this station.
        For i As Integer = 37 To 44
            dOffsets(i) = 0.0#
            dElevations(i) = 0.0#
        Next

        'Logic that can be used more than once is now optimized here
        Dim IsBlvd As Boolean = iConfiguration < 4 And dL > 0 And dIBDepth + dIBGDepth > 0
        Dim IsSWalk As Boolean = iConfiguration > 1 And dR > 0 And dSWDepth + dSWGDepth > 0
        Dim IsOBlvd As Boolean = (iConfiguration = 3 Or iConfiguration = 5) And dT > 0 And dOBDepth + dOBGDepth > 0
        Dim IsDatum As Boolean
        Dim IsSubGrade As Boolean
        Dim bResetPending As Boolean
        Dim bUseCut As Boolean

        IsDatum = False
        IsSubGrade = False
        bResetPending = False
        bUseCut = False
        bPCB = False

        'Bottom of added gravels reset
        If dR = 0 Or dSWDepth = 0 Or dSWGDepth = 0 Or Not IsBlvd Then dJ = 0
        ' Added gravel is kept only when the sidewalk has width, concrete depth and gravel depth
        ' and the boulevard it extends under exists.
        If dR = 0 Or dSWDepth = 0 Or dSWGDepth = 0 Or Not IsOBlvd Then dQ = 0
        ' Added gravel as wide as the boulevard or wider would leave no boulevard bottom before
        ' the step, so it is dropped with an info record.
        If IsBlvd AndAlso dL - dJ <= 0 Then
            RecordInfo(corridorState, eCorridorError.NoError, "Inside boulevard added gravels exceeds boulevard width, parameter ignored", SASName)
            dJ = 0
        End If
        If IsOBlvd AndAlso dT - dQ <= 0 Then
            RecordInfo(corridorState, eCorridorError.NoError, "Outside boulevard added gravels exceeds boulevard width, parameter ignored", SASName)
            dQ = 0
        End If

        ' Legacy mode takes curb gravel coordinates as stored. Other modes accept them only if
        ' their recorded origin matches this station's origin within 0.0001 and then subtract the
        ' origin to make them relative.
        If corridorState.Mode = eCorridorMode.kLegacyMode Then
            ' Both Offset1 and Elevation1 equal to 9.99 is the condition under which the stored
            ' values are used in legacy mode, after Offset1 and Elevation1 are reset to 0.
            If CurbGravelsPosition(iSide).Offset1 = 9.99 And CurbGravelsPosition(iSide).Elevation1 = 9.99 Then
                'No existing coordinates have been defined (happens when Pavement assembly is not used)
                CurbGravelsPosition(iSide).Offset1 = 0.0 : CurbGravelsPosition(iSide).Elevation1 = 0.0
                dOffsets(37) = CurbGravelsPosition(iSide).Offset2 : dElevations(37) = CurbGravelsPosition(iSide).Elevation2
                dOffsets(38) = CurbGravelsPosition(iSide).Offset2 : dElevations(38) = CurbGravelsPosition(iSide).Elevation3
                dOffsets(39) = CurbGravelsPosition(iSide).Offset2 : dElevations(39) = CurbGravelsPosition(iSide).Elevation4
                dOffsets(40) = CurbGravelsPosition(iSide).Offset2 : dElevations(40) = CurbGravelsPosition(iSide).Elevation5
                ' A datum wedge is attempted only when the curb gravel layers have thickness.
                ' Example: elevations 37 at -0.20 and 40 at -0.45 differ by 0.25, so with
                ' SidewalkGravels 1 IsDatum is True.
                IsDatum = Math.Abs(dElevations(40) - dElevations(37)) > 0.001 And iSidewalkGravels = 1
                ' Curb gravel outer edge differing from its inner edge in offset means the datum
                ' is reset: the boulevard or sidewalk bottom is re-intersected with the line
                ' through 41 and 37.
                IsSubGrade = Math.Abs(CurbGravelsPosition(iSide).Offset2 - CurbGravelsPosition(iSide).Offset1) > 0.001
                bResetPending = IsSubGrade
                dShoulderSlope = CurbGravelsPosition(iSide).ShoulderCrossfall
                dSubgradeSlope = CurbGravelsPosition(iSide).SubgradeCrossfall
                bPCB = True
            End If
        ElseIf Math.Abs(CurbGravelsPosition(iSide).Offset1 - oPT.Offset) < 0.0001 AndAlso Math.Abs(CurbGravelsPosition(iSide).Elevation1 - oPT.Elevation) < 0.0001 Then
            ' Points 37-40 share one offset, the curb gravel outer edge, and stack the four
            ' recorded elevations downward.
            dOffsets(37) = CurbGravelsPosition(iSide).Offset2 - oPT.Offset : dElevations(37) = CurbGravelsPosition(iSide).Elevation2 - oPT.Elevation
            dOffsets(38) = dOffsets(37) : dElevations(38) = CurbGravelsPosition(iSide).Elevation3 - oPT.Elevation
            dOffsets(39) = dOffsets(37) : dElevations(39) = CurbGravelsPosition(iSide).Elevation4 - oPT.Elevation
            dOffsets(40) = dOffsets(37) : dElevations(40) = CurbGravelsPosition(iSide).Elevation5 - oPT.Elevation
            IsDatum = Math.Abs(dElevations(40) - dElevations(37)) > 0.001 And iSidewalkGravels = 1
            IsSubGrade = Math.Abs(CurbGravelsPosition(iSide).Offset2 - CurbGravelsPosition(iSide).Offset1) > 0.001
            bResetPending = IsSubGrade
            dShoulderSlope = CurbGravelsPosition(iSide).ShoulderCrossfall
            dSubgradeSlope = CurbGravelsPosition(iSide).SubgradeCrossfall
            bPCB = True
        End If

        If IsSubGrade Then
            'The datum must be reset before it can be used
            dOffsets(1) = dOffsets(37)
            ' Point 1 moves out to the curb gravel edge and rises along the first slope. Example:
            ' indicator 1, offset 0.6 and dLS 0.02 give point 1 at (0.6, 0.012); on side 1 the
            ' signs cancel to the same elevation.
            dElevations(1) = dElevations(1) + iSideIndicator * dOffsets(1) * dLS
        End If

        If IsBlvd Then

            ' Point 2 is the top outer edge and point 3 the bottom under point 1.
            dOffsets(2) = dOffsets(1) + iSideIndicator * dL
            dElevations(2) = dElevations(1) + dL * dLS

            dOffsets(3) = dOffsets(1)
            dElevations(3) = dElevations(1) - dIBDepth

            ' Step where a shallower sidewalk meets a deeper boulevard over added gravel. Example:
            ' dL 1.5, dJ 0.3, boulevard depth 0.15, sidewalk depth 0.1 puts point 4 at 1.2 along
            ' the bottom, point 5 0.05 above it and point 6 0.1 below point 2.
            If IsSWalk And dSWDepth < dIBDepth And dJ > 0 Then
                dOffsets(4) = dOffsets(3) + iSideIndicator * (dL - dJ)
                dElevations(4) = dElevations(3) + (dL - dJ) * dLS
                dOffsets(5) = dOffsets(4)
                dElevations(5) = dElevations(4) + (dIBDepth - dSWDepth)
                dOffsets(6) = dOffsets(2)
                dElevations(6) = dElevations(2) - dSWDepth
            Else
                ' No step: points 5 and 6 collapse onto 4, and the hiding code later hides them.
                dOffsets(4) = dOffsets(2)
                dElevations(4) = dElevations(2) - dIBDepth
                dOffsets(5) = dOffsets(4)
                dElevations(5) = dElevations(4)
                dOffsets(6) = dOffsets(4)
                dElevations(6) = dElevations(4)
            End If

            dOffsets(7) = dOffsets(3)
            dElevations(7) = dElevations(3)

            ' Gravel layer hangs from the material bottom: point 7 copies point 3 and point 9 lies
            ' the gravel depth below.
            dOffsets(9) = dOffsets(7)
            dElevations(9) = dElevations(7) - dIBGDepth

            ' Sidewalk no deeper than the boulevard material: the gravel bottom steps at dL - dJ
            ' and points 11 and 12 collapse onto 10.
            If IsSWalk And dSWDepth <= dIBDepth And dJ > 0 Then
                dOffsets(8) = dOffsets(7) + iSideIndicator * (dL - dJ)
                dElevations(8) = dElevations(7) + (dL - dJ) * dLS
                dOffsets(10) = dOffsets(8)
                dElevations(10) = dElevations(8) - dIBGDepth
                dOffsets(11) = dOffsets(10)
                dElevations(11) = dElevations(10)
                dOffsets(12) = dOffsets(10)
                dElevations(12) = dElevations(10)
            ElseIf IsSWalk And dSWDepth > dIBDepth And dSWDepth < dIBDepth + dIBGDepth And dJ > 0 Then
                ' Sidewalk bottom falls inside the boulevard gravel, so the step is cut into the
                ' gravel. Point 12 ends at point 2's elevation minus the sidewalk depth, matching
                ' the sidewalk concrete bottom. Example: boulevard depth 0.05, gravel 0.1 and
                ' sidewalk 0.1 move point 11 up 0.05 and point 12 down 0.05.
                dOffsets(8) = dOffsets(7) + iSideIndicator * dL
                dElevations(8) = dElevations(7) + dL * dLS
                dOffsets(10) = dOffsets(9) + iSideIndicator * (dL - dJ)
                dElevations(10) = dElevations(9) + (dL - dJ) * dLS
                dOffsets(11) = dOffsets(10)
                dElevations(11) = dElevations(10) + (dIBDepth + dIBGDepth - dSWDepth)
                dOffsets(12) = dOffsets(8)
                dElevations(12) = dElevations(8) - (dSWDepth - dIBDepth)
            Else
                ' No step: the gravel is a plain band under the boulevard material.
                dOffsets(8) = dOffsets(7) + iSideIndicator * dL
                dElevations(8) = dElevations(7) + dL * dLS
                dOffsets(10) = dOffsets(8)
                dElevations(10) = dElevations(8) - dIBGDepth
                dOffsets(11) = dOffsets(10)
                dElevations(11) = dElevations(10)
                dOffsets(12) = dOffsets(10)
                dElevations(12) = dElevations(10)
            End If

            ' Re-intersects the line through points 41 and 37 with the material bottom (3-4) into
            ' 42 and with the gravel bottom (9-10) into 44. The points are moved there once hiding
            ' is decided.
            If IsSubGrade Then
                'Reset inside boulevard elevations if the datum has been reset
                Intersect(dOffsets(41), dElevations(41),
                          dOffsets(37), dElevations(37),
                          dOffsets(3), dElevations(3),
                          dOffsets(4), dElevations(4),
                          dOffsets(42), dElevations(42), ExtensionType.kBoth)
                ' Crossing below the curb gravel top is replaced by a crossing with a vertical
                ' line through point 37.
                If dElevations(42) < dElevations(37) Then
                    Intersect(dOffsets(37), dElevations(37) + 10.0,
                              dOffsets(37), dElevations(37),
                              dOffsets(3), dElevations(3),
                              dOffsets(4), dElevations(4),
                              dOffsets(42), dElevations(42), ExtensionType.kBoth)
                End If
                ' Point 43 starts the gravel top at the material bottom crossing, since both
                ' layers share that edge.
                dOffsets(43) = dOffsets(42)
                dElevations(43) = dElevations(42)
                Intersect(dOffsets(41), dElevations(41),
                          dOffsets(37), dElevations(37),
                          dOffsets(9), dElevations(9),
                          dOffsets(10), dElevations(10),
                          dOffsets(44), dElevations(44), ExtensionType.kBoth)
                If dElevations(44) < dElevations(37) Then
                    Intersect(dOffsets(37), dElevations(37) + 10.0,
                              dOffsets(37), dElevations(37),
                              dOffsets(9), dElevations(9),
                              dOffsets(10), dElevations(10),
                              dOffsets(44), dElevations(44), ExtensionType.kBoth)
                End If
                'Blvd links will be drawn even if 0 thick
                bResetPending = False
            End If
        Else
            ' Without an inside boulevard all its points sit on point 1, so the sidewalk starts at
            ' the origin. They are hidden when the points are added.
            For i = 2 To 12
                'These points will be hidden on output
                dOffsets(i) = dOffsets(1)
                dElevations(i) = dElevations(1)
            Next
        End If

        If IsSWalk Then

            ' Sidewalk starts where the inside boulevard ended. Points 18 and 19 repeat the
            ' concrete bottom as the gravel top so the gravel shape has its own corners.
            dOffsets(13) = dOffsets(2) : dElevations(13) = dElevations(2)
            dOffsets(14) = dOffsets(13) + iSideIndicator * dR : dElevations(14) = dElevations(13) + dR * dRS
            'Bottom of sidewalk concrete
            dOffsets(15) = dOffsets(13) : dElevations(15) = dElevations(13) - dSWDepth
            dOffsets(16) = dOffsets(14) : dElevations(16) = dElevations(14) - dSWDepth
            dOffsets(18) = dOffsets(15) : dElevations(18) = dElevations(15)
            dOffsets(19) = dOffsets(16) : dElevations(19) = dElevations(16)
            'Bottom of sidewalk gravels
            dOffsets(22) = dOffsets(18) : dElevations(22) = dElevations(18) - dSWGDepth
            dOffsets(23) = dOffsets(19) : dElevations(23) = dElevations(19) - dSWGDepth
            'Inside added gravel
            If dJ > 0.0 Then
                ' Inside added gravel runs back toward the origin by dJ along the inside boulevard
                ' slope. Example: dJ 0.3 with dLS 0.02 puts point 17 0.3 inward and 0.006 lower
                ' than point 18.
                dOffsets(17) = dOffsets(18) - iSideIndicator * dJ : dElevations(17) = dElevations(18) - dJ * dLS
                dOffsets(21) = dOffsets(17) : dElevations(21) = dElevations(17) - dSWGDepth
                ' Raises the added gravel edge when the boulevard gravel bottom sits higher, so
                ' the sidewalk gravel top does not pass below the boulevard gravel.
                If dElevations(10) > dElevations(17) Then
                    dElevations(17) = dElevations(17) + dElevations(10) - dElevations(18)
                End If
            Else
                dOffsets(17) = dOffsets(18) : dElevations(17) = dElevations(18)
                dOffsets(21) = dOffsets(22) : dElevations(21) = dElevations(22)
            End If
            'Outside added gravel
            If dQ > 0.0 Then
                ' Outside added gravel extends outward by dQ along the outside boulevard slope.
                dOffsets(20) = dOffsets(19) + iSideIndicator * dQ : dElevations(20) = dElevations(19) + dQ * dTS
                dOffsets(24) = dOffsets(20) : dElevations(24) = dElevations(20) - dSWGDepth
            Else
                dOffsets(20) = dOffsets(19) : dElevations(20) = dElevations(19)
                dOffsets(24) = dOffsets(23) : dElevations(24) = dElevations(23)
            End If

            ' Runs only when the inside boulevard did not already reset the datum. It uses the
            ' concrete bottom (15-16) and gravel bottom (22-23) instead.
            If IsSubGrade And bResetPending Then
                'Reset inside boulevard elevations if the datum has been reset
                Intersect(dOffsets(41), dElevations(41),
                          dOffsets(37), dElevations(37),
                          dOffsets(15), dElevations(15),
                          dOffsets(16), dElevations(16),
                          dOffsets(42), dElevations(42), ExtensionType.kBoth)
                If dElevations(42) < dElevations(37) Then
                    Intersect(dOffsets(37), dElevations(37) + 10.0,
                              dOffsets(37), dElevations(37),
                              dOffsets(15), dElevations(15),
                              dOffsets(16), dElevations(16),
                              dOffsets(42), dElevations(42), ExtensionType.kBoth)
                End If
                dOffsets(43) = dOffsets(42)
                dElevations(43) = dElevations(42)
                Intersect(dOffsets(41), dElevations(41),
                          dOffsets(37), dElevations(37),
                          dOffsets(22), dElevations(22),
                          dOffsets(23), dElevations(23),
                          dOffsets(44), dElevations(44), ExtensionType.kBoth)
                If dElevations(44) < dElevations(37) Then
                    Intersect(dOffsets(37), dElevations(37) + 10.0,
                              dOffsets(37), dElevations(37),
                              dOffsets(22), dElevations(22),
                              dOffsets(23), dElevations(23),
                              dOffsets(44), dElevations(44), ExtensionType.kBoth)
                End If
                'Blvd link will be drawn even if 0 thick
                bResetPending = False
            End If
        Else
            ' Without a sidewalk its points collapse onto point 2, the inside boulevard's outer
            ' top.
            For i = 13 To 24
                'These points will be hidden on output
                dOffsets(i) = dOffsets(2)
                dElevations(i) = dElevations(2)
            Next
        End If

        If IsOBlvd Then
            ' Point 26 starts at the sidewalk's outer top and point 25 is the outer edge. Inner
            ' bottom points are measured back inward from the outer edge.
            dOffsets(26) = dOffsets(14) : dElevations(26) = dElevations(14)
            dOffsets(25) = dOffsets(26) + iSideIndicator * dT : dElevations(25) = dElevations(26) + dT * dTS
            dOffsets(27) = dOffsets(25) : dElevations(27) = dElevations(25) - dOBDepth
            ' Mirror of the inside step, with dQ replacing dJ and walking back from point 27
            ' toward the sidewalk.
            If IsSWalk And dSWDepth < dOBDepth And dQ > 0 Then
                dOffsets(28) = dOffsets(27) - iSideIndicator * (dT - dQ) : dElevations(28) = dElevations(27) - (dT - dQ) * dTS
                dOffsets(29) = dOffsets(28) : dElevations(29) = dElevations(28) + (dOBDepth - dSWDepth)
                dOffsets(30) = dOffsets(26) : dElevations(30) = dElevations(26) - dSWDepth
            Else
                dOffsets(28) = dOffsets(26) : dElevations(28) = dElevations(26) - dOBDepth
                dOffsets(29) = dOffsets(28) : dElevations(29) = dElevations(28)
                dOffsets(30) = dOffsets(28) : dElevations(30) = dElevations(28)
            End If

            dOffsets(31) = dOffsets(27) : dElevations(31) = dElevations(27)
            dOffsets(33) = dOffsets(31) : dElevations(33) = dElevations(31) - dOBGDepth

            ' Same three cases as the inside gravel layer, mirrored toward the sidewalk.
            If IsSWalk And dSWDepth <= dOBDepth And dQ > 0 Then
                dOffsets(32) = dOffsets(31) - iSideIndicator * (dT - dQ) : dElevations(32) = dElevations(31) - (dT - dQ) * dTS
                dOffsets(34) = dOffsets(32) : dElevations(34) = dElevations(32) - dOBGDepth
                dOffsets(35) = dOffsets(34) : dElevations(35) = dElevations(34)
                dOffsets(36) = dOffsets(34) : dElevations(36) = dElevations(34)
            ElseIf IsSWalk And dSWDepth > dOBDepth And dSWDepth < dOBDepth + dOBGDepth And dQ > 0 Then
                dOffsets(32) = dOffsets(31) - iSideIndicator * dT : dElevations(32) = dElevations(31) - dT * dTS
                dOffsets(34) = dOffsets(33) - iSideIndicator * (dT - dQ) : dElevations(34) = dElevations(33) - (dT - dQ) * dTS
                dOffsets(35) = dOffsets(34) : dElevations(35) = dElevations(34) + (dOBDepth + dOBGDepth - dSWDepth)
                dOffsets(36) = dOffsets(32) : dElevations(36) = dElevations(32) - (dSWDepth - dOBDepth)
            Else
                dOffsets(32) = dOffsets(31) - iSideIndicator * dT : dElevations(32) = dElevations(31) - dT * dTS
                dOffsets(34) = dOffsets(33) - iSideIndicator * dT : dElevations(34) = dElevations(33) - dT * dTS
                dOffsets(35) = dOffsets(34) : dElevations(35) = dElevations(34)
                dOffsets(36) = dOffsets(34) : dElevations(36) = dElevations(34)
                If IsSWalk And dQ > 0 Then
                    ' Raises the outside added gravel corner by the difference when the boulevard
                    ' gravel bottom lies above it, keeping the sidewalk gravel outline from
                    ' crossing the boulevard gravel.
                    If dElevations(34) > dElevations(20) Then
                        'If points 30 to 36 are raised because of slope, increase the slope of 20 to 24 to avoid
                        'an error in corridor processing
                        dElevations(20) = dElevations(20) + dElevations(34) - dElevations(19)
                    End If
                End If
            End If
        Else
            ' Without an outside boulevard its points collapse onto point 14, the sidewalk's outer
            ' top.
            For i = 25 To 36
                'These points will be hidden on output
                dOffsets(i) = dOffsets(14)
                dElevations(i) = dElevations(14)
            Next i
        End If

        '=========================================================================================================================
        '   Calculate the location of the datum point for possible auto point creation
        sFillInner = ""
        ' Comma lists of point numbers filled by IntersectBSBBase, one for each side of a
        ' crossing. They feed the wedge and datum link strings below.
        sFillOuter = ""
        sCutInner = ""
        sDatum = ""

        Dim dXInt As Double
        Dim dYInt As Double

        ' The loop body runs once. Each failure clears IsDatum and exits, and success exits with
        ' IsDatum still True.
        While IsDatum        'use While so we can exit when an error occurs

            ' Point 45 lies gran width out from the bottom curb gravel edge along the subgrade
            ' slope.
            dOffsets(45) = dOffsets(40) + iSideIndicator * dGranWidth
            dElevations(45) = dElevations(40) + dSubgradeSlope * dGranWidth
            dOffsets(46) = dOffsets(45)
            ' Point 46 starts one unit above 45 only to give a vertical search direction. It is
            ' replaced by the crossing found with the layer bottoms.
            dElevations(46) = dElevations(45) + 1
            With Me
                If .IntersectBSBBase(45, 46, dXInt, dYInt, False, sFillInner, sFillOuter) Then
                    dElevations(46) = dYInt
                Else
                    IsDatum = False : Exit While
                End If
            End With

            ' Cut line direction from point 45: one unit outward and dCutSlope up, or straight up
            ' when the slope is near CutSlopeDefault's magnitude.
            dOffsets(47) = dOffsets(45) + iSideIndicator * If(Math.Abs(dCutSlope) > Math.Abs(CutSlopeDefault) - 10.0, 0.0, 1.0)
            dElevations(47) = dElevations(45) + 1 * dCutSlope
            With Me
                ' Reverse search is requested when point 47's offset magnitude is smaller than
                ' 45's. On success point 47 moves to the crossing with the layer bottoms.
                If .IntersectBSBBase(45, 47, dXInt, dYInt, Math.Abs(dOffsets(47)) < Math.Abs(dOffsets(45)), sCutInner, sDatum) Then
                    dOffsets(47) = dXInt : dElevations(47) = dYInt
                Else
                    IsDatum = False : Exit While
                End If
            End With

            ' Fill line from point 46: one unit outward and dFillSlope down. Example: default 2/3
            ' on side 0 places point 48 at 46's offset + 1, 0.667 lower.
            dOffsets(NumPoints) = dOffsets(46) + iSideIndicator * If(Math.Abs(dFillSlope) > Math.Abs(CutSlopeDefault) - 10.0, 0.0, 1.0)
            dElevations(NumPoints) = dElevations(46) - 1 * dFillSlope
            ' Fill line must meet the subgrade line through points 40 and 45.
            If Intersect(dOffsets(40), dElevations(40),
                         dOffsets(45), dElevations(45),
                         dOffsets(46), dElevations(46),
                         dOffsets(NumPoints), dElevations(NumPoints),
                         dXInt, dYInt, ExtensionType.kBoth) Then
                ' Crossing is accepted only if it lies farther out than point 45 and below point
                ' 46. Point 48 then moves there and 46 is re-found by searching from 48 toward 46.
                If Math.Abs(dXInt) > Math.Abs(dOffsets(45)) And dYInt < dElevations(46) Then
                    dOffsets(NumPoints) = dXInt : dElevations(NumPoints) = dYInt
                    With Me
                        If .IntersectBSBBase(NumPoints, 46, dXInt, dYInt, False, sFillInner, sFillOuter) Then
                            dOffsets(46) = dXInt : dElevations(46) = dYInt : Exit While
                        End If
                    End With
                    IsDatum = False : Exit While
                Else
                    IsDatum = False : Exit While
                End If
            Else
                IsDatum = False : Exit While
            End If

        End While


        'Compare the datum points with the existing surface
        Dim dElev45, dElev46, dElev47, dElev48 As Double
        Dim dSurf45, dSurf46, dSurf47, dSurf48 As Double
        Dim bOnSurf45, bOnSurf46, bOnSurf47, bOnSurf48 As Boolean
        Dim bBelow45, bBelow46, bBelow47, bBelow48 As Boolean
        ' Cut or fill is chosen from the surface only in width-and-slope mode. Relative elevations
        ' are made absolute by adding the origin elevation.
        If IsDatum And corridorState.Mode = eCorridorMode.kWidthAndSlopeMode Then
            dElev45 = oPT.Elevation + dElevations(45)
            dElev46 = oPT.Elevation + dElevations(46)
            dElev47 = oPT.Elevation + dElevations(47)
            dElev48 = oPT.Elevation + dElevations(NumPoints)
            Try
                Dim oSurfaceID As AD.ObjectId = oParamsISrf.Value("Existing Surface")
                Try
                    ' Each sample is taken at the origin offset plus the point's relative offset.
                    ' Any point off the surface cancels the datum wedge in the Finally block.
                    bOnSurf45 = CalcElevationOnSurface(oTM, oSurfaceID, oAlignmentID, oPT.Station, oPT.Offset + dOffsets(45), dSurf45)
                    bOnSurf46 = CalcElevationOnSurface(oTM, oSurfaceID, oAlignmentID, oPT.Station, oPT.Offset + dOffsets(46), dSurf46)
                    bOnSurf47 = CalcElevationOnSurface(oTM, oSurfaceID, oAlignmentID, oPT.Station, oPT.Offset + dOffsets(47), dSurf47)
                    bOnSurf48 = CalcElevationOnSurface(oTM, oSurfaceID, oAlignmentID, oPT.Station, oPT.Offset + dOffsets(NumPoints), dSurf48)
                Catch ex As Exception
                    bOnSurf45 = False
                    bOnSurf46 = False
                    bOnSurf47 = False
                    bOnSurf48 = False
                Finally
                    If bOnSurf45 And bOnSurf46 And bOnSurf47 And bOnSurf48 Then
                        bBelow45 = dElev45 < dSurf45
                        bBelow46 = dElev46 < dSurf46
                        bBelow47 = dElev47 < dSurf47
                        bBelow48 = dElev48 < dSurf48
                    Else
                        IsDatum = False
                    End If
                End Try
            Catch ex As Exception
                IsDatum = False
            End Try
            If IsDatum Then
                ' A point at or above the surface adds its weight (45:1, 46:2, 47:4, 48:8) and a
                ' point below adds 0. Totals 0-5 and 8-13 choose cut, 6 is decided by distance,
                ' and 7, 14 and 15 keep fill.
                Select Case If(bBelow48, 0, 8) + If(bBelow47, 0, 4) + If(bBelow46, 0, 2) + If(bBelow45, 0, 1)
                    Case 0, 1, 2, 3, 4, 5, 8, 9, 10, 11, 12, 13
                        bUseCut = True
                    Case 6
                        ' Total 6 means 46 and 47 are above and 45 and 48 below. Cut is chosen
                        ' when 45 and 48 together lie farther from the surface than 46 and 47
                        ' together.
                        If Math.Abs(dSurf45 - dElev45) + Math.Abs(dSurf48 - dElev48) > Math.Abs(dElev46 - dSurf46) + Math.Abs(dElev47 - dSurf47) Then
                            bUseCut = True
                        End If
                End Select
            End If
        End If

        If IsDatum Then
            ' Force overrides the surface decision, and it also applies in other modes where no
            ' surface test ran.
            If lForce = 1 Then bUseCut = True
            If lForce = 2 Then bUseCut = False
            If bUseCut Then
                ' Cut keeps 45 and moves 48 to the cut crossing. Fill moves 45 to the subgrade
                ' crossing and 48 to the fill crossing, so 45-48 is always the chosen wedge face.
                dOffsets(NumPoints) = dOffsets(47) : dElevations(NumPoints) = dElevations(47)
            Else
                dOffsets(45) = dOffsets(NumPoints) : dElevations(45) = dElevations(NumPoints)
                dOffsets(NumPoints) = dOffsets(46) : dElevations(NumPoints) = dElevations(46)
            End If
            ' Points 46 and 47 are recomputed where lines from curb gravel edges 39 and 38, run 10
            ' units out at the shoulder slope, meet the 45-48 face. A missed intersection cancels
            ' the wedge.
            dOffsets(46) = dOffsets(39) + iSideIndicator * 10.0
            dElevations(46) = dElevations(39) + dShoulderSlope * 10.0
            If Not Intersect(dOffsets(39), dElevations(39),
                             dOffsets(46), dElevations(46),
                             dOffsets(45), dElevations(45),
                             dOffsets(NumPoints), dElevations(NumPoints),
                             dOffsets(46), dElevations(46), ExtensionType.kFirst) Then
                IsDatum = False
            End If
            dOffsets(47) = dOffsets(38) + iSideIndicator * 10.0
            dElevations(47) = dElevations(38) + dShoulderSlope * 10.0
            If Not Intersect(dOffsets(38), dElevations(38),
                             dOffsets(47), dElevations(47),
                             dOffsets(45), dElevations(45),
                             dOffsets(NumPoints), dElevations(NumPoints),
                             dOffsets(47), dElevations(47), ExtensionType.kFirst) Then
                IsDatum = False
            End If
        End If

        ' Points, links and shapes are added to the corridor state's collections, and this class
        ' keeps the returned objects.
        oCorridorPoints = corridorState.Points    'Collection of points in assembly
        oCorridorLinks = corridorState.Links      'Collection of links in assembly
        oCorridorShapes = corridorState.Shapes    'Collection of shapes in assembly

        ' Hide flags are set per group: a group is hidden when its piece is absent or its layer
        ' depth is zero. Once the step point equals the one before it, bHide stays set, so the
        ' following point is hidden too.
        bHide = Not IsBlvd Or dIBDepth = 0
        For i = 1 To 6
            If i = 5 And dElevations(5) = dElevations(4) Then bHide = True
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Then oCorridorAddedPoints(i).IsHidden = True
        Next i

        bHide = Not IsBlvd Or dIBGDepth = 0
        For i = 7 To 12
            If i = 11 And dElevations(11) = dElevations(10) Then bHide = True
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Then oCorridorAddedPoints(i).IsHidden = True
        Next

        bHide = Not IsSWalk Or dSWDepth = 0
        For i = 13 To 16
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Then oCorridorAddedPoints(i).IsHidden = True
        Next

        bHide = Not IsSWalk Or dSWGDepth = 0
        For i = 17 To 24
            'Hide the edge of sidewalk gravel if it's beneath the inside edge of the gravel or the bottom of the gravel
            Dim bSameOffset As Boolean = (i = 17 Or i = 21) And dOffsets(17) = dOffsets(18) _
                            Or (i = 20 Or i = 24) And dOffsets(19) = dOffsets(20)
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Or bSameOffset Then oCorridorAddedPoints(i).IsHidden = True
        Next

        bHide = Not IsOBlvd Or dOBDepth = 0
        For i = 25 To 30
            If i = 29 And dElevations(29) = dElevations(28) Then bHide = True
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Then oCorridorAddedPoints(i).IsHidden = True
        Next

        bHide = Not IsOBlvd Or dOBGDepth = 0
        For i = 31 To 36
            If i = 35 And dElevations(35) = dElevations(34) Then bHide = True
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Then oCorridorAddedPoints(i).IsHidden = True
        Next

        bHide = Not IsDatum
        For i = 37 To 40
            ' Curb gravel points are shown only with a datum wedge. One at the same elevation as
            ' the previous point is also hidden because its layer has no thickness.
            Dim bDuplicateCurbGravel As Boolean = i > 37 And Math.Abs(dElevations(i) - dElevations(i - 1)) < 0.0001
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Or bDuplicateCurbGravel Then oCorridorAddedPoints(i).IsHidden = True
        Next

        ' Without a wedge the datum line is built from the underside list alone, prefixed with
        ' point 40 when curb gravel layers with thickness were recorded.
        If Not IsDatum Then    'Possibly override the above tests
            If bPCB Then
                If dElevations(40) = dElevations(37) Then
                    sDatum = ""
                Else
                    sDatum = "40,"
                End If
            Else
                sDatum = ""
            End If
            ' Call with both indices 0 only appends the full underside list to sDatum. Point 37 is
            ' then unhidden if it appears in that list, together with point 40.
            Me.IntersectBSBBase(0, 0, 0, 0, False, "", sDatum)
            If sDatum.StartsWith("37,") OrElse sDatum.Contains(",37,") Then
                If oCorridorAddedPoints(37).IsHidden Then oCorridorAddedPoints(37).IsHidden = False
            End If
            If sDatum.StartsWith("37,") OrElse sDatum.Contains(",37,") Then
                If oCorridorAddedPoints(40).IsHidden Then oCorridorAddedPoints(40).IsHidden = False
            End If
        End If

        bHide = Not IsDatum
        For i = 45 To NumPoints
            oCorridorAddedPoints(i) = oCorridorPoints.Add(dOffsets(i), dElevations(i), "")
            If bHide Then oCorridorAddedPoints(i).IsHidden = True
        Next

        ' A wedge point is hidden when its curb gravel layer has no thickness or sits above the
        ' inside boulevard gravel bottom at point 9. If all three are hidden, point 48 is hidden
        ' too.
        If Math.Abs(dElevations(38) - dElevations(37)) < 0.0001 Or dElevations(38) > dElevations(9) Then oCorridorAddedPoints(47).IsHidden = True
        If Math.Abs(dElevations(39) - dElevations(38)) < 0.0001 Or dElevations(39) > dElevations(9) Then oCorridorAddedPoints(46).IsHidden = True
        If Math.Abs(dElevations(40) - dElevations(39)) < 0.0001 Or dElevations(40) > dElevations(9) Then oCorridorAddedPoints(45).IsHidden = True
        If oCorridorAddedPoints(45).IsHidden And oCorridorAddedPoints(46).IsHidden And oCorridorAddedPoints(47).IsHidden Then
            oCorridorAddedPoints(NumPoints).IsHidden = True
        End If

        'Use an intersection if there is a datum reset
        If IsSubGrade Then
            ' After a datum reset the inside boulevard points move to the crossings if that
            ' boulevard shows, otherwise the sidewalk points do. Later link code tests whether
            ' point 13 sits at offset 41 to know which branch ran.
            If Not oCorridorAddedPoints(1).IsHidden OrElse Not oCorridorAddedPoints(7).IsHidden Then
                oCorridorAddedPoints(1).Offset = dOffsets(41) : oCorridorAddedPoints(1).Elevation = dElevations(41)
                oCorridorAddedPoints(3).Offset = dOffsets(42) : oCorridorAddedPoints(3).Elevation = dElevations(42)
                oCorridorAddedPoints(7).Offset = dOffsets(43) : oCorridorAddedPoints(7).Elevation = dElevations(43)
                oCorridorAddedPoints(9).Offset = dOffsets(44) : oCorridorAddedPoints(9).Elevation = dElevations(44)
            Else
                'Inside boulevard is being built with correction from Spot Elevation so the outer edge of boulevard is available
                oCorridorAddedPoints(13).Offset = dOffsets(41) : oCorridorAddedPoints(13).Elevation = dElevations(41)
                oCorridorAddedPoints(15).Offset = dOffsets(42) : oCorridorAddedPoints(15).Elevation = dElevations(42)
                oCorridorAddedPoints(18).Offset = dOffsets(43) : oCorridorAddedPoints(18).Elevation = dElevations(43)
                oCorridorAddedPoints(22).Offset = dOffsets(44) : oCorridorAddedPoints(22).Elevation = dElevations(44)
                oCorridorAddedPoints(17).Offset = dOffsets(43) : oCorridorAddedPoints(17).Elevation = dElevations(43)
                oCorridorAddedPoints(21).Offset = dOffsets(44) : oCorridorAddedPoints(21).Elevation = dElevations(44)
            End If
        End If

        'Force points in the datum line that are the same to be "hidden" so they won't be duplicated
        For i = 1 To NumPoints
            ' Each point starts as its own replacement, so unmerged points map to themselves.
            ReplacementPoints(i) = i
        Next
        Dim MatchBeg As Boolean
        ' Later visible points that coincide within 0.0001 with an earlier visible point are
        ' hidden and mapped to it. Example: with a visible inside boulevard, point 13 equals point
        ' 2, so 13 is hidden and ReplacementPoints(13) = 2.
        For i = 1 To 47
            If Not oCorridorAddedPoints(i) Is Nothing Then
                MatchBeg = oCorridorAddedPoints(i).IsHidden
                If MatchBeg = False Then
                    Dim MatchEnd As Boolean
                    For j = i + 1 To NumPoints
                        If Not oCorridorAddedPoints(j) Is Nothing Then
                            MatchEnd = oCorridorAddedPoints(j).IsHidden
                            If MatchEnd = False Then
                                'The points are the same and the ends aren't hidden
                                If Math.Abs(dOffsets(i) - dOffsets(j)) < 0.0001 AndAlso Math.Abs(dElevations(i) - dElevations(j)) < 0.0001 Then
                                    ' Only visible points are remapped. Hidden points keep their
                                    ' own number, so a link through one uses the hidden point
                                    ' itself.
                                    oCorridorAddedPoints(j).IsHidden = True
                                    ReplacementPoints(j) = i
                                End If
                            End If
                        End If
                    Next j
                End If
            End If
        Next i

        'Add pairs of coordinates to form links.
        'Start with links above the datum. 
        Dim LastLink As Integer
        ' Two-element buffer reused for every link. Each new link starts from the previous end by
        ' copying element 1 into element 0.
        Dim LinkArray(1) As Point

        LastLink = 0
        ' Loop 1-2-(6 or 4)-[5-4]-3-[37]-1 fills slots from 1. Without the step or point 37 it
        ' makes 4 links, with the step 6, and 37 adds one more.
        If IsBlvd And dIBDepth > 0 Then
            'Inside boulevard is present and has a depth
            LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(1))
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(2))
            oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            ' Path goes through the step point 6 only when it survived hiding; otherwise it jumps
            ' straight to bottom corner 4.
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(If(oCorridorAddedPoints(ReplacementPoints(6)).IsHidden = True, 4, 6)))
            oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "")
            If oCorridorAddedPoints(ReplacementPoints(6)).IsHidden = False Then
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(5))
                oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(4))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 2
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(3))
            oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
            ' Curb gravel top lying between the boulevard's top and bottom at its inner edge is
            ' linked in so the shape follows the depressed curb edge.
            If IsSubGrade AndAlso dElevations(37) > dElevations(3) And dElevations(37) < dElevations(1) Then
                'Adjust for a depressed curb and gravel
                oCorridorAddedPoints(ReplacementPoints(37)).IsHidden = False
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(37))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 1
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(1))
            oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
            LastLink = LastLink + 4
            ' Array holds exactly the links made in this block, slots 1 to LastLink.
            Dim BlvdLinks(LastLink - 1) As Link
            For i = 0 To LastLink - 1
                BlvdLinks(i) = oCorridorAddedLinks(1 + i)
            Next
            oCorridorShapes.Add(BlvdLinks, "BlvdMat")
        End If

        ' Gravel block reuses the same loop pattern in slots 8 to at most 14.
        LastLink = 7
        If IsBlvd And dIBGDepth > 0 Then
            LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(7))
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(8))
            oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(If(oCorridorAddedPoints(ReplacementPoints(12)).IsHidden = True, 10, 12)))
            oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "")
            If oCorridorAddedPoints(ReplacementPoints(12)).IsHidden = False Then
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(11))
                oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(10))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 2
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(9))
            oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
            If IsSubGrade AndAlso dElevations(37) > dElevations(9) And dElevations(37) < dElevations(7) Then
                'Adjust for a depressed curb and gravel
                oCorridorAddedPoints(ReplacementPoints(37)).IsHidden = False
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(37))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 1
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(7))
            oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
            LastLink = LastLink + 4
            Dim GvlLinks(LastLink - 8) As Link
            For i = 0 To LastLink - 8
                GvlLinks(i) = oCorridorAddedLinks(8 + i)
            Next
            oCorridorShapes.Add(GvlLinks, "BlvdGrvl")
        End If

        ' Sidewalk concrete loop 13-14-16-15-[37]-13 fills slots 15 to at most 19.
        LastLink = 14

        If IsSWalk And dSWDepth > 0 Then
            LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(13))
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(14))
            ' The top link is named Top and gets two extra codes, so later AddCodesToLinks calls,
            ' which skip links that already carry codes, leave it unchanged.
            oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "Top")     'Add the corridor datum link and call it "Top" for default surface tests       
            oCorridorAddedLinks(LastLink + 1).Codes.Add("SwlkConc")
            oCorridorAddedLinks(LastLink + 1).Codes.Add("GradeLabel")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(16))
            oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(15))
            oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
            ' Point 37 is inserted only when the datum reset moved the sidewalk points, which
            ' shows as point 13 sitting at offset 41.
            If IsSubGrade And oCorridorAddedPoints(13).Offset = dOffsets(41) AndAlso dElevations(37) > dElevations(15) And dElevations(37) < dElevations(13) Then
                'Adjust for a depressed curb and gravel
                oCorridorAddedPoints(ReplacementPoints(37)).IsHidden = False
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(37))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 1
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(13))
            oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
            LastLink = LastLink + 4
            ' Shape array holds slots 15 to LastLink.
            Dim ConcLinks(LastLink - 15) As Link
            For i = 0 To LastLink - 15
                ConcLinks(i) = oCorridorAddedLinks(15 + i)
            Next
            oCorridorShapes.Add(ConcLinks, "SwlkConc")
        End If

        ' Sidewalk gravel uses slots 20 to 30. The longest path, with both added gravels, the
        ' raised point 10, point 34 and point 37, fills exactly 11 links.
        LastLink = 19
        If IsSWalk And dSWGDepth > 0 Then
            If dOffsets(17) <> dOffsets(18) Then                 'Slope is not the same as at the bottom of gravel 
                ' When the boulevard gravel bottom is higher than the sidewalk gravel top, the
                ' outline runs 17-10-18 to meet it.
                If dElevations(10) > dElevations(18) Then        'Existing datum may have got bumped up by a pavement below grade condition, make a match
                    LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(17))
                    LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(10))
                    oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "SwlkGrvl")
                    LastLink = LastLink + 1
                Else
                    ' No link is made here; point 17 is only seeded as the start of the following
                    ' link.
                    LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(17))
                End If
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(18))
                oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "SwlkGrvl")
                LastLink = LastLink + 1
            End If
            ' The gravel top link is always built explicitly from point 18 to point 19.
            LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(18))
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(19))
            ' With no concrete the gravel top is the finished surface, so this link becomes Top
            ' and carries the grade codes.
            oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, If(dSWDepth = 0, "Top", "SwlkGrvl"))         'Not sure this is right but will use as an emergency datum
            If dSWDepth = 0 Then
                oCorridorAddedLinks(LastLink + 1).Codes.Add("SwlkGrvl")
            End If
            If dSWDepth = 0 Then
                oCorridorAddedLinks(LastLink + 1).Codes.Add("GradeLabel")
            End If
            If dOffsets(19) <> dOffsets(20) Then                 'Slope is not the same as at the bottom of gravel
                ' Outline detours through outside boulevard gravel point 34 when it sits above the
                ' gravel top corner.
                If dElevations(34) > dElevations(19) Then        'Existing datum may have got bumped up by an outside boulevard, make a match
                    LinkArray(0) = LinkArray(1)
                    LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(34))
                    oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "SwlkGrvl")
                    LastLink = LastLink + 1
                End If
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(20))
                oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "SwlkGrvl")
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(24))
                oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 2
            End If
            ' Returns along the gravel bottom 23 to 22. The inside end then closes through 21 and
            ' 17 when inside added gravel exists, or back up to 18.
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(23))
            oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(22))
            oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
            If dOffsets(17) <> dOffsets(18) Then
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(21))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                If IsSubGrade And oCorridorAddedPoints(13).Offset = dOffsets(41) AndAlso dElevations(37) > dElevations(21) And dElevations(37) < dElevations(17) Then
                    'Adjust for a depresed curb and gravel
                    oCorridorAddedPoints(ReplacementPoints(37)).IsHidden = False
                    LinkArray(0) = LinkArray(1)
                    LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(37))
                    oCorridorAddedLinks(LastLink + 5) = oCorridorLinks.Add(LinkArray, "")
                    LastLink = LastLink + 1
                End If
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(17))
                oCorridorAddedLinks(LastLink + 5) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 5
            Else
                If IsSubGrade And oCorridorAddedPoints(13).Offset = dOffsets(41) AndAlso dElevations(37) > dElevations(22) And dElevations(37) < dElevations(18) Then
                    oCorridorAddedPoints(ReplacementPoints(37)).IsHidden = False
                    'Adjust for a depresed curb and gravel
                    LinkArray(0) = LinkArray(1)
                    LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(37))
                    oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                    LastLink = LastLink + 1
                End If
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(18))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 4
            End If
            ' Shape array holds slots 20 to LastLink.
            Dim GrvLinks(LastLink - 20) As Link
            For i = 0 To LastLink - 20
                GrvLinks(i) = oCorridorAddedLinks(20 + i)
            Next
            oCorridorShapes.Add(GrvLinks, "SwlkGrvl")
        End If

        ' Outside boulevard loop 25-26-(30 or 28)-[29-28]-27-25 fills slots 31 to at most 36, with
        ' no curb gravel insertion on this side.
        LastLink = 30
        If IsOBlvd And dOBDepth > 0 Then
            LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(25))
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(26))
            oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(If(oCorridorAddedPoints(ReplacementPoints(30)).IsHidden = True, 28, 30)))
            oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "")
            If oCorridorAddedPoints(ReplacementPoints(30)).IsHidden = False Then
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(29))
                oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(28))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 2
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(27))
            oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(25))
            oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
            LastLink = LastLink + 4
            Dim BlvdLinks(LastLink - 31) As Link
            For i = 0 To LastLink - 31
                BlvdLinks(i) = oCorridorAddedLinks(31 + i)
            Next
            oCorridorShapes.Add(BlvdLinks, "BlvdMat")
        End If

        ' Outside boulevard gravel uses slots 37 to at most 42, leaving 43 upward for datum links.
        LastLink = 36
        If IsOBlvd And dOBGDepth > 0 Then
            LinkArray(0) = oCorridorAddedPoints(ReplacementPoints(31))
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(32))
            oCorridorAddedLinks(LastLink + 1) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(If(oCorridorAddedPoints(ReplacementPoints(36)).IsHidden = True, 34, 36)))
            oCorridorAddedLinks(LastLink + 2) = oCorridorLinks.Add(LinkArray, "")
            If oCorridorAddedPoints(ReplacementPoints(36)).IsHidden = False Then
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(35))
                oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
                LinkArray(0) = LinkArray(1)
                LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(34))
                oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
                LastLink = LastLink + 2
            End If
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(33))
            oCorridorAddedLinks(LastLink + 3) = oCorridorLinks.Add(LinkArray, "")
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(31))
            oCorridorAddedLinks(LastLink + 4) = oCorridorLinks.Add(LinkArray, "")
            LastLink = LastLink + 4
            Dim GrvlLinks(LastLink - 37) As Link
            For i = 0 To LastLink - 37
                GrvlLinks(i) = oCorridorAddedLinks(37 + i)
            Next
            oCorridorShapes.Add(GrvlLinks, "BlvdGrvl")
        End If

        '==================================== End of links above the datum =================================================
        '
        'Add pairs of coordinates to form links below the datum. 
        'Start with links between the datum points.
        Dim LinkList As String
        sLabelToggles = ""
        LinkList = ","
        ' Datum and wedge links start at slot 43. CreateLinksShape advances LastLink through its
        ' ByRef argument.
        LastLink = 42

        If IsDatum Then
            ' Gran3 is either the full wedge 37-40-45-48 closed by the underside list of the
            ' chosen side, or the closed band 39-40-45-46-39 when upper wedge points exist.
            If Not oCorridorAddedPoints(45).IsHidden Then               'Gran3 exists
                If oCorridorAddedPoints(46).IsHidden And oCorridorAddedPoints(47).IsHidden Then
                    sGran = "37,40,45,48," & If(bUseCut, sCutInner, sFillInner)
                Else
                    sGran = "39,40,45,46,39"
                End If
                ' Takes the first two point numbers of the unfiltered sequence (two digits and a
                ' comma each) for the HideLink pass below. Example: "39,40,45,46,39" adds
                ' "39,40,".
                LinkList = LinkList & sGran.Substring(0, 6)
                ' Drops points that coincide with the point before them so no zero-length links
                ' are created.
                sGran = FilterPointSequence(sGran)
                Me.CreateLinksShape(sGran, LastLink, "Gran3", "Gran3", "")
                ' sLabelToggles ends up holding the name of the first wedge layer created, later
                ' used as a code on the 45-48 link.
                If sLabelToggles = "" Then sLabelToggles = "Gran3"
            End If
            ' Gran2 is the band between curb gravel edges 38 and 39, or the full wedge down to 37
            ' when point 47 is hidden.
            If Not oCorridorAddedPoints(46).IsHidden Then               'Gran2 exists
                If oCorridorAddedPoints(47).IsHidden Then
                    sGran = "37,39,46,48," & If(bUseCut, sCutInner, sFillInner)
                Else
                    sGran = "38,39,46,47,38"
                End If
                LinkList = LinkList & sGran.Substring(0, 6)
                sGran = FilterPointSequence(sGran)
                Me.CreateLinksShape(sGran, LastLink, "Gran2", "Gran2", "")
                If sLabelToggles = "" Then sLabelToggles = "Gran2"
            End If
            ' Gran1 is always the full wedge from 37 closed by the underside list.
            If Not oCorridorAddedPoints(47).IsHidden Then               'Gran1 exists
                sGran = "37,38,47,48," & If(bUseCut, sCutInner, sFillInner)
                LinkList = LinkList & sGran.Substring(0, 6)
                sGran = FilterPointSequence(sGran)
                Me.CreateLinksShape(sGran, LastLink, "Gran1", "Gran1", "")
                If sLabelToggles = "" Then sLabelToggles = "Gran1"
            End If
        End If

        ' Datum line follows the underside from the cut side, or from the outer fill list when
        ' fill was chosen. It is prefixed with 48 when a wedge exists.
        sGran = If(bUseCut Or Not IsDatum, sDatum, sFillOuter)
        If sGran <> "" Then
            If IsDatum Then
                sGran = FilterPointSequence("48," & sGran)
            Else
                sGran = FilterPointSequence(sGran)
            End If
            ' Filtered list needs at least two points. Links get Datum as their name and Subgrade
            ' as an extra code, and no shape is made because the list is open.
            If sGran.Contains(",") Then Me.CreateLinksShape(sGran, LastLink, "", "", "Datum,Subgrade")
        End If

        ' Strips the leading comma, then the trailing one. Example: ",39,40,38,39," becomes
        ' "39,40,38,39", giving pairs 39-40, 40-38 and 38-39.
        LinkList = LinkList.Substring(1)

        If LinkList.Length > 0 Then
            LinkList = LinkList.Substring(0, LinkList.Length - 1)
            Dim LinkNumbers As String() = LinkList.Split(","c)
            For i As Integer = 0 To LinkNumbers.GetUpperBound(0) - 1
                ' Each pair is marked HideLink if a link joins those points. Pairs joining no link
                ' match nothing.
                AddCodesToLinks(CInt(LinkNumbers(i)), CInt(LinkNumbers(i + 1)), "HideLink")
            Next
        End If

        'Moved here to avoid overriding the links link codes added in the process above
        AddCodesToLinks(40, 45, "Datum,Subgrade")
        ' AddCodesToLinks codes only links that have no codes yet, so earlier calls win. HideLink
        ' links and already-named links keep their codes here.
        If Not oCorridorAddedPoints(45).IsHidden Then AddCodesToLinks(45, 46, "Datum,Subgrade,Gran3")
        AddCodesToLinks(45, NumPoints, "Datum,Subgrade," & sLabelToggles)
        If Not oCorridorAddedPoints(45).IsHidden Then AddCodesToLinks(39, 46, "Gran3")
        If Not oCorridorAddedPoints(46).IsHidden Then AddCodesToLinks(46, 47, "Datum,Subgrade,Gran2")
        If Not oCorridorAddedPoints(46).IsHidden Then AddCodesToLinks(38, 47, "Gran2")
        If Not oCorridorAddedPoints(47).IsHidden Then AddCodesToLinks(47, NumPoints, "Datum,Subgrade,Gran1")

        'Add surface keys to link codes
        If IsSubGrade Then
            ' After a datum reset corridor point 1 sits at point 41's coordinates, and links are
            ' matched by coordinates, so the inside top link is found from 41.
            Me.AddCodesToLinks(41, 2, "Top," & If(dIBDepth > 0, "BlvdMat", "BlvdGrvl") & ",GradeLabel")
        Else
            Me.AddCodesToLinks(1, 2, "Top," & If(dIBDepth > 0, "BlvdMat", "BlvdGrvl") & ",GradeLabel")
        End If
        ' Outside top link is matched from 26 to 25, the direction it was created; AddCodesToLinks
        ' accepts either direction anyway.
        Me.AddCodesToLinks(26, 25, "Top," & If(dOBDepth > 0, "BlvdMat", "BlvdGrvl") & ",GradeLabel")

        If IsSubGrade Then
            ' Gravel top link likewise starts at 43 after a reset, since point 7 moved there.
            Me.AddCodesToLinks(43, 8, If(dIBGDepth > 0, "BlvdGrvl", ""))
        Else
            Me.AddCodesToLinks(7, 8, If(dIBGDepth > 0, "BlvdGrvl", ""))
        End If
        Me.AddCodesToLinks(32, 31, If(dOBGDepth > 0, "BlvdGrvl", ""))

        'Set Toggles for Ptcodes for roadway only
        Dim labeltoggles(7) As Boolean
        ' Pads the toggle string with N up to 7 characters so every index can be read. Example:
        ' "NY" becomes "NYNNNNN". Characters past the seventh are ignored.
        If sLabelToggles_Input.Length < labeltoggles.GetUpperBound(0) Then sLabelToggles_Input = sLabelToggles_Input & StrDup(labeltoggles.GetUpperBound(0) - sLabelToggles_Input.Length, "N"c)
        For i = 1 To labeltoggles.GetUpperBound(0)
            ' Index 0 is unused; character i sets labeltoggles(i), case-insensitively.
            labeltoggles(i) = sLabelToggles_Input.Substring(i - 1, 1).ToUpper.Equals("Y")
        Next

        ' Each configuration codes the relevant edge points. The material top point is preferred
        ' and the gravel top point is used when the material point is hidden, always through
        ' ReplacementPoints so the code lands on a visible point.
        If iConfiguration = 1 Then
            If Not oCorridorAddedPoints(1).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(1)).Codes.Add("PCB")
            ElseIf Not oCorridorAddedPoints(7).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(7)).Codes.Add("PCB")
            End If
            If Not oCorridorAddedPoints(2).IsHidden Then
                If labeltoggles(2) Then oCorridorAddedPoints(ReplacementPoints(2)).Codes.Add("PBV")
            ElseIf Not oCorridorAddedPoints(8).IsHidden Then
                If labeltoggles(2) Then oCorridorAddedPoints(ReplacementPoints(8)).Codes.Add("PBV")
            End If
        ElseIf iConfiguration = 4 Then
            If Not oCorridorAddedPoints(13).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(13)).Codes.Add("PCB")
            ElseIf Not oCorridorAddedPoints(18).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(18)).Codes.Add("PCB")
            End If
            If Not oCorridorAddedPoints(14).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(14)).Codes.Add("PSW1")
            ElseIf Not oCorridorAddedPoints(19).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(19)).Codes.Add("PSW1")
            End If
        ElseIf iConfiguration = 2 Then
            If Not oCorridorAddedPoints(1).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(1)).Codes.Add("PCB")
            ElseIf Not oCorridorAddedPoints(7).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(7)).Codes.Add("PCB")
            End If
            If Not oCorridorAddedPoints(2).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(13)).Codes.Add("PSW1")
            ElseIf Not oCorridorAddedPoints(8).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(18)).Codes.Add("PSW1")
            End If
            If Not oCorridorAddedPoints(14).IsHidden Then
                If labeltoggles(4) Then oCorridorAddedPoints(ReplacementPoints(14)).Codes.Add("PSW2")
            ElseIf Not oCorridorAddedPoints(19).IsHidden Then
                If labeltoggles(4) Then oCorridorAddedPoints(ReplacementPoints(19)).Codes.Add("PSW2")
            End If
        ElseIf iConfiguration = 5 Then
            If Not oCorridorAddedPoints(13).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(13)).Codes.Add("PCB")
            ElseIf Not oCorridorAddedPoints(18).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(18)).Codes.Add("PCB")
            End If
            If Not oCorridorAddedPoints(14).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(14)).Codes.Add("PSW1")
            ElseIf Not oCorridorAddedPoints(19).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(19)).Codes.Add("PSW1")
            End If
            If Not oCorridorAddedPoints(25).IsHidden Then
                If labeltoggles(2) Then oCorridorAddedPoints(ReplacementPoints(25)).Codes.Add("PBV")
            ElseIf Not oCorridorAddedPoints(31).IsHidden Then
                If labeltoggles(2) Then oCorridorAddedPoints(ReplacementPoints(31)).Codes.Add("PBV")
            End If
        ElseIf iConfiguration = 3 Then
            If Not oCorridorAddedPoints(1).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(1)).Codes.Add("PCB")
            ElseIf Not oCorridorAddedPoints(7).IsHidden Then
                If labeltoggles(1) Then oCorridorAddedPoints(ReplacementPoints(7)).Codes.Add("PCB")
            End If
            If Not oCorridorAddedPoints(2).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(2)).Codes.Add("PSW1")
            ElseIf Not oCorridorAddedPoints(8).IsHidden Then
                If labeltoggles(3) Then oCorridorAddedPoints(ReplacementPoints(8)).Codes.Add("PSW1")
            End If
            If Not oCorridorAddedPoints(14).IsHidden Then
                If labeltoggles(4) Then oCorridorAddedPoints(ReplacementPoints(14)).Codes.Add("PSW2")
            ElseIf Not oCorridorAddedPoints(19).IsHidden Then
                If labeltoggles(4) Then oCorridorAddedPoints(ReplacementPoints(19)).Codes.Add("PSW2")
            End If
            If Not oCorridorAddedPoints(25).IsHidden Then
                If labeltoggles(2) Then oCorridorAddedPoints(ReplacementPoints(25)).Codes.Add("PBV")
            ElseIf Not oCorridorAddedPoints(31).IsHidden Then
                If labeltoggles(2) Then oCorridorAddedPoints(ReplacementPoints(31)).Codes.Add("PBV")
            End If
        End If

        'Very last: Questionable links from = to can sometimes be caused my a datum grade clip
        'Clear this issue up it we can
        Dim doFixDatum As String = Aut.Core.Application.GetSystemVariable("USERS1")
        ' Reads the USERS1 system variable. Only when it contains TOP in any case is the link
        ' collection passed to GALDALIA.MakeTopDatumLinksUnique.
        If doFixDatum.ToUpper.Contains("TOP") Then
            GALDALIA.MakeTopDatumLinksUnique(oCorridorLinks)
        End If

        'Update the Side information
        oParamsIL.Add("Side", iSide)
' Reached early only from a rejected width target. In that case no points, links or codes are
' produced, and the Side parameter is not written back.
GetOut:

    End Sub

    ''' <summary>
    ''' Codes the first stored link whose two endpoints match points P1 and P2 by coordinates in
    ''' dOffsets and dElevations, in either direction. Empty Codes does nothing.
    ''' </summary>
    Private Sub AddCodesToLinks(ByVal P1 As Integer, ByVal P2 As Integer, ByVal Codes As String, Optional ByVal StartIndex As Integer = 1)
        If Codes = "" Then Exit Sub
        ' Scans from StartIndex through slot 70, skipping empty slots.
        For i = StartIndex To oCorridorAddedLinks.GetUpperBound(0)
            If Not oCorridorAddedLinks(i) Is Nothing Then
                Dim LStart As Point = oCorridorAddedLinks(i).Points.Item(0)
                Dim LEnd As Point = oCorridorAddedLinks(i).Points.Item(1)
                ' AndAlso binds tighter than OrElse, so the test reads as forward match OrElse
                ' reverse match.
                If SamePoint(LStart.Offset, LStart.Elevation, dOffsets(P1), dElevations(P1)) AndAlso
                   SamePoint(LEnd.Offset, LEnd.Elevation, dOffsets(P2), dElevations(P2)) OrElse
                   SamePoint(LStart.Offset, LStart.Elevation, dOffsets(P2), dElevations(P2)) AndAlso
                   SamePoint(LEnd.Offset, LEnd.Elevation, dOffsets(P1), dElevations(P1)) Then
                    ' A link that already has any code is left untouched, but the search still
                    ' stops there, so a later matching link is not tried.
                    If oCorridorAddedLinks(i).Codes.Count = 0 Then
                        For Each pc As String In Codes.Split(","c)
                            oCorridorAddedLinks(i).Codes.Add(pc)
                        Next
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Joins the comma-separated point numbers in sLinks into consecutive links stored from slot
    ''' iLastLink + 1 and advances iLastLink. A shape is added only when the list closes on its
    ''' first point.
    ''' </summary>
    Private Sub CreateLinksShape(ByRef sLinks As String, ByRef iLastLink As Integer, ByRef MaterialName As String, ByRef TopLinkName As String, ByRef AllLinkNames As String)

        Dim BlvdLinks() As Link
        Dim LinkArray(1) As Point
        Dim sPoints() As String
        sPoints = Split(sLinks, ",")
        Dim jj As Integer = -1
        Dim lastCode() As String = AllLinkNames.Split(","c)
        Dim TopCodeName As String = ""
        ' Point numbers go through ReplacementPoints so links attach to the surviving visible
        ' point.
        LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(CInt(sPoints(0))))
        ' Buffer grows by one per link, starting at index 0 because jj starts at -1.
        ReDim Preserve BlvdLinks(0)
        For i = 1 To sPoints.GetUpperBound(0)
            LinkArray(0) = LinkArray(1)
            LinkArray(1) = oCorridorAddedPoints(ReplacementPoints(CInt(sPoints(i))))
            If TopCodeName = "" Then
                ' Links stay unnamed until one starts at point 48's location; from there on they
                ' get TopLinkName. Example: "37,40,45,48,37" names only the link 48-37.
                If SamePoint(dOffsets(NumPoints), dElevations(NumPoints), LinkArray(0).Offset, LinkArray(0).Elevation) Then TopCodeName = TopLinkName
            End If
            ' Wedge naming stops once a link starts at the inside boulevard gravel bottom (9), or
            ' at the sidewalk gravel bottom (22) when 9 and 10 coincide.
            If TopCodeName.Contains("Gran") Then
                If SamePoint(dOffsets(9), dElevations(9), LinkArray(0).Offset, LinkArray(0).Elevation) Then
                    TopCodeName = ""
                ElseIf SamePoint(dOffsets(22), dElevations(22), LinkArray(0).Offset, LinkArray(0).Elevation) Then
                    If SamePoint(dOffsets(9), dElevations(9), dOffsets(10), dElevations(10)) Then TopCodeName = ""
                End If
            End If
            ' When AllLinkNames is given its first entry names every link and the remaining
            ' entries are added as codes; TopCodeName is then ignored.
            If Not AllLinkNames = "" Then
                oCorridorAddedLinks(iLastLink + 1) = oCorridorLinks.Add(LinkArray, lastCode(0))
                For j = 1 To lastCode.GetUpperBound(0)
                    oCorridorAddedLinks(iLastLink + 1).Codes.Add(lastCode(j))
                Next
            Else
                oCorridorAddedLinks(iLastLink + 1) = oCorridorLinks.Add(LinkArray, TopCodeName)
            End If
            iLastLink = iLastLink + 1
            jj = jj + 1
            ReDim Preserve BlvdLinks(jj)
            BlvdLinks(jj) = oCorridorAddedLinks(iLastLink)
        Next
        If sPoints(0) = sPoints(sPoints.GetUpperBound(0)) Then
            ' Requires at least three links before adding a shape, so a two-link out-and-back list
            ' does not form a shape.
            If jj >= 2 AndAlso BlvdLinks.GetUpperBound(0) > 1 Then oCorridorShapes.Add(BlvdLinks, MaterialName)
        End If

    End Sub

    ''' <summary>
    ''' Removes each point that lies within 0.0001 of the point listed just before it, comparing
    ''' against the previous token, not the previous kept one. Input must contain a comma, since the
    ''' first token is cut at the first comma.
    ''' </summary>
    Private Function FilterPointSequence(ByVal sInput As String) As String

        Dim sPrevious As String
        Dim sOutput As String

        '   Get the first kid.
        Dim sBase As String = sInput.Substring(0, sInput.IndexOf(","))
        ' The first point is always kept.
        sOutput = sBase

        '   Loop through the rest of the kids.
        While sInput.Contains(",")
            ' Consumes one token per pass until no comma remains.
            sInput = sInput.Substring(sInput.IndexOf(",") + 1)
            sPrevious = sBase
            If sInput.Contains(",") Then
                sBase = sInput.Substring(0, sInput.IndexOf(","))
            Else
                sBase = sInput
            End If
            If Not DistanceBetween(dOffsets(CInt(sPrevious)), dElevations(CInt(sPrevious)), dOffsets(CInt(sBase)), dElevations(CInt(sBase))) < 0.0001 Then
                If sInput.Contains(",") = False Then
                    ' Closing point 37 directly above the previous point is replaced by starting
                    ' the list at that lower point. Example: "37,40,45,48,9,37", with 9 under 37,
                    ' becomes "9,40,45,48,9".
                    If CInt(sBase) = 37 AndAlso sOutput.Substring(0, 3) = "37," AndAlso dElevations(CInt(sBase)) > dElevations(CInt(sPrevious)) AndAlso Math.Abs(dOffsets(CInt(sPrevious)) - dOffsets(CInt(sBase))) < 0.0001 Then
                        sOutput = sPrevious & sOutput.Substring(2)
                    Else
                        sOutput = sOutput & "," & sBase
                    End If
                Else
                    sOutput = sOutput & "," & sBase
                End If
            End If
        End While

        'Remove input strings when there is no array
        If sOutput.Contains(",") = False Then sOutput = ""

        ' Results without a comma (a lone point) come back as an empty string, which callers treat
        ' as nothing to link.
        Return sOutput

    End Function

    'Subroutine to find the closest possible intersect for sampled points from both sides of the template 
    ' back to the dObv strings for addition to appropriate list of links
    'This new procedure looks through all possible links from one side of the template to the other and
    ' selects the closest crossings. It ignores links that match the timeline of building the string
    ' to eliminate the need for links with zero length.
    Private Function IntersectBSBBase(ByRef i1 As Integer, ByRef i2 As Integer, ByRef xInt As Double, ByRef yInt As Double,
                              ByRef ReverseSearch As Boolean, ByRef outInnerPoints As String, ByRef outOuterPoints As String) As Boolean

        ' Builds the underside polyline of the built pieces as point numbers starting at curb
        ' gravel point 37. With both indices 0 it appends the whole list to outOuterPoints;
        ' otherwise it splits the list at the segment whose crossing with line i1-i2 is nearest
        ' i1.
        Dim Dist As Double
        Dim DistanceToXY As Double
        Dim PList As String = ""
        Dim P2List As String = ""
        Dim ListCrd As New List(Of Integer)
        ' False is returned on every path that finds no valid list or crossing, including the
        ' list-only call.
        IntersectBSBBase = False

        ' Point 37 is always the first entry.
        ListCrd.Add(37)
        ' Boulevard underside is the material bottom (3-4) when its gravel has no depth, or the
        ' gravel bottom (9-10) otherwise. It is skipped when the segment has no width.
        If dElevations(9) = dElevations(3) Then
            If dOffsets(4) <> dOffsets(3) Then ListCrd.AddRange({3, 4})
        End If
        If dElevations(9) <> dElevations(3) Then
            If dOffsets(10) <> dOffsets(9) Then ListCrd.AddRange({9, 10})
        End If
        ' Sidewalk underside is the concrete bottom (15-16) with no gravel, otherwise the gravel
        ' bottom with optional added gravel corners 21 and 24.
        If dElevations(22) = dElevations(15) Then
            If dOffsets(16) <> dOffsets(15) Then ListCrd.AddRange({15, 16})
        End If
        If dElevations(22) <> dElevations(15) Then
            If dOffsets(22) <> dOffsets(21) Then ListCrd.Add(21)
        End If
        If dElevations(22) <> dElevations(15) Then
            If dOffsets(23) <> dOffsets(21) Then ListCrd.AddRange({22, 23})
        End If
        If dElevations(22) <> dElevations(15) Then
            If dOffsets(24) <> dOffsets(23) Then ListCrd.Add(24)
        End If
        ' Outside boulevard segments are listed outer point first (28,27 or 34,33) as they were
        ' stored.
        If dElevations(33) = dElevations(27) Then
            If dOffsets(28) <> dOffsets(27) Then ListCrd.AddRange({28, 27})
        End If
        If dElevations(33) <> dElevations(27) Then
            If dOffsets(34) <> dOffsets(33) Then ListCrd.AddRange({34, 33})
        End If

        ' Reversal happens before the pair check, so the allowed pairs below are matched against
        ' the reversed order.
        If ReverseSearch Then ListCrd.Reverse()

        'Use the coordinates defined above to build strings of points
        If ListCrd.Count >= 3 Then
            ' Each consecutive pair must be a known transition; any other pair abandons the search
            ' through GetOut.
            For i As Integer = 0 To ListCrd.Count - 2
                Dim links As String = $"{ListCrd(i)},{ListCrd(i + 1)}"
                Select Case links
                    ' Pairs in these first three cases need no change.
                    Case "37,3", "37,9", "37,15", "37,22"
                        'Do nothing
                    Case "3,4", "9,10", "15,16", "21,22", "22,23", "23,24", "28,27", "34,33"
                        'Do nothing
                    Case "4,15", "4,22", "10,15", "10,22", "16,28", "16,34", "23,28", "23,34"
                        'Do nothing 
                    Case "4,21", "10,21"
                        ' Boulevard bottom followed by added gravel corner 21 at a different
                        ' offset: the boulevard end is replaced by point 17 so the list follows
                        ' the sidewalk gravel edge.
                        If Not Math.Abs(dOffsets(ListCrd(i)) - dOffsets(ListCrd(i + 1))) < 0.0001 Then
                            'If an offset's the same, then it is an eliminated "duplicate"
                            ListCrd(i) = 17
                        End If
                    Case "24,28", "24,34"
                        ' Added gravel corner 24 followed by an outside boulevard bottom at a
                        ' different offset: the next entry becomes point 20, which then pairs with
                        ' 27 or 33.
                        If Not Math.Abs(dOffsets(ListCrd(i)) - dOffsets(ListCrd(i + 1))) < 0.0001 Then
                            'If offset differs, then the datum does get replaced by 20
                            'If an offset's the same, then it is an eliminated "duplicate"
                            ListCrd(i + 1) = 20
                        End If
                    Case "20,27", "20,33"
                        'Do nothing    
                    Case Else
                        GoTo GetOut    'Don't create an outer points list
                End Select
            Next

            'We now have a list of possible points with the first being "37" to form links
            'If ReverseSearch = False this is the inner list to exclude and a search for a crossing
            'If ReverseSearch = True this is the outer list, a search for a crossing and points in that order going back

            If i1 = 0 And i2 = 0 Then
                '(i1 = 0 And i2 = 0)  This is a call from the routine above and returns only the outer extremes
                For j As Integer = 0 To ListCrd.Count - 1
                    ' Builds the full list; Substring(1) drops the leading comma before appending
                    ' to outOuterPoints.
                    PList = PList & "," & ListCrd(j) 'Constructs the list of the points forming the outer limit of the boulevard and sidewalk    
                Next
                outOuterPoints = outOuterPoints & PList.Substring(1)
                Exit Function
            Else
                ' -1 means no crossing found yet.
                Dim ClosestCrdPair As Integer = -1
                For i As Integer = 0 To ListCrd.Count - 2
                    Dim FirstPoint As Integer = ListCrd(i)
                    Dim LastPoint As Integer = ListCrd(i + 1)
                    ' Tests line i1-i2 against each underside segment, keeping the index of the
                    ' segment whose crossing is nearest point i1.
                    If (Intersect(dOffsets(i1), dElevations(i1),
                                  dOffsets(i2), dElevations(i2),
                                  dOffsets(FirstPoint), dElevations(FirstPoint),
                                  dOffsets(LastPoint), dElevations(LastPoint), xInt, yInt, ExtensionType.kFirst)) Then
                        Dist = DistanceBetween(dOffsets(i1), dElevations(i1), xInt, yInt)
                        If ClosestCrdPair < 0 Or Dist < DistanceToXY Then
                            DistanceToXY = Dist
                            ClosestCrdPair = i
                        End If
                    End If
                Next
                If ClosestCrdPair >= 0 Then
                    ' PList holds points after the crossing segment's start, running outward;
                    ' P2List holds the start back to 37, running inward.
                    For i = ClosestCrdPair + 1 To ListCrd.Count - 1
                        PList = PList & "," & ListCrd(i)               'Constructs the list of the points
                    Next
                    For i = ClosestCrdPair To 0 Step -1
                        P2List = P2List & "," & ListCrd(i)             'Constructs the list of the reverse points 
                    Next
                    ' Without reverse search the inward list is the inner side and the outward
                    ' list the outer side; reverse search swaps them. Example: list 37,9,10,15,16
                    ' crossed on 10-15 gives inner "10,9,37" and outer "15,16".
                    outInnerPoints = If(ReverseSearch, PList.Substring(1), P2List.Substring(1))
                    outOuterPoints = If(ReverseSearch, P2List.Substring(1), PList.Substring(1))
                    IntersectBSBBase = True
                    Exit Function
                End If
            End If
            '   Always get out!
        End If
' Reached from an unknown transition or when no crossing exists, leaving the output strings as
' they were.
GetOut:
    End Function

End Class
