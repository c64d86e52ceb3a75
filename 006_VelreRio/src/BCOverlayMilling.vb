' Builds one milling or overlay layer for a corridor cross-section. It registers its targets and
' parameters with the corridor, then at each draw finds four corner points (inside and outside,
' upper and lower) from width, depth, cross slope, elevation targets and a target surface, and may
' add further points sampled along the surface between the edges. Depths are compared with the
' minimum and maximum limits, and the layer is shifted up or down to meet them where it can. The
' final cross slope is written back as an output parameter. DrawImplement fills the shared
' corridor collections and the point and link arrays before AddCorridorPoint and AddCorridorLink
' run, so links are added only after the points they join, and one closed shape is built last from
' the links in order.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Runtime
Imports VelreRio.BCCommon

Public Class BCOverlayMilling
    Inherits SATemplate

    'Corridor interface objects
    Dim oCorridorPoints As PointCollection
    ''' <summary>
    ''' Collections of the corridor state, captured in DrawImplement just before points, links and
    ''' the shape are added; the Add helpers write into them.
    ''' </summary>
    Dim oCorridorLinks As LinkCollection
    Dim oCorridorShapes As ShapeCollection
    ''' <summary>
    ''' Points added in the current draw, stored under their point number so links can join them by
    ''' number; index 0 is never filled and DrawImplement resizes the array on each draw.
    ''' </summary>
    Dim oCorridorAddedPoints(4) As Point
    ''' <summary>
    ''' Links added in the current draw, stored under their link number from 1 so the closing shape
    ''' can be gathered in order.
    ''' </summary>
    Dim oCorridorAddedLinks(4) As Link
    'Constants
    Private Const SASName As String = "BCOverlayMilling"

    'Defaults
    Private Const SideDefault As Integer = 0
    ''' <summary>
    ''' Modes 0 and 5 follow the target-driven DCMode rules; modes 3, 4 and 5 build milling and 0, 1
    ''' and 2 build overlay; modes 2 and 4 may also sample the surface between the edges.
    ''' </summary>
    Private Const ModeDefault As Integer = 0
    ''' <summary>
    ''' DCMode is read only in the target modes 0 and 5: it decides which corner elevations follow
    ''' the surface, and values 3 and 4 also allow surface sampling.
    ''' </summary>
    Private Const DCModeDefault As Integer = 0
    Private Const WidthDefault As Double = 3.6
    Private Const DefaultSlopeDefault As Double = -0.02
    Private Const DepthDefault As Double = 0.1
    ''' <summary>
    ''' The sign of MinDepth and MaxDepth picks the behaviour: a positive limit is enforced by
    ''' shifting the layer, a negative one only adds an information message when broken, and zero
    ''' turns that check off.
    ''' </summary>
    Private Const MinDepthDefault As Double = -0.05
    Private Const MaxDepthDefault As Double = 0.0
    Private Const SamplePointDefault As Double = 0.0
    Private Const UseSuperelevationDefault As Integer = 0
    Private Const SlopeDirectionDefault As Integer = 0
    Private Const InsidePointCodeDefault As Integer = 1
    Private Const OutsidePointCodeDefault As Integer = 3
    ''' <summary>
    ''' Two Y/N flags deciding whether the inside and outside upper points receive the inside and
    ''' outside point codes.
    ''' </summary>
    Private Const PointLabelTogglesDefault As String = "YY"

    'General Variables
    Private BCLaneCodes(EnumMax(GetType(bcSurfaceType)), EnumMax(GetType(bcCodesType))) As String

    ''' <summary>
    ''' Registers the targets that DrawImplement later looks up by these exact names; a target that
    ''' can't be read at draw time falls back to the computed geometry or stops with a warning,
    ''' depending on which target it is.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        ' ParamsLong
        With corridorState.ParamsLong
            Dim oParamLong As ParamLong
            oParamLong = .Add("Target Surface", ParamLogicalNameType.Surface)
            oParamLong.DisplayName = "Target Surface"
            oParamLong = .Add("Inside Offset", ParamLogicalNameType.OffsetTarget)
            oParamLong.DisplayName = "Inside Offset"
            oParamLong = .Add("Outside Offset", ParamLogicalNameType.OffsetTarget)
            oParamLong.DisplayName = "Outside Offset"
            oParamLong = .Add("Inside Elevation", ParamLogicalNameType.ElevationTarget)
            oParamLong.DisplayName = "Inside Elevation"
            oParamLong = .Add("Outside Elevation", ParamLogicalNameType.ElevationTarget)
            oParamLong.DisplayName = "Outside Elevation"
        End With
        ' DC Targets
        With corridorState.ParamsLong
            Dim oParamLong As ParamLong
            ' Sample-point targets are read only when the stored version is at least 1.1; their
            ' offsets set the span over which cross slope is measured on the surface.
            oParamLong = .Add("DC Sample PT Inside", ParamLogicalNameType.OffsetTarget)
            oParamLong.DisplayName = "DC Sample PT Inside"
            oParamLong = .Add("DC Sample PT Outside", ParamLogicalNameType.OffsetTarget)
            oParamLong.DisplayName = "DC Sample PT Outside"
        End With
    End Sub

    ''' <summary>
    ''' Declares every input with its default; the names must match the GetParameter calls in
    ''' DrawImplement, which fall back to the same defaults when a value can't be read.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        ' ParamsLong
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("Mode", ModeDefault)
            .Add("DCMode", DCModeDefault)
        End With

        ' ParamsDouble
        With corridorState.ParamsDouble
            .Add("Width", WidthDefault)
            .Add("Depth", DepthDefault)
            .Add("MinDepth", MinDepthDefault)
            .Add("MaxDepth", MaxDepthDefault)
            .Add("DefaultSlope", DefaultSlopeDefault)
        End With

        With corridorState.ParamsLong
            .Add("UseSuperelevation", UseSuperelevationDefault)
            .Add("SlopeDirection", SlopeDirectionDefault)
        End With

        ' Extra PL Double / Long
        With corridorState.ParamsDouble ' DCSides
            ' Fixed sample offsets used when no sample-point targets resolve; equal values, as
            ' with both defaults at 0, turn off slope measuring on the surface.
            .Add("InsideSamplePoint", SamplePointDefault)
            .Add("OutsideSamplePoint", SamplePointDefault)
        End With
        With corridorState.ParamsLong
            .Add("InsidePointCode", InsidePointCodeDefault)
            .Add("OutsidePointCode", OutsidePointCodeDefault)
        End With

        ' ParamsString
        With corridorState.ParamsString
            ' Only the first two characters are used, one per upper point.
            .Add("PointLabelToggles", PointLabelTogglesDefault)
        End With
    End Sub

    ''' <summary>
    ''' Exposes the computed cross slope as an output, starting at the default slope; DrawImplement
    ''' updates it with the final value once all depth checks have passed.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        ' ParamsDouble
        With corridorState.ParamsDouble
            ParamUpdate_Double(corridorState.ParamsDouble, "OverlayMilling Crossfall", DefaultSlopeDefault, 100)
        End With
    End Sub

    ''' <summary>
    ''' Adds a double parameter named with an o prefix and no spaces, so the display name
    ''' "OverlayMilling Crossfall" gives "oOverlayMillingCrossfall". The type info is picked from
    ''' the display name, with Crossfall tested before Slope.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        Dim oParamDouble As ParamDouble = Nothing
        oParamDouble = oParamsDouble.Add("o" + Name.Replace(" ", ""), Value)
        If oParamDouble IsNot Nothing Then
            With oParamDouble
                .DisplayName = Name
                .Access = CType(2, ParamAccessType)
                If Name.Contains("Crossfall") Then
                    .TypeInfo = CType(9, TypeInfoDouble)
                ElseIf Name.Contains("Slope") Then
                    .TypeInfo = CType(10, TypeInfoDouble)
                Else
                    .TypeInfo = CType(0, TypeInfoDouble)
                End If
                .DisplayOrder = DisplayOrder
            End With
        End If
    End Sub

    ''' <summary>
    ''' Reads a parameter through late binding; any failure, such as a name that is not registered,
    ''' returns the given default instead of throwing.
    ''' </summary>
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object) As Object
        Dim vTemp As Object
        vTemp = vDefault
        Try
            vTemp = oParams.Value(sParamID)
        Catch
            vTemp = vDefault
        End Try
        Return vTemp
    End Function

    ''' <summary>
    ''' Same as the overload above, but reads the value only when the stored version is above the
    ''' test version; older data always gets the default.
    ''' </summary>
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object, sVersion As Double, dVersionTest As Double) As Object
        Dim vTemp As Object
        vTemp = vDefault
        If Val(sVersion) > dVersionTest Then
            Try
                vTemp = oParams.Value(sParamID)
            Catch
                vTemp = vDefault
            End Try
        End If
        Return vTemp
    End Function

    ''' <summary>
    ''' Runs once per corridor station. It reads parameters, settles offsets and elevations for the
    ''' four corners, picks a cross slope, fills in corner elevations by mode and DCMode, optionally
    ''' samples the surface, applies depth limits, and finally adds points, links and one shape.
    ''' Every failing check records a message and leaves before any point is added, so a station
    ''' gets either the whole layer or none of it.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        'Targets
        Dim oElevOnSurface As Double
        Dim oElevOnSurfaceAtOffset As Double
        Dim oElevOnSurfaceSamplePTIn As Double
        Dim oElevOnSurfaceSamplePTOut As Double
        Dim oAlignmentID As ObjectId
        Dim oSurfaceID As ObjectId
        Dim oAlignmentObj As Alignment
        Dim oAlignmentSuper As SuperelevationCrossSegmentType
        Dim offset, tempElev, tempAngle As Double

        Dim BottomLeftY As Double

        Dim TopLeftY As Double
        Dim TopLeftZ As Double

        Dim TopRightY As Double

        Dim BottomRightY As Double

        Dim HasInOfft, HasOutOfft, HasInElev, HasOutElev, HasInElevOnSurface, HasOutElevOnSurface, HasInDCSample, HasOutDCSample As Boolean
        Dim useAtOffsetLimit, UseDCSampleOutside, UseOverlay As Boolean
        Dim useDepth As Double

        'Get the database transaction manager
        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        'Define the parameters from Corridor state
        Dim oParamsElevationTarget As ParamElevationTargetCollection
        Dim oParamsOffsetTarget As ParamOffsetTargetCollection
        Dim oParamsSurface As ParamSurfaceCollection
        Dim oParamsLong As ParamLongCollection
        Dim oParamsDouble As ParamDoubleCollection
        Dim oParamsString As ParamStringCollection
        Dim dataVersionString As String


        'Grab the parameters from Corridor state
        oParamsElevationTarget = corridorState.ParamsElevationTarget
        oParamsOffsetTarget = corridorState.ParamsOffsetTarget
        oParamsSurface = corridorState.ParamsSurface
        oParamsLong = corridorState.ParamsLong
        oParamsDouble = corridorState.ParamsDouble
        oParamsString = corridorState.ParamsString
        dataVersionString = Utilities.GetVersion(corridorState)
        Dim sSide As Long
        Dim sMode As Long
        Dim lngCutFillMode As Long
        Dim offsetFromAlignment, referenceElevation, dblDepth, dblMinDepth, dblMaxDepth As Double
        Dim defaultSlope As Double, defaultSlopeDirection As Long
        Dim sampleOffsetInside As Double, sampleOffsetOutside As Double
        Dim lngCrossSlopeType, lngOutsidePointCodeType, lngInsidePointCodeType As Long
        Dim pointLabelToggles As String

        'Extract parameters from Corridor state
        sSide = GetParameter(oParamsLong, "Side", SideDefault)
        sMode = GetParameter(oParamsLong, "Mode", ModeDefault)

        offsetFromAlignment = GetParameter(oParamsDouble, "Width", WidthDefault)
        dblDepth = GetParameter(oParamsDouble, "Depth", DepthDefault)
        dblMinDepth = GetParameter(oParamsDouble, "MinDepth", MinDepthDefault)
        dblMaxDepth = GetParameter(oParamsDouble, "MaxDepth", MaxDepthDefault)
        lngCutFillMode = GetParameter(oParamsLong, "DCMode", DCModeDefault)

        ' Sample offsets are read only from data newer than version 1.01; older corridors use 0
        ' for both, which disables slope measuring on the surface.
        sampleOffsetInside = GetParameter(oParamsDouble, "InsideSamplePoint", SamplePointDefault, Val(dataVersionString), 1.01)
        sampleOffsetOutside = GetParameter(oParamsDouble, "OutsideSamplePoint", SamplePointDefault, Val(dataVersionString), 1.01)

        defaultSlope = GetParameter(oParamsDouble, "DefaultSlope", DefaultSlopeDefault)
        'Project out slope based on width at current station
        lngCrossSlopeType = GetParameter(oParamsLong, "UseSuperelevation", UseSuperelevationDefault)
        defaultSlopeDirection = GetParameter(oParamsLong, "SlopeDirection", SlopeDirectionDefault) ' if 1 then slope goes in other direction

        lngInsidePointCodeType = GetParameter(oParamsLong, "InsidePointCode", InsidePointCodeDefault)
        lngOutsidePointCodeType = GetParameter(oParamsLong, "OutsidePointCode", OutsidePointCodeDefault)

        pointLabelToggles = GetParameter(oParamsString, "PointLabelToggles", PointLabelTogglesDefault)

        ' Called before any lane code lookup made when points, links and the shape are added.
        SetBCLaneCodes()

        'Ensures sane depth and min depth values
        If dblMinDepth <> 0.0F And dblMaxDepth <> 0.0F Then
            If Math.Abs(dblMinDepth) > Math.Abs(dblMaxDepth) Then
                Utilities.RecordError(corridorState, CType(&H80040016, CorridorError), "Specified maximum depth is greater than specified minimum, cannot continue", SASName)
                Exit Sub
            End If
        End If

        ' Trims to two flags and pads with N to four characters, so "Y" becomes "YNNN" and "YY"
        ' becomes "YYNN"; the Substring calls below therefore never run past the end.
        pointLabelToggles = Left(pointLabelToggles, 2)
        If pointLabelToggles.Length < 4 Then
            pointLabelToggles += StrDup(4 - pointLabelToggles.Length, "N")
        End If

        ' A zero or negative width is reported and replaced with the default 3.6 so the draw can
        ' continue.
        If offsetFromAlignment <= 0.0F Then
            Utilities.RecordError(corridorState, CType(&H80040013, CorridorError), "Width", SASName)
            offsetFromAlignment = WidthDefault
        End If

        ' Side 1 mirrors the layer to negative offsets; any other value keeps positive offsets.
        Dim side As Double = 1.0F
        If sSide = 1 Then
            side = -1.0F
        End If

        ' SlopeDirection 1 flips the sign of the default or superelevation slope.
        Dim useSide As Double = 1.0F
        If defaultSlopeDirection.Equals(1) Then
            useSide = -1.0F
        End If


        oAlignmentObj = Nothing
        Dim origin As New Autodesk.Civil.DatabaseServices.PointInMem

        'Get Alignment data
        Utilities.GetAlignmentAndOrigin(corridorState, oAlignmentID, origin)
        ' Starting segment value, kept when UseSuperelevation is outside 1 to 8.
        oAlignmentSuper = CType(257, SuperelevationCrossSegmentType)

        ' Untargeted geometry puts the inside edge at the origin and the outside edge one width
        ' away on the chosen side; origin offset 0, width 3.6 and side -1 give TopLeftY -3.6.
        BottomLeftY = origin.Offset
        TopLeftY = BottomLeftY + offsetFromAlignment * side
        HasInOfft = False
        HasOutOfft = False
        referenceElevation = origin.Elevation
        ' Outside elevation from the default slope, e.g. 100 + 3.6 × -0.02 = 99.928; later steps
        ' read TopLeftZ only when HasOutElev is set, that is, after an outside elevation target
        ' has replaced it.
        TopLeftZ = referenceElevation + offsetFromAlignment * defaultSlope * useSide
        ' BottomRightY and TopRightY hold the inside and outside sample offsets, not corner
        ' offsets.
        BottomRightY = sampleOffsetInside
        TopRightY = sampleOffsetOutside
        ' Equal sample offsets leave no span to measure over, so the surface slope is not sampled;
        ' this also guards the division by the span further down.
        useAtOffsetLimit = sampleOffsetInside.Equals(sampleOffsetOutside)
        UseDCSampleOutside = Not useAtOffsetLimit

        HasInDCSample = False
        HasOutDCSample = False
        HasInElev = False
        HasOutElev = False
        HasInElevOnSurface = False
        HasOutElevOnSurface = False
        Dim HasDCSampleOutside As Boolean
        Dim HasIn, HasOut, Hastarget As Boolean
        ' HasIn marks modes 2 and 4 and Hastarget marks modes 0 and 5; together with DCMode they
        ' decide surface sampling and which corners follow the surface.
        If sMode = 4 Or sMode = 2 Then
            HasIn = True
        Else
            HasIn = False
        End If
        If sMode = 3 Or sMode = 1 Then
            HasOut = True
        Else
            HasOut = False
        End If
        If sMode = 5 Or sMode = 0 Then
            Hastarget = True
        Else
            Hastarget = False
        End If

        If Hastarget Then
            ' In target modes, DCMode 3 or 4 asks for points sampled along the surface.
            HasDCSampleOutside = lngCutFillMode.Equals(3) OrElse lngCutFillMode.Equals(4)
        Else
            HasDCSampleOutside = False
        End If

        ' UseOverlay is true for modes 3, 4 and 5, which are labelled and coded as milling: the
        ' surface lies on points 1 and 2 and the cut bottom on 3 and 4. In the other modes points
        ' 3 and 4 lie on the surface and the new top is on 1 and 2, so 1 and 2 are always the
        ' upper pair.
        UseOverlay = sMode = 4 OrElse sMode = 5 OrElse sMode = 3
        Dim mainTypeName As String
        mainTypeName = If(UseOverlay, "Milling ", "Overlay ")

        ' In layout mode no targets are read: the slope is the default with its direction applied,
        ' and all corners come from width and depth.
        If corridorState.Mode = CorridorMode.Layout Then
            useDepth = defaultSlope * (useSide)
        Else
            Dim target As Integer
            ' Targets 1 and 2 are the inside and outside edge offsets, 3 and 4 the inside and
            ' outside sample points; data below version 1.1 stops after the edge targets.
            For target = 1 To 4
                Dim targetOffsets As WidthOffsetTarget = Nothing
                If target = 3 And Val(dataVersionString) < 1.1 Then Exit For
                Try
                    Dim targetOffsetName As String
                    Select Case target
                        Case 3 'DC Sample Offset Inside
                            targetOffsetName = "DC Sample PT Inside"

                        Case 2 'Outside Offset TBV
                            targetOffsetName = "Outside Offset"
                        Case 1 'Inside Offset TBV
                            targetOffsetName = "Inside Offset"
                        Case Else
                            targetOffsetName = "DC Sample PT Outside"
                    End Select
                    targetOffsets = oParamsOffsetTarget.Value(targetOffsetName)
                    ' Edge targets are resolved on the layer's side, sample points always with
                    ' side 0.
                    Dim oSide As AlignmentSide = If(target < 3, Utilities.GetSide(sSide), Utilities.GetSide(0))
                    ' A target that resolves gives its offset at this station; one that doesn't
                    ' gives a warning and keeps the default geometry, and any exception in this
                    ' block is ignored.
                    If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentID, origin.Station, targetOffsets, oSide, offset, _
                                                        tempElev, tempAngle) Then
                        'Targets
                        If target = 1 Then
                            Dim firstTargetOffset As Double = offset
                            ' With side 0 the inside target may not be smaller than the origin
                            ' offset, and with side 1 it may not be larger.
                            If (firstTargetOffset > origin.Offset And sSide = 1) Or (firstTargetOffset < origin.Offset And sSide = 0) Then
                                Utilities.RecordError(corridorState, CType(&H80040016, CorridorError), "Inside offset target", SASName)
                                Exit Sub
                            End If
                            BottomLeftY = firstTargetOffset
                            HasInOfft = True
                        ElseIf target = 2 Then
                            Dim secondTargetOffset As Double = offset
                            ' The outside edge is checked against the inside edge found just
                            ' above, so target 1 must be processed before target 2.
                            If (secondTargetOffset > BottomLeftY And sSide = 1) Or (secondTargetOffset < BottomLeftY And sSide = 0) Then
                                Utilities.RecordError(corridorState, CType(&H80040016, CorridorError), "Outside offset target", SASName)
                                Exit Sub
                            End If
                            TopLeftY = secondTargetOffset
                            HasOutOfft = True


                        ElseIf target = 3 Then
                            BottomRightY = offset

                        ElseIf target = 4 Then
                            TopRightY = offset
                        End If
                    Else
                        Utilities.RecordWarning(corridorState, CType(&H80040004, CorridorError), targetOffsetName, SASName)
                    End If
                Catch
                    'nothing to do, will check later
                End Try

            Next target

            ' For newer data the resolved sample offsets, rather than the raw parameters, decide
            ' whether slope sampling is used.
            If Val(dataVersionString) > 1.01 Then
                useAtOffsetLimit = BottomRightY.Equals(TopRightY)
                UseDCSampleOutside = useAtOffsetLimit.Equals(False)
            End If

            'Inside Elevation
            Try
                Dim insideElevationTarget As SlopeElevationTarget
                ' If reading the target throws, the outer Catch skips it; only a failure of
                ' GetElevation itself stops the draw.
                insideElevationTarget = oParamsElevationTarget.Value("Inside Elevation")
                Try
                    ' referenceElevation now holds an absolute target elevation; it is made
                    ' relative later by subtracting the origin elevation.
                    referenceElevation = insideElevationTarget.GetElevation(oAlignmentID, origin.Station, Utilities.GetSide(sSide))
                    HasInElev = True
                Catch
                    Utilities.RecordWarning(corridorState, CType(&H80040004, CorridorError), "Inside Elevation", SASName)
                    Exit Sub
                End Try
            Catch

            End Try
            Try
                Dim outsideElevationTarget As SlopeElevationTarget
                outsideElevationTarget = oParamsElevationTarget.Value("Outside Elevation")
                Try
                    ' TopLeftZ is overwritten with the absolute outside target elevation.
                    TopLeftZ = outsideElevationTarget.GetElevation(oAlignmentID, origin.Station, Utilities.GetSide(sSide))
                    HasOutElev = True
                Catch
                    Utilities.RecordWarning(corridorState, CType(&H80040004, CorridorError), "Outside Elevation", SASName)
                    Exit Sub
                End Try
            Catch

            End Try

            'Check for surface targets
            Try
                ' Surface elevations are taken at the resolved inside and outside edges and, when
                ' slope sampling is on, at both sample offsets; any elevation that can't be
                ' computed stops the draw.
                oSurfaceID = oParamsSurface.Value("Target Surface")

                If Utilities.CalcElevationOnSurface(tm, oSurfaceID, oAlignmentID, origin.Station, BottomLeftY, oElevOnSurface) Then
                    HasInElevOnSurface = True
                Else
                    Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to calculate elevation of target surface at inside offset", SASName)
                    Exit Sub
                End If
                If Utilities.CalcElevationOnSurface(tm, oSurfaceID, oAlignmentID, origin.Station, TopLeftY, oElevOnSurfaceAtOffset) Then
                    HasOutElevOnSurface = True
                Else
                    Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to calculate elevation of target surface at outside offset", SASName)
                    Exit Sub
                End If
                If UseDCSampleOutside Then
                    If Utilities.CalcElevationOnSurface(tm, oSurfaceID, oAlignmentID, origin.Station, BottomRightY, oElevOnSurfaceSamplePTIn) Then
                        HasInDCSample = True
                    Else
                        Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to calculate elevation of target surface at inside sample point", SASName)
                        Exit Sub
                    End If
                    If Utilities.CalcElevationOnSurface(tm, oSurfaceID, oAlignmentID, origin.Station, TopRightY, oElevOnSurfaceSamplePTOut) Then
                        HasOutDCSample = True
                    Else
                        Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to calculate elevation of target surface at outside sample point", SASName)
                        Exit Sub
                    End If

                End If

            Catch
                ' A throw while reading the surface is tolerated in target modes, which then build
                ' from depth alone; the other modes need the surface and stop.
                If Hastarget Then
                    HasInElevOnSurface = False
                    HasOutElevOnSurface = False
                Else
                    Utilities.RecordWarning(corridorState, CType(&H80040004, CorridorError), "Target Surface", SASName)
                    Exit Sub
                End If

            End Try

            ' UseSuperelevation 0 keeps the default slope; 1 to 8 select a superelevation segment
            ' whose cross slope at this station replaces it, falling back to the default if the
            ' alignment can't be opened or the query throws.
            If lngCrossSlopeType = 0 Then
                useDepth = defaultSlope
            Else
                Try
                    oAlignmentObj = tm.GetObject(oAlignmentID, OpenMode.ForRead, False)
                    Select Case lngCrossSlopeType
                        Case 1
                            oAlignmentSuper = CType(1, SuperelevationCrossSegmentType)
                        Case 2
                            oAlignmentSuper = CType(3, SuperelevationCrossSegmentType)
                        Case 3
                            oAlignmentSuper = CType(259, SuperelevationCrossSegmentType)
                        Case 4
                            oAlignmentSuper = CType(257, SuperelevationCrossSegmentType)
                        Case 5
                            oAlignmentSuper = CType(0, SuperelevationCrossSegmentType)
                        Case 6
                            oAlignmentSuper = CType(2, SuperelevationCrossSegmentType)

                        Case 7
                            oAlignmentSuper = CType(258, SuperelevationCrossSegmentType)
                        Case 8
                            oAlignmentSuper = CType(256, SuperelevationCrossSegmentType)

                    End Select
                    useDepth = oAlignmentObj.GetCrossSlopeAtStation(origin.Station, oAlignmentSuper, True)
                Catch
                    useDepth = defaultSlope
                End Try
            End If
            useDepth *= useSide
        End If

        'Cross slope from sample points
        If UseDCSampleOutside Then
            If HasInDCSample Then
                If HasOutDCSample Then
                    useDepth = (oElevOnSurfaceSamplePTOut - oElevOnSurfaceSamplePTIn) / (side * (TopRightY - BottomRightY))
                End If
            End If
        End If


        ' From here PointElevations holds offsets from the origin (1 and 3 inside, 2 and 4
        ' outside) and PointBorrowFill holds elevations relative to the origin elevation at the
        ' same indices; index 0 of both is unused. useBorrowDepth and useConstructionDepth are
        ' read below as sampled offsets and relative elevations, from index 4 up.
        Dim useBorrowDepth, useConstructionDepth As Double()
        Dim PointElevations(4) As Double
        useBorrowDepth = New Double(3) {}
        Dim PointBorrowFill(4) As Double
        useConstructionDepth = New Double(3) {}

        'Set target variables to respective location in array
        PointElevations(1) = BottomLeftY - origin.Offset
        PointElevations(2) = TopLeftY - origin.Offset
        PointElevations(3) = PointElevations(1)
        PointElevations(4) = PointElevations(2)


        ' Inside pair: the surface point is at index 1 for milling and 3 for overlay, and the
        ' other point lies one depth below (milling) or above (overlay) unless an inside elevation
        ' target fixes it. In target mode with DCMode 0 the surface point is pinned to the origin
        ' elevation. Milling with origin 100, surface 100.05 and depth 0.1 gives 0.05 and -0.05.
        If HasInElevOnSurface Then
            PointBorrowFill(If(UseOverlay, 1, 3)) = If(Hastarget And lngCutFillMode.Equals(0), 0, oElevOnSurface - origin.Elevation)
            PointBorrowFill(If(UseOverlay, 3, 1)) = If(HasInElev, referenceElevation - origin.Elevation, PointBorrowFill(If(UseOverlay, 1, 3)) + dblDepth * If(UseOverlay, -1.0F, 1.0F))
        Else
            ' Without a surface elevation, the surface point sits at the origin elevation and the
            ' other point one depth away.
            PointBorrowFill(If(UseOverlay, 1, 3)) = 0.0F
            PointBorrowFill(If(UseOverlay, 3, 1)) = If(HasInElev, referenceElevation - origin.Elevation, dblDepth * If(UseOverlay, -1.0F, 1.0F))
        End If

        ' The outside pair is projected from the inside pair along the slope; side times the
        ' offset difference turns the signed span into a width, e.g. 3.6 × -0.02 = -0.072.
        PointBorrowFill(If(UseOverlay, 2, 4)) = PointBorrowFill(If(UseOverlay, 1, 3)) + side * (PointElevations(2) - PointElevations(1)) * useDepth
        PointBorrowFill(If(UseOverlay, 4, 2)) = PointBorrowFill(If(UseOverlay, 3, 1)) + side * (PointElevations(2) - PointElevations(1)) * useDepth


        ' With an outside surface elevation, the outside surface point follows the surface, except
        ' in target mode with DCMode 0 or 1, where it keeps the projected value.
        If HasOutElevOnSurface Then
            If Not (Hastarget AndAlso (lngCutFillMode.Equals(0) OrElse lngCutFillMode.Equals(1))) Then
                PointBorrowFill(If(UseOverlay, 2, 4)) = oElevOnSurfaceAtOffset - origin.Elevation
            End If

            ' An outside elevation target fixes the other outside point; otherwise that point is
            ' set one depth from the outside surface point, except in target mode with DCMode 0, 1
            ' or 3, which keep the projected value.
            If HasOutElev Then
                PointBorrowFill(If(UseOverlay, 4, 2)) = TopLeftZ - origin.Elevation
            Else
                If Not (Hastarget AndAlso (lngCutFillMode.Equals(0) OrElse lngCutFillMode.Equals(1) OrElse lngCutFillMode.Equals(3))) Then
                    PointBorrowFill(If(UseOverlay, 4, 2)) = PointBorrowFill(If(UseOverlay, 2, 4)) + dblDepth * If(UseOverlay, -1.0F, 1.0F)
                End If
            End If


            ' DCMode 2 rebuilds the whole inside pair from the outside surface point back along
            ' the slope; DCMode 4 re-projects only the inside non-surface point from the outside
            ' one, and only when no inside elevation target set it.
            If Hastarget Then
                If lngCutFillMode.Equals(2) Then
                    PointBorrowFill(If(UseOverlay, 1, 3)) = PointBorrowFill(If(UseOverlay, 2, 4)) + side * (PointElevations(1) - PointElevations(2)) * useDepth
                    PointBorrowFill(If(UseOverlay, 3, 1)) = PointBorrowFill(If(UseOverlay, 1, 3)) + dblDepth * If(UseOverlay, -1.0F, 1.0F)
                ElseIf lngCutFillMode.Equals(4) Then
                    If HasInElev.Equals(False) Then
                        PointBorrowFill(If(UseOverlay, 3, 1)) = PointBorrowFill(If(UseOverlay, 4, 2)) + side * (PointElevations(1) - PointElevations(2)) * useDepth
                    End If
                End If
            End If

        Else
            ' Without an outside surface elevation, the outside non-surface point is replaced by
            ' the outside elevation target or set one depth from the projected outside surface
            ' point.
            PointBorrowFill(If(UseOverlay, 4, 2)) = If(HasOutElev, TopLeftZ - origin.Elevation, PointBorrowFill(If(UseOverlay, 2, 4)) + dblDepth * If(UseOverlay, -1.0F, 1.0F))

        End If


        ' The published slope is recomputed from the non-surface line (3 to 4 for milling, 1 to 2
        ' for overlay), so targets and DCMode rules are reflected in it. A zero width gives an
        ' infinite or NaN value here, but the check right after exits before that value is used.
        If UseOverlay Then
            useDepth = (PointBorrowFill(4) - PointBorrowFill(3)) / (side * (PointElevations(4) - PointElevations(3)))
        Else
            useDepth = (PointBorrowFill(2) - PointBorrowFill(1)) / (side * (PointElevations(2) - PointElevations(1)))
        End If

        ' Widths under 0.001 count as zero, and nothing is drawn.
        If Math.Abs(PointElevations(2) - PointElevations(1)) < 0.001 Then
            Utilities.RecordWarning(corridorState, 0, mainTypeName + "has no width", SASName)
            Exit Sub
        End If

        ' Surface sampling between the outside and inside offsets runs only when both edge
        ' elevations were found and the mode asks for it (modes 2 and 4, or target mode with
        ' DCMode 3 or 4). If it doesn't run, the result arrays keep four elements and the
        ' per-point loop below does nothing.
        If HasInElevOnSurface AndAlso HasOutElevOnSurface AndAlso (HasIn OrElse HasDCSampleOutside) AndAlso Not Utilities.CalcPointsOnSurface(tm, oSurfaceID, oAlignmentID, origin.Station, PointElevations(4), PointElevations(3), origin, useBorrowDepth, useConstructionDepth, 0.01) Then
            Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to calculate points along surface", SASName)
            Exit Sub
        End If

        ' cutAmount and fillAmount collect the largest deepening or shallowing that an enforced
        ' limit needs; depthFromBottom and depthFromTop keep the smallest margin above the minimum
        ' and below the maximum, starting at 999 so the first real value replaces them.
        Dim cutAmount, fillAmount, depthFromTop, depthFromBottom As Double
        Dim fromIdx As Integer
        fillAmount = 0.0F
        cutAmount = 0.0F
        depthFromBottom = 999.0F
        depthFromTop = 999.0F

        ' Checks the vertical thickness at both edges as upper point 1 or 2 minus lower point 3 or
        ' 4; a thickness under 0.001 means the layer is inverted or empty and stops the draw.
        For fromIdx = 3 To 4
            Dim depthAtEnd As Double = (If(fromIdx = 3, PointBorrowFill(1), PointBorrowFill(2))) - PointBorrowFill(fromIdx)
            If depthAtEnd < 0.001 Then
                Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), mainTypeName + "bottom surface is above top surface at end point(s)", SASName)
                Exit Sub
            End If
            ' Only a positive limit creates a cut or fill amount; MinDepth 0.12 with thickness 0.1
            ' gives cutAmount 0.02.
            If dblMinDepth > 0.0F AndAlso depthAtEnd < Math.Abs(dblMinDepth) Then
                cutAmount = Math.Max(cutAmount, (Math.Abs(dblMinDepth) - depthAtEnd))
            ElseIf dblMaxDepth > 0.0F AndAlso depthAtEnd > Math.Abs(dblMaxDepth) Then
                fillAmount = Math.Max(fillAmount, (depthAtEnd - Math.Abs(dblMaxDepth)))
            End If
            ' Margins are kept for every limit sign so that negative limits can still be reported
            ' below; with MaxDepth 0 the top margin comes out negative, but no later check reads
            ' it.
            depthFromBottom = Math.Min(depthFromBottom, depthAtEnd - Math.Abs(dblMinDepth))
            depthFromTop = Math.Min(depthFromTop, (Math.Abs(dblMaxDepth) - depthAtEnd))
        Next fromIdx

        ' Repeats the check at each sampled point by interpolating the non-surface line at the
        ' sample offset and comparing it with the sampled surface elevation. Indices 4 and the
        ' last are checked here but, unlike indices 5 to the second-to-last, get no point of their
        ' own.
        For sPointIdx As Integer = 4 To useBorrowDepth.GetUpperBound(0)
            Dim PointBorrowDepthThisOne As Double
            Dim PointBorrowFillThisOne As Double
            ' Lower points at -0.05 and -0.122 over offsets 0 to 3.6 interpolate to -0.086 at
            ' offset 1.8, and a surface sample of 0.01 there gives a milling thickness of 0.096.
            PointBorrowFillThisOne = PointBorrowFill(If(UseOverlay, 3, 1)) + ((useBorrowDepth(sPointIdx) - PointElevations(1)) / (PointElevations(2) - PointElevations(1))) * (PointBorrowFill(If(UseOverlay, 4, 2)) - PointBorrowFill(If(UseOverlay, 3, 1)))
            PointBorrowDepthThisOne = If(UseOverlay, useConstructionDepth(sPointIdx) - PointBorrowFillThisOne, PointBorrowFillThisOne - useConstructionDepth(sPointIdx))
            If PointBorrowDepthThisOne < 0.001 Then
                Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), If(UseOverlay, "Milling top surface falls below bottom surface", "Overlay bottom surface rises above top surface"), SASName)
                Exit Sub
            End If
            If dblMinDepth > 0.0F AndAlso PointBorrowDepthThisOne < Math.Abs(dblMinDepth) Then
                cutAmount = Math.Max(cutAmount, (Math.Abs(dblMinDepth) - PointBorrowDepthThisOne))
            ElseIf dblMaxDepth > 0.0F AndAlso PointBorrowDepthThisOne > Math.Abs(dblMaxDepth) Then
                fillAmount = Math.Max(fillAmount, (PointBorrowDepthThisOne - Math.Abs(dblMaxDepth)))
            End If
            depthFromBottom = Math.Min(depthFromBottom, PointBorrowDepthThisOne - Math.Abs(dblMinDepth))
            depthFromTop = Math.Min(depthFromTop, Math.Abs(dblMaxDepth) - PointBorrowDepthThisOne)
        Next sPointIdx


        ' Negative limits only report: a margin below zero adds an information message, and the
        ' geometry stays as it is.
        If depthFromBottom < 0.0F AndAlso dblMinDepth < 0.0F Then
            Utilities.RecordInfo(corridorState, 0, mainTypeName + "does not meet minimum depth requirement", SASName)
        End If

        If depthFromTop < 0.0F AndAlso dblMaxDepth < 0.0F Then
            Utilities.RecordInfo(corridorState, 0, mainTypeName + "exceeds maximum depth requirement", SASName)
        End If

        ' A layer that is too thin in one place and too thick in another can't be fixed by one
        ' shift, so the draw stops.
        If cutAmount > 0.0F AndAlso fillAmount > 0.0F Then
            Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to increase or decrease depth to satisfy minimum/maximum requirements", SASName)
            Exit Sub
        End If

        ' Deepening by cutAmount may not use up more than the smallest margin below a positive
        ' maximum, and shallowing by fillAmount more than the smallest margin above a positive
        ' minimum.
        If cutAmount > 0.0F AndAlso dblMaxDepth > 0.0F AndAlso cutAmount > depthFromTop Then
            Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to increase depth to satisfy minimum/maximum requirements", SASName)
            Exit Sub
        End If

        If fillAmount > 0.0F AndAlso dblMinDepth > 0.0F AndAlso fillAmount > depthFromBottom Then
            Utilities.RecordWarning(corridorState, CType(&H80040001, CorridorError), "Unable to decrease depth to satisfy minimum/maximum requirements", SASName)
            Exit Sub
        End If

        ' Deepening shifts a whole pair by cutAmount, so the slope is unchanged: modes 0, 3, 4 and
        ' 5 lower points 3 and 4, modes 1 and 2 raise points 1 and 2, and other mode values are
        ' not shifted.
        If cutAmount > 0.0F AndAlso dblMinDepth > 0.0F Then
            Utilities.RecordInfo(corridorState, 0, mainTypeName + "does not meet minimum depth requirement, depth increased to match", SASName)
            ' Reports when the shift pushes a report-only maximum that was met before past its
            ' limit.
            If (depthFromTop - cutAmount) < 0.0F AndAlso depthFromTop >= 0.0F AndAlso dblMaxDepth < 0.0F Then
                Utilities.RecordInfo(corridorState, 0, mainTypeName + "now exceeds maximum depth requirement", SASName)
            End If
            If sMode = 0 Or sMode = 5 Then
                PointBorrowFill(3) -= cutAmount
                PointBorrowFill(4) -= cutAmount

            ElseIf sMode = 4 Or sMode = 3 Then
                PointBorrowFill(3) -= cutAmount
                PointBorrowFill(4) -= cutAmount

            ElseIf sMode = 2 Or sMode = 1 Then
                PointBorrowFill(1) += cutAmount
                PointBorrowFill(2) += cutAmount
            End If
        End If

        ' Shallowing mirrors the deepening: points 3 and 4 are raised in modes 0, 3, 4 and 5, and
        ' points 1 and 2 are lowered in modes 1 and 2.
        If fillAmount > 0.0F AndAlso dblMaxDepth > 0.0F Then
            Utilities.RecordInfo(corridorState, 0, mainTypeName + "exceeds maximum depth requirement, depth decreased to match", SASName)

            If (depthFromBottom - fillAmount) < 0.0F AndAlso depthFromBottom >= 0.0F AndAlso dblMinDepth < 0.0F Then
                Utilities.RecordInfo(corridorState, 0, mainTypeName + "no longer meets minimum depth requirement", SASName)
            End If

            If sMode = 0 Or sMode = 5 Then
                PointBorrowFill(3) += fillAmount
                PointBorrowFill(4) += fillAmount

            ElseIf sMode = 4 Or sMode = 3 Then
                PointBorrowFill(3) += fillAmount
                PointBorrowFill(4) += fillAmount

            ElseIf sMode = 2 Or sMode = 1 Then
                PointBorrowFill(1) -= fillAmount
                PointBorrowFill(2) -= fillAmount
            End If
        End If


        ' Publishes the final slope of the non-surface line; the shifts above move both points of
        ' a pair equally and so leave that slope unchanged.
        oParamsDouble = corridorState.ParamsDouble
        ParamUpdate_Double(oParamsDouble, "OverlayMilling Crossfall", useDepth, 100)


        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links
        oCorridorShapes = corridorState.Shapes

        ' Sized so the four corners plus sampled points 5 to the second-to-last fit, never smaller
        ' than indices 0 to 4; with no sampling this gives the minimum and lastCorridorPointIdx 4.
        ' The number of links built below always equals lastCorridorPointIdx, so the link array
        ' fits as well.
        ReDim oCorridorAddedPoints(Math.Max(useBorrowDepth.Count - 2, 4))
        ReDim oCorridorAddedLinks(Math.Max(useBorrowDepth.Count - 2, 4))

        Dim lastCorridorPointIdx As Integer = oCorridorAddedPoints.Count - 1

        Dim lngSurfacecode As bcSurfaceType = If(UseOverlay, bcSurfaceType.kMilling, bcSurfaceType.kOverlay)
        Dim lngNewPointCodeType As Long, doAddCurrentPoint As Boolean
        Dim outsideIndex As Integer

        'Create first 4 corridor points, then the points along the surface

        For sCorridorPointIdx As Integer = 1 To 4
            ' Only the two upper points can carry the inside and outside point codes, each
            ' switched on by its Y/N flag; lower and sampled points get code type 0.
            doAddCurrentPoint = If(sCorridorPointIdx < 3, pointLabelToggles.Substring(sCorridorPointIdx - 1, 1).ToUpper.Equals("Y"), False)
            lngNewPointCodeType = If(doAddCurrentPoint, If(sCorridorPointIdx = 1, lngInsidePointCodeType, lngOutsidePointCodeType), 0)
            AddCorridorPoint(PointElevations(sCorridorPointIdx), PointBorrowFill(sCorridorPointIdx), sCorridorPointIdx, lngSurfacecode, lngNewPointCodeType)
        Next sCorridorPointIdx

        ' Sampled points keep their sample index as their point number, so the link loops can walk
        ' them by number.
        For sCorridorPointIdx As Integer = 5 To useBorrowDepth.Count - 2
            AddCorridorPoint(useBorrowDepth(sCorridorPointIdx), useConstructionDepth(sCorridorPointIdx), sCorridorPointIdx, lngSurfacecode, 0)
        Next sCorridorPointIdx

        outsideIndex = 1

        ' Milling: the upper edge follows the surface from point 1 through the sampled points to
        ' point 2, then the shape closes down the outside, along the milling bottom and up the
        ' inside. With sampled points 5 to 7 the surface links are 1-7, 7-6, 6-5 and 5-2.
        If UseOverlay Then
            ' Added Miller Bottom link and split links from inside bottom to outside bottom
            If oCorridorAddedPoints.Count > 5 Then
                For sCorridorPointIdx As Integer = lastCorridorPointIdx To 4 Step -1

                    AddCorridorLink(If(sCorridorPointIdx = lastCorridorPointIdx, 1, sCorridorPointIdx + 1), If(sCorridorPointIdx > 4, sCorridorPointIdx, 2), outsideIndex, lngSurfacecode)
                    outsideIndex += 1
                Next
            Else
                AddCorridorLink(1, 2, outsideIndex, lngSurfacecode)
                outsideIndex += 1
            End If
            AddCorridorLink(2, 4, outsideIndex, bcSurfaceType.kNone)
            outsideIndex += 1

            ' The bottom link carries both the milling bottom and grade label codes, split from
            ' the comma list in AddCorridorLink.
            AddCorridorLink(4, 3, outsideIndex, bcSurfaceType.kNone, , "MillingBottom,GradeLabel")
            outsideIndex += 1

            AddCorridorLink(3, 1, outsideIndex, bcSurfaceType.kNone)

            ' The shape takes links 1 to outsideIndex in the order they were added, which traces a
            ' closed loop around the layer.
            Dim newLinks As Link()
            ReDim newLinks(outsideIndex - 1)
            For i As Integer = 1 To outsideIndex
                newLinks(i - 1) = oCorridorAddedLinks(i)
            Next
            oCorridorShapes.Add(newLinks, GetBCLaneCodes(lngSurfacecode, bcCodesType.kMaterial))


        Else
            ' Overlay: the flat top from 1 to 2 carries the surface code and grade label, then the
            ' outside edge runs down to 4 and the bottom follows the sampled surface back to 3
            ' (4-5, 5-6, 6-7, 7-3 with sampled points 5 to 7), and the inside edge 3-1 closes it.
            AddCorridorLink(1, 2, outsideIndex, lngSurfacecode, , "GradeLabel")
            outsideIndex += 1
            AddCorridorLink(2, 4, outsideIndex, bcSurfaceType.kNone)
            outsideIndex += 1
            If oCorridorAddedPoints.Count > 5 Then

                For sCorridorPointIdx As Integer = 4 To lastCorridorPointIdx

                    AddCorridorLink(sCorridorPointIdx, If(sCorridorPointIdx < lastCorridorPointIdx, sCorridorPointIdx + 1, 3), outsideIndex, bcSurfaceType.kNone, , "OverlayBottom")
                    outsideIndex += 1
                Next sCorridorPointIdx
            Else
                AddCorridorLink(4, 3, outsideIndex, bcSurfaceType.kNone, , "OverlayBottom")
                outsideIndex += 1
            End If
            AddCorridorLink(3, 1, outsideIndex, bcSurfaceType.kNone)
            Dim newLinks As Link()
            ReDim newLinks(outsideIndex - 1)
            For i As Integer = 1 To outsideIndex
                newLinks(i - 1) = oCorridorAddedLinks(i)
            Next
            oCorridorShapes.Add(newLinks, GetBCLaneCodes(lngSurfacecode, bcCodesType.kMaterial))

        End If

    End Sub
    ''' <summary>
    ''' Adds one point at an offset and relative elevation, with codes looked up for the surface
    ''' type and code type, and keeps it under pointIndex for AddCorridorLink; oCorridorPoints must
    ''' be set before the first call.
    ''' </summary>
    Private Sub AddCorridorPoint(ByVal dOffset As Double, ByVal dElevation As Double, ByVal pointIndex As Integer, ByVal Surface As BCCommon.bcSurfaceType, ByVal pointCodeType As Long)
        'This sub adds a point to the collection of points stored in the corridor state.  
        oCorridorAddedPoints(pointIndex) = oCorridorPoints.Add(dOffset, dElevation, BCCommon.GetBCLaneCodes(Surface, pointCodeType))
    End Sub


    ''' <summary>
    ''' Joins two points added earlier by their numbers and stores the link under linkIndex.
    ''' Surface1 always gives the first code, Surface2 adds a second code only when its lookup
    ''' returns one, and Surface3 is a single extra code or a comma-separated list, so
    ''' "MillingBottom,GradeLabel" adds two codes.
    ''' </summary>
    Private Sub AddCorridorLink(ByVal ptIndex1 As Integer, ByVal ptIndex2 As Integer, ByVal linkIndex As Integer, ByVal Surface1 As BCCommon.bcSurfaceType, Optional ByVal Surface2 As BCCommon.bcSurfaceType = BCCommon.bcSurfaceType.kNone, Optional ByVal Surface3 As String = "")
        'This sub adds a link to the collection of links stored in the corridor state.
        Dim oNewPoints(1) As Point
        Dim sSurface1 As String = ""
        Dim sSurface2 As String = ""
        sSurface1 = BCCommon.GetBCLaneCodes(Surface1, BCCommon.bcCodesType.kSurface)
        sSurface2 = BCCommon.GetBCLaneCodes(Surface2, BCCommon.bcCodesType.kSurface)
        oNewPoints(0) = oCorridorAddedPoints(ptIndex1)
        oNewPoints(1) = oCorridorAddedPoints(ptIndex2)

        oCorridorAddedLinks(linkIndex) = oCorridorLinks.Add(oNewPoints, sSurface1)
        If sSurface2 <> Nothing Then
            oCorridorAddedLinks(linkIndex).Codes.Add(sSurface2)
        End If

        'Add extra link codes
        If Surface3 <> Nothing Then
            If Surface3.Contains(",") Then
                ' List entries are trimmed and added once each, with blank entries skipped; a
                ' single code without a comma is added as it is, without a duplicate check.
                For Each tempSurface As String In Surface3.Split(",")
                    Dim trimmedSurface As String = tempSurface.Trim()
                    If trimmedSurface <> Nothing AndAlso Not oCorridorAddedLinks(linkIndex).Codes.Contains(trimmedSurface) Then
                        oCorridorAddedLinks(linkIndex).Codes.Add(trimmedSurface)
                    End If
                Next
            Else
                oCorridorAddedLinks(linkIndex).Codes.Add(Surface3)
            End If

        End If
    End Sub

End Class
