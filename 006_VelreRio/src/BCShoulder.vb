' Builds one side of a road shoulder cross-section for a corridor, with up to two pavement
' materials from the origin outward, an optional gravel strip beyond the paved width, and up to
' three granular layers over a sloped subgrade. The granular layers can also have stepped, or
' staggered, inside edges. The corridor framework registers targets and parameters through the
' three Get...Implement overrides and then calls DrawImplement at each station. DrawImplement
' reads and clamps the inputs and, outside layout mode, lets targets, superelevation and elevation
' targets replace them. It then computes every point relative to the origin in local arrays and
' sorts the section into a numbered layout type that drives all later choices. The helper methods
' share state held in fields: the SAPoints table of positions and flags, the stored Point and Link
' objects, and the LinksAdded flags. For that reason all points are added before any link, and
' links before any shape.
Option Explicit On
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Public Class BCShoulder
    Inherits SATemplate

    Private Structure DefPointType
        Dim Surface As BCCommon.bcSurfaceType
        Dim GranShA As Boolean
        Dim GranShB As Boolean
        Dim IsTop As Boolean
        Dim IsDatum As Boolean
    End Structure
    ''' <summary>
    ''' One entry per shoulder point for the current draw. A Surface of kNone means the point is
    ''' hidden or merged into another point. IsTop and IsDatum mark points on the finished top and
    ''' on the bottom datum, and GranShA and GranShB mark points that border the two granular
    ''' shoulder regions. AddCorridorLink reads these flags to pick each link's codes.
    ''' </summary>
    Private Structure SAPointType
        Dim Surface As BCCommon.bcSurfaceType
        Dim GranShA As Boolean
        Dim GranShB As Boolean
        Dim IsTop As Boolean
        Dim IsDatum As Boolean
        Dim Offset As Double
        Dim Elevation As Double
    End Structure
    ''' <summary>
    ''' Taken from the corridor state at each draw, before any point, link or shape is added,
    ''' because the helper methods add to whatever these fields hold.
    ''' </summary>
    Private oCorridorPoints As PointCollection
    Private oCorridorLinks As LinkCollection
    Private oCorridorShapes As ShapeCollection
    ''' <summary>
    ''' Points 1 to 12 are the inner and outer ends of the top and of each layer bottom. Points 13
    ''' to 15 are extra pavement and gravel limit points, and 16 to 18 are the granular step points.
    ''' The value 18 is also passed as a link id in DrawImplement.
    ''' </summary>
    Private Const NumShPoints As Integer = 18
    ''' <summary>
    ''' Link ids run from 1 to 27. This constant is also passed directly as link id 27, and "27"
    ''' appears in the shoulder shape lists, so the two must stay in step.
    ''' </summary>
    Private Const NumShLinks As Integer = 27
    ''' <summary>
    ''' Sized with NumShPoints; index 0 is unused.
    ''' NumShPoints also names point 18, the Gran3 stagger point.
    ''' </summary>
    Private oCorridorAddedPoints(NumShPoints) As Point
    ''' <summary>
    ''' Indexed by link id. AddCorridorShape looks links up here by the ids in its comma lists.
    ''' </summary>
    Private oCorridorAddedLinks(NumShLinks) As Link
    Private TopSurface As BCCommon.bcSurfaceType
    Private BotSurface As BCCommon.bcSurfaceType
    ''' <summary>
    ''' Marks link ids already created in this draw. A second AddCorridorLink call with the same id
    ''' then only merges codes into the existing link instead of adding a duplicate.
    ''' </summary>
    Private LinksAdded(NumShLinks) As Boolean
    ''' <summary>
    ''' Working table rebuilt from the computed offsets and elevations in every draw. Each point's
    ''' flags are then set per layout type before the point is added.
    ''' </summary>
    Private SAPoints(NumShPoints) As SAPointType
    ''' <summary>
    ''' Assigned at the start of DrawImplement and read again by AddCorridorPoint, so
    ''' AddCorridorPoint depends on that assignment having run first.
    ''' </summary>
    Private sVersion As String
    Private Const SASName As String = "BCShoulder"
    ''' <summary>
    ''' Side 0 builds toward increasing offsets and side 1 toward decreasing ones, as the side
    ''' indicator and the target checks in DrawImplement show.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    Private Const WidthDefault As Double = 1.5
    Private Const GranShWidthDefault As Double = 0.5
    Private Const Pave2WidthDefault As Double = 0.6
    ''' <summary>
    ''' Crossfall is rise over run. For example, -0.02 drops 0.02 for each unit of width away from
    ''' the origin, before any slope direction flip.
    ''' </summary>
    Private Const DefaultSlopeDefault As Double = -0.02
    Private Const Pave1DepthDefault As Double = 0.1
    Private Const Pave2DepthDefault As Double = 0.0
    Private Const Gran1DepthDefault As Double = 0.15
    Private Const Gran2DepthDefault As Double = 0.15
    Private Const Gran3DepthDefault As Double = 0.3
    Private Const UseSuperelevationDefault As Integer = 0
    Private Const SlopeDirectionDefault As Integer = 0
    Private Const GradeLabelDefault As Integer = 1
    Private Const InsidePointCodeDefault As Integer = 2
    Private Const OutsidePaveEdgePointCodeDefault As Integer = 3
    Private Const OutsideGranEdgePointCodeDefault As Integer = 12
    Private Const MiddleGranEdgePointCodeDefault As Integer = 19
    Private Const AsphaltLimitPointCodeDefault As Integer = 13
    Private Const StaggerModeDefault As Integer = 0
    Private Const StaggerGran1OffsetDefault As Double = 0.0
    Private Const StaggerGran2OffsetDefault As Double = 0.0
    Private Const StaggerGran3OffsetDefault As Double = 0.0
    Private Const StaggerPaveSlopeDefault As Double = 100000000.0
    Private Const StaggerGranSlopeDefault As Double = 100000000.0
    ''' <summary>
    ''' Holds one Y/N character per toggle position. DrawImplement pads the string with N up to 18
    ''' characters and maps each character to a point by position.
    ''' </summary>
    Private Const PointLabelTogglesDefault As String = "NYNNYNY"
    Private Const SubgradeDefaultSlopeDefault As Double = -0.03
    Private Const SubgradeSuperelevationDefault As Integer = 3
    Private Const SubgradeUseSuperelevationDefault As Integer = 0

    ''' <summary>
    ''' Registers target names after the base names. Names added with type 4 are read back from the
    ''' offset target collection, names with type 5 from the elevation target collection, and the
    ''' name with type 1 from the surface collection.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        MyBase.GetLogicalNamesImplement(corridorState)

        With corridorState.ParamsLong
            Dim pNew As ParamLong
            pNew = .Add("Shoulder Width", 4)
            pNew.DisplayName = "Shoulder Width"
            pNew = .Add("Asphalt Limit Width", 4)
            pNew.DisplayName = "Asphalt Limit Width"
            pNew = .Add("Shoulder Outside Elevation", 5)
            pNew.DisplayName = "Shoulder Outside Elevation"
            pNew = .Add("Subgrade Inside Elevation", 5)
            pNew.DisplayName = "Subgrade Inside Elevation"
            pNew = .Add("Subgrade Alignment", 4)
            pNew.DisplayName = "Subgrade Alignment"
            pNew = .Add("Gravel Width", 4)
            pNew.DisplayName = "Gravel Width"
            ' These three names must match the strings that DrawImplement builds with
            ' i.ToString("'Gran'0' Offset'").
            pNew = .Add("Gran1 Offset", 4)
            pNew.DisplayName = "Gran1 Offset"
            pNew = .Add("Gran2 Offset", 4)
            pNew.DisplayName = "Gran2 Offset"
            pNew = .Add("Gran3 Offset", 4)
            pNew.DisplayName = "Gran3 Offset"
            ' When this surface is assigned in design mode, the points where it is hit become the
            ' granular step offsets.
            pNew = .Add("Gravel Offset Surface", 1)
            pNew.DisplayName = "Gravel Offset Surface"

        End With

    End Sub
    ''' <summary>
    ''' Registers each input with its default. DrawImplement reads the same names back and, at its
    ''' end, adds them again with the values it actually used, so a renamed parameter must be
    ''' renamed in both places.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        MyBase.GetInputParametersImplement(corridorState)

        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString

        oParamsLong.Add("Side", SideDefault)
        oParamsDouble.Add("Width", WidthDefault)
        oParamsDouble.Add("GranShWidth", GranShWidthDefault)
        oParamsDouble.Add("Pave2Width", Pave2WidthDefault)
        oParamsDouble.Add("DefaultSlope", DefaultSlopeDefault)
        oParamsDouble.Add("Pave1Depth", Pave1DepthDefault)
        oParamsDouble.Add("Pave2Depth", Pave2DepthDefault)
        oParamsDouble.Add("Gran1Depth", Gran1DepthDefault)
        oParamsDouble.Add("Gran2Depth", Gran2DepthDefault)
        oParamsDouble.Add("Gran3Depth", Gran3DepthDefault)
        oParamsLong.Add("UseSuperelevation", UseSuperelevationDefault)
        oParamsLong.Add("SlopeDirection", SlopeDirectionDefault)
        oParamsLong.Add("GradeLabel", GradeLabelDefault)
        oParamsLong.Add("InsidePointCode", InsidePointCodeDefault)
        oParamsLong.Add("OutsidePaveEdgePointCode", OutsidePaveEdgePointCodeDefault)
        oParamsString.Add("PointLabelToggles", PointLabelTogglesDefault)
        oParamsDouble.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        oParamsLong.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
        oParamsLong.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)
        ' The stagger inputs are always registered, but DrawImplement reads them only for stored
        ' versions above 1.11 and uses them only from 1.2 on.
        oParamsLong.Add("StaggerMode", StaggerModeDefault)
        oParamsDouble.Add("PaveEdgeSlope", StaggerPaveSlopeDefault)
        oParamsDouble.Add("GranEdgeSlope", StaggerGranSlopeDefault)
        oParamsDouble.Add("Gran1Offset", StaggerGran1OffsetDefault)
        oParamsDouble.Add("Gran2Offset", StaggerGran2OffsetDefault)
        oParamsDouble.Add("Gran3Offset", StaggerGran3OffsetDefault)
    End Sub
    ''' <summary>
    ''' Registers the outputs with placeholder values. DrawImplement updates the same outputs after
    ''' computing each section, and display orders 100 to 106 keep them together in this order.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        MyBase.GetOutputParametersImplement(corridorState)
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        ' A placeholder only; the drawn section's values replace it.
        ParamUpdate_Double(oParamsDouble, "Shoulder Width", 2.0, 100)
        ParamUpdate_Double(oParamsDouble, "Shoulder Crossfall", DefaultSlopeDefault, 101)
        ParamUpdate_Double(oParamsDouble, "Last Depth", Gran3DepthDefault, 102)
        ParamUpdate_Double(oParamsDouble, "Subgrade Crossfall", SubgradeDefaultSlopeDefault, 103)
        ParamUpdate_Double(oParamsDouble, "Pavement Offset", WidthDefault, 104)
        ParamUpdate_Double(oParamsDouble, "Shoulder Offset", 2.0, 105)
        ParamUpdate_Double(oParamsDouble, "Clear Zone Start", 0.0, 106)

    End Sub

    ''' <summary>
    ''' Adds an output whose internal name is the display name with spaces removed and an "o"
    ''' prefix, so "Shoulder Crossfall" becomes "oShoulderCrossfall". A name containing "Crossfall"
    ''' is typed as a grade and one containing "Slope" as a slope. Anything else, such as "Clear
    ''' Zone Start", is a length.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        Dim pNew As ParamDouble = Nothing
        pNew = oParamsDouble.Add("o" & Name.Replace(" ", ""), Value)
        ' Display name, access, type and order are set only when Add returns a parameter.
        If pNew IsNot Nothing Then
            pNew.DisplayName = Name
            pNew.Access = ParamAccessType.Output
            If Name.Contains("Crossfall") Then
                pNew.TypeInfo = TypeInfoDouble.Grade
            ElseIf Name.Contains("Slope") Then
                pNew.TypeInfo = TypeInfoDouble.Slope
            Else
                pNew.TypeInfo = TypeInfoDouble.Length
            End If
            pNew.DisplayOrder = DisplayOrder
        End If
    End Sub
    ''' <summary>
    ''' Reads a value through late binding on whichever collection is passed in. Any exception, such
    ''' as a name the collection does not hold, yields the supplied default.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object) As Object
        GetParameter = vDefault
        Try
            GetParameter = oParams.Value(sParamID)
        Catch
            GetParameter = vDefault
        End Try
    End Function
    ''' <summary>
    ''' Works like GetParameter but reads only when the stored version is above dVersionTest. Val
    ''' takes the leading number of the string, so "1.2" passes a 1.11 test, while "1.1" returns the
    ''' default without touching the collection.
    ''' </summary>
    Private Function GetParameterVersion(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object, ByVal sVersion As String, ByVal dVersionTest As Double) As Object
        GetParameterVersion = vDefault
        If Val(sVersion) > dVersionTest Then
            Try
                GetParameterVersion = oParams.Value(sParamID)
            Catch
                GetParameterVersion = vDefault
            End Try
        End If
    End Function
    ''' <summary>
    ''' The method exits without adding geometry when both widths or all depths are zero, or when a
    ''' target lies on the wrong side of the origin. Otherwise the order is: inputs, targets,
    ''' geometry arrays, layout type, point flags, points, links, offset codes, grade labels,
    ''' shapes, and finally the used values are written back.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)

        Dim pt As Integer
        Dim sfc As BCCommon.bcSurfaceType
        ' Used only to open the alignment for superelevation lookups outside layout mode.
        Dim tran As Autodesk.AutoCAD.DatabaseServices.TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager
        Dim oParamsElev As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim oParamsOffset As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim oParamsSurface As ParamSurfaceCollection = corridorState.ParamsSurface
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString

        'get the version number for some later if-then decisions
        sVersion = Utilities.GetVersion(corridorState)

        Dim lSide As Long
        ' Side 1 gives a negative side indicator below; the target checks test for 0 and 1
        ' explicitly.
        lSide = GetParameter(oParamsLong, "Side", 0)

        Dim dWidth As Double
        dWidth = GetParameter(oParamsDouble, "Width", WidthDefault)
        Dim dGranShWidth As Double
        dGranShWidth = GetParameter(oParamsDouble, "GranShWidth", GranShWidthDefault)

        Dim dPave2 As Double
        dPave2 = GetParameter(oParamsDouble, "Pave2Width", Pave2WidthDefault)

        Dim dDefaultSlope As Double
        dDefaultSlope = GetParameter(oParamsDouble, "DefaultSlope", DefaultSlopeDefault)

        Dim dPave1Depth As Double
        dPave1Depth = GetParameter(oParamsDouble, "Pave1Depth", Pave1DepthDefault)

        Dim dPave2Depth As Double
        dPave2Depth = GetParameter(oParamsDouble, "Pave2Depth", Pave2DepthDefault)

        Dim dGran1Depth As Double
        dGran1Depth = GetParameter(oParamsDouble, "Gran1Depth", Gran1DepthDefault)

        Dim dGran2Depth As Double
        dGran2Depth = GetParameter(oParamsDouble, "Gran2Depth", Gran2DepthDefault)

        Dim dGran3Depth As Double
        dGran3Depth = GetParameter(oParamsDouble, "Gran3Depth", Gran3DepthDefault)

        Dim iUseSuperelevation As Long
        iUseSuperelevation = GetParameter(oParamsLong, "UseSuperelevation", UseSuperelevationDefault)

        Dim iSlopeDirection As Long
        iSlopeDirection = GetParameter(oParamsLong, "SlopeDirection", SlopeDirectionDefault)

        Dim iGradeLabel As Long
        iGradeLabel = GetParameter(oParamsLong, "GradeLabel", GradeLabelDefault)

        Dim lInsidePointCode As Long
        lInsidePointCode = GetParameter(oParamsLong, "InsidePointCode", InsidePointCodeDefault)

        Dim lOutsidePointCode As Long
        lOutsidePointCode = GetParameter(oParamsLong, "OutsidePaveEdgePointCode", OutsidePaveEdgePointCodeDefault)

        Dim lStaggerMode As Long
        ' Stored data at or below version 1.11 has no stagger inputs, so the defaults are used and
        ' staggering stays off.
        lStaggerMode = GetParameterVersion(oParamsLong, "StaggerMode", StaggerModeDefault, sVersion, 1.11)

        Dim dStaggerPaveSlope As Double
        dStaggerPaveSlope = GetParameterVersion(oParamsDouble, "PaveEdgeSlope", StaggerPaveSlopeDefault, sVersion, 1.11)

        Dim dStaggerGranSlope As Double
        dStaggerGranSlope = GetParameterVersion(oParamsDouble, "GranEdgeSlope", StaggerGranSlopeDefault, sVersion, 1.11)

        Dim dStaggerGran1Offset As Double
        dStaggerGran1Offset = GetParameterVersion(oParamsDouble, "Gran1Offset", StaggerGran1OffsetDefault, sVersion, 1.11)

        Dim dStaggerGran2Offset As Double
        dStaggerGran2Offset = GetParameterVersion(oParamsDouble, "Gran2Offset", StaggerGran2OffsetDefault, sVersion, 1.11)

        Dim dStaggerGran3Offset As Double
        dStaggerGran3Offset = GetParameterVersion(oParamsDouble, "Gran3Offset", StaggerGran3OffsetDefault, sVersion, 1.11)

        Dim sPointLabelToggles As String
        sPointLabelToggles = GetParameter(oParamsString, "PointLabelToggles", PointLabelTogglesDefault)

        Dim dSubgrade As Double
        dSubgrade = GetParameter(oParamsDouble, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)

        Dim iSubgradeSuperelevation As Long
        iSubgradeSuperelevation = GetParameter(oParamsLong, "SubgradeSuperelevation", SubgradeSuperelevationDefault)

        Dim iSubgradeUseSuperelevation As Long
        iSubgradeUseSuperelevation = GetParameter(oParamsLong, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        'Hard coded values, if they were to be used if we decide to expose them later as parameters
        Dim lOutsideGranEdgePointCode As Long
        Dim lMiddleGranEdgePointCode As Long
        Dim lAsphaltLimitPointCode As Long
        lOutsideGranEdgePointCode = OutsideGranEdgePointCodeDefault
        lMiddleGranEdgePointCode = MiddleGranEdgePointCodeDefault
        lAsphaltLimitPointCode = AsphaltLimitPointCodeDefault

        Dim bHasGran2Point As Boolean
        Dim bHasGran3Point As Boolean
        ' Set below from the version. When true, a Gran2 or Gran3 step offset is measured from the
        ' step of the layer above instead of from the origin.
        Dim bAccumulateOffsets As Boolean

        bHasGran2Point = False
        bHasGran3Point = False
        bAccumulateOffsets = False

        BCCommon.SetBCLaneCodes()

        'error handling Make sure all inputs are at least valid numbers
        If dWidth < 0.0 Then
            ' A negative value is recorded as a section error and replaced by its default, so
            ' drawing continues. The same pattern repeats for each width and depth below.
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Pave1Width",
                                      SASName)
            dWidth = WidthDefault
        End If
        If dPave2 < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Pave2Width",
                                      SASName)
            dPave2 = Pave2WidthDefault
        End If
        ' The second material's width is measured from the origin, so it cannot exceed the paved
        ' width. For example, Width 1.5 with Pave2Width 2.0 becomes 1.5, which later classifies as
        ' a full-width type.
        If dPave2 > dWidth Then
            'Default override to eliminate Pave2 if greater than Pave1Width
            dPave2 = dWidth
        End If
        If dGranShWidth < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "GranShWidth",
                                      SASName)
            dGranShWidth = GranShWidthDefault
        End If
        If dPave1Depth < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Pave1Depth",
                                      SASName)
            dPave1Depth = Pave1DepthDefault
        End If
        If dPave2Depth < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Pave2Depth",
                                      SASName)
            dPave2Depth = Pave2DepthDefault
        End If
        If dGran1Depth < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Gran1Depth",
                                      SASName)
            dGran1Depth = Gran1DepthDefault
        End If
        If dGran2Depth < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Gran2Depth",
                                      SASName)
            dGran2Depth = Gran2DepthDefault
        End If
        If dGran3Depth < 0.0 Then
            Utilities.RecordError(corridorState,
                                      Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange,
                                      "Gran3Depth",
                                      SASName)
            dGran3Depth = Gran3DepthDefault
        End If
        'change Depth = 0 to width = 0
        If dPave2Depth = 0 Then
            ' A second material with no depth has no width either, so the layout type below treats
            ' it as absent.
            dPave2 = 0
        End If
        ' With no first-material depth, the second material fills the whole paved width. For
        ' example, Width 1.5, Pave2 0.6 and Pave1Depth 0 give Pave2 1.5.
        If dPave1Depth = 0 And dPave2 < dWidth Then
            'default override to pave material width2 when pave material width1 is set to be 0
            dPave2 = dWidth
        End If
        ' Signs are dropped because the direction of every step comes from the side indicator, not
        ' from the input sign.
        dStaggerPaveSlope = Math.Abs(dStaggerPaveSlope)
        dStaggerGranSlope = Math.Abs(dStaggerGranSlope)
        dStaggerGran1Offset = Math.Abs(dStaggerGran1Offset)
        dStaggerGran2Offset = Math.Abs(dStaggerGran2Offset)
        dStaggerGran3Offset = Math.Abs(dStaggerGran3Offset)
        ' A layer with no depth cannot have a step of its own.
        If dGran1Depth.Equals(0.0#) Then dStaggerGran1Offset = 0.0#
        If dGran2Depth.Equals(0.0#) Then dStaggerGran2Offset = 0.0#
        If dGran3Depth.Equals(0.0#) Then dStaggerGran3Offset = 0.0#

        ' Stagger parameters are used from version 1.2 on
        If Val(sVersion) < 1.2 Then
            ' Versions above 1.11 but below 1.2 read the stagger inputs yet still draw without
            ' staggering.
            lStaggerMode = 0
        End If
        ' Mode 0 resets every stagger value to no step and a vertical edge. The stagger geometry
        ' below then collapses onto the unstaggered points.
        If lStaggerMode.Equals(0L) Then
            dStaggerGran1Offset = 0.0#
            dStaggerGran2Offset = 0.0#
            dStaggerGran3Offset = 0.0#
            dStaggerPaveSlope = 100000000.0#
            dStaggerGranSlope = 100000000.0#
        End If
        ' The entered Gran2 and Gran3 offsets are kept before targets can replace them, because
        ' the accumulated step distances below add them to the final step of the layer above.
        Dim dGran2OffsetInput As Double = dStaggerGran2Offset
        Dim dGran3OffsetInput As Double = dStaggerGran3Offset
        ' For example, "1.22" accumulates offsets and "1.21" does not.
        bAccumulateOffsets = Val(sVersion) > 1.21

        ' Define side indicator
        Dim iSide As Double = 1.0#
        ' The side indicator turns a width into a signed offset: +1 for side 0 and -1 for side 1.
        ' A 1.5 width on side 1 puts the pavement edge at -1.5 relative to the origin.
        If lSide = 1 Then
            iSide = -1.0#
        End If

        'Define slope direction indicator
        Dim dSlopeDir As Double = 1.0#
        ' Slope direction 1 negates the computed crossfalls, including superelevation values.
        ' Outside layout mode, however, the crossfall taken from an outside elevation target is
        ' set after the flip and is not negated.
        If iSlopeDirection.Equals(1L) Then
            dSlopeDir = -1.0#
        End If

        Dim objAlign As Alignment = Nothing
        Dim oAlignmentId As ObjectId
        Dim StartPoint As PointInMem = New PointInMem

        ' Fills the alignment id and the origin (station, offset, elevation). Every absolute
        ' position and target check below is measured from these.
        Utilities.GetAlignmentAndOrigin(corridorState, oAlignmentId, StartPoint)

        Dim RtSlope As Double
        Dim dDefaultSubgradeSlope As Double
        Dim dDepth As Double

        ' Starts from the constant default; both mode branches replace it before the geometry is
        ' built.
        dDefaultSubgradeSlope = SubgradeDefaultSlopeDefault
        ' Outside layout mode this total is replaced by the depth implied by a subgrade elevation
        ' target.
        dDepth = dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth

        ' Layout mode reads only parameter values: no targets, superelevation or surfaces are
        ' used.
        If corridorState.Mode = CorridorMode.Layout Then
            ' Nothing is drawn when both widths are zero or every layer depth is zero, and a
            ' warning says why.
            If dWidth = 0 And dGranShWidth = 0 Then
                Utilities.RecordWarning(corridorState,
                                            0,
                                            "Shoulder has no width",
                                            SASName)
                Exit Sub
            End If
            If dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth = 0 Then
                Utilities.RecordWarning(corridorState,
                                            0,
                                            "Shoulder materials have no depth",
                                            SASName)
                Exit Sub
            End If

            'Default to defined pvmt slope
            RtSlope = dDefaultSlope * dSlopeDir
            ' Subgrade superelevation option 0 keeps the subgrade parallel to the top. Any other
            ' option uses the subgrade slope input in layout mode, for example -0.03 with the
            ' defaults.
            If iSubgradeSuperelevation = 0 Then
                dDefaultSubgradeSlope = RtSlope
            Else
                dDefaultSubgradeSlope = dSubgrade * dSlopeDir
            End If

        Else
            'OVERRIDE SECTION
            ' Shoulder Width Target

            Try
                ' If no target is assigned, the lookup throws and the empty Catch keeps the Width
                ' parameter. A target that cannot be resolved at this station records a warning
                ' instead.
                Dim oTarget As WidthOffsetTarget = Nothing
                Dim dTestOffset As Double
                Dim dTestElev As Double
                Dim dTestWidth As Double
                oTarget = oParamsOffset.Value("Shoulder Width")
                If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, StartPoint.Station, oTarget, Utilities.GetSide(lSide), dTestOffset, dTestElev, dTestWidth) = True Then
                    ' A target on the wrong side of the origin stops the whole section with an
                    ' error. For example, on side 0 with origin offset 3.6, a target at 3.0 exits,
                    ' while one at 5.1 gives width 1.5.
                    If (dTestOffset > StartPoint.Offset And lSide = 1) Or (dTestOffset < StartPoint.Offset And lSide = 0) Then
                        Utilities.RecordError(corridorState,
                                                  Autodesk.Civil.Runtime.CorridorError.OffsetTargetOutOfRange,
                                                  "Shoulder width target",
                                                  SASName)
                        Exit Sub
                    ElseIf dTestOffset = StartPoint.Offset Then
                        dWidth = 0
                    Else
                        dWidth = Math.Abs(dTestOffset - StartPoint.Offset)
                    End If
                Else
                    Utilities.RecordWarning(corridorState,
                                            Autodesk.Civil.Runtime.CorridorError.ParameterIgnored,
                                            "Shoulder Width",
                                            SASName)
                End If
            Catch
            End Try

            ' Asphalt Limit
            Try
                Dim oTarget As WidthOffsetTarget = Nothing
                Dim dTestOffset As Double
                Dim dTestElev As Double
                Dim dTestWidth As Double
                ' Follows the same rules as the width target, measured from the origin. The result
                ' is clamped to the shoulder width, which may itself come from a target, so this
                ' block must stay after the width target.
                oTarget = oParamsOffset.Value("Asphalt Limit Width")
                If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, StartPoint.Station, oTarget, Utilities.GetSide(lSide), dTestOffset, dTestElev, dTestWidth) = True Then
                    If (dTestOffset > StartPoint.Offset And lSide = 1) Or (dTestOffset < StartPoint.Offset And lSide = 0) Then
                        Utilities.RecordError(corridorState,
                                                  Autodesk.Civil.Runtime.CorridorError.OffsetTargetOutOfRange,
                                                  "Asphalt Limit width target",
                                                  SASName)
                        Exit Sub
                    ElseIf dTestOffset = StartPoint.Offset Then
                        dPave2 = 0
                    Else
                        dPave2 = Math.Abs(dTestOffset - StartPoint.Offset)
                        If dPave2 > dWidth Then
                            dPave2 = dWidth
                        End If
                    End If
                Else
                    Utilities.RecordWarning(corridorState,
                                            Autodesk.Civil.Runtime.CorridorError.ParameterIgnored,
                                            "Asphalt Limit Width",
                                            SASName)
                End If
            Catch
            End Try

            ' gravel Limit
            Try
                Dim oTarget As WidthOffsetTarget = Nothing
                Dim dTestOffset As Double
                Dim dTestElev As Double
                Dim dTestWidth As Double
                ' The gravel strip starts at the pavement edge, so its target is measured from the
                ' origin plus the signed width. For example, origin 3.6, width 1.5, side 0 and a
                ' target at 6.1 give a gravel width of 1.0.
                Dim dTarget As Double = StartPoint.Offset + (iSide * dWidth)
                oTarget = oParamsOffset.Value("Gravel Width")
                If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, StartPoint.Station, oTarget, Utilities.GetSide(lSide), dTestOffset, dTestElev, dTestWidth) = True Then
                    If (dTestOffset > dTarget And lSide = 1) Or (dTestOffset < dTarget And lSide = 0) Then
                        Utilities.RecordError(corridorState,
                                                  Autodesk.Civil.Runtime.CorridorError.OffsetTargetOutOfRange,
                                                  "Gravel width target",
                                                  SASName)
                        Exit Sub
                    ElseIf dTestOffset = dTarget Then
                        dGranShWidth = 0
                    Else
                        dGranShWidth = Math.Abs(dTestOffset - dTarget)
                    End If
                Else
                    Utilities.RecordWarning(corridorState,
                                            Autodesk.Civil.Runtime.CorridorError.ParameterIgnored,
                                            "Gravel Width",
                                            SASName)
                End If
            Catch
            End Try

            ' Targets may have driven both widths to zero; unlike layout mode, this branch records
            ' no warning.
            If dWidth = 0 And dGranShWidth = 0 Then
                Exit Sub
            End If

            If dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth = 0 Then
                Utilities.RecordWarning(corridorState,
                                            0,
                                            "Shoulder materials have no depth",
                                            SASName)
                Exit Sub
            End If

            ''''''''''
            'Slope
            If iUseSuperelevation = 0 Then
                RtSlope = dDefaultSlope
            Else
                'Set slope to match superelevation
                RtSlope = dDefaultSlope
                ' The default slope is kept if the alignment cannot be opened or the lookup
                ' throws, because the empty Catch swallows the failure. An option outside 1 to 8
                ' matches no case and also keeps it.
                Try
                    objAlign = CType(tran.GetObject(oAlignmentId, OpenMode.ForRead, False), Alignment)
                    'Slope to be same as adjacent surface crossfall
                    Select Case iUseSuperelevation
                        Case 1
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.LeftInLane,
                            True)
                        Case 2
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.RightOutLane,
                            True)
                        Case 3
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.RightOutShoulder,
                            True)
                        Case 4
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.LeftInShoulder,
                            True)
                        Case 5
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.LeftOutLane,
                            True)
                        Case 6
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.RightInLane,
                            True)
                        Case 7
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.RightInShoulder,
                            True)
                        Case 8
                            RtSlope = objAlign.GetCrossSlopeAtStation(
                            StartPoint.Station,
                            Autodesk.Civil.SuperelevationCrossSegmentType.LeftOutShoulder,
                            True)
                    End Select
                Catch
                End Try

            End If
            ' subgrade crossfall from the subgrade superelevation option
            Dim subgradeSuper As BCCommon.bcSubgradeSuperType
            subgradeSuper = iSubgradeSuperelevation
            ' objAlign is still Nothing here unless a superelevation option opened it above.
            ' GetSubgradeSuper receives both the shoulder slope and the subgrade input to decide
            ' the subgrade crossfall.
            Dim dSubgradeSlope As Double = BCCommon.GetSubgradeSuper(subgradeSuper, iSubgradeUseSuperelevation, RtSlope, dSubgrade, dDefaultSlope, objAlign, StartPoint.Station, corridorState, tran, SASName)
            'convert the value returned ByRef back to a number to pass back in
            iSubgradeSuperelevation = subgradeSuper
            dDefaultSubgradeSlope = dSubgradeSlope
            'Change sign
            RtSlope = RtSlope * dSlopeDir
            ' The flip comes after the superelevation and subgrade lookups, so it reverses their
            ' signs as well.
            dDefaultSubgradeSlope = dDefaultSubgradeSlope * dSlopeDir

            ''''''''''
            'Shoulder outside elevation
            Try
                ' An outside elevation target replaces the crossfall with rise over run across the
                ' paved width. For example, origin elevation 100.00, target 99.94 and width 3.0
                ' give -0.02, and the subgrade is set parallel to it. A throwing name lookup is
                ' ignored by the outer Catch, and a failed elevation lookup is reported by the
                ' inner one.
                Dim oTarget As SlopeElevationTarget = Nothing
                Dim dShElev As Double
                oTarget = oParamsElev.Value("Shoulder Outside Elevation")
                Try
                    dShElev = oTarget.GetElevation(oAlignmentId, _
                                                    StartPoint.Station, _
                                                    Utilities.GetSide(lSide))
                    ' A zero width would divide by zero, so it is reported and the slope is left
                    ' unchanged.
                    If dWidth > 0 Then
                        If Math.Abs((dShElev - StartPoint.Elevation) / dWidth) > 1.0 Then
                            Utilities.RecordWarning(corridorState, _
                                                    Autodesk.Civil.Runtime.CorridorError.ElevationTargetNoSolution, _
                                                    "Shoulder width combined with target elevation - resulting crossfall is greater than 100%", _
                                                    SASName)
                        Else
                            RtSlope = (dShElev - StartPoint.Elevation) / dWidth
                            dDefaultSubgradeSlope = RtSlope
                        End If
                    Else
                        Utilities.RecordWarning(corridorState, _
                                                Autodesk.Civil.Runtime.CorridorError.ValueShouldNotBeLessThanOrEqualToZero, _
                                                "Shoulder width - cannot calculate a valid slope to vertical target if shoulder width is zero", _
                                                SASName)
                    End If
                Catch
                    Utilities.RecordWarning(corridorState, _
                                            Autodesk.Civil.Runtime.CorridorError.ParameterIgnored, _
                                            "Shoulder Outside Elevation", _
                                            SASName)
                End Try
            Catch
            End Try

            ''''''''''
            'Subgrade inside elevation
            Try
                ' A subgrade inside elevation target sets the total depth at the origin, and the
                ' lowest layer with depth takes up the difference. With depths 0.10, 0, 0.15, 0.15
                ' and 0.30 and a target 0.80 below the origin, Gran3 becomes 0.80 - 0.40 = 0.40.
                ' If the layers above already exceed that depth, the depths stay unchanged and a
                ' warning is recorded.
                Dim oTarget As SlopeElevationTarget = Nothing
                Dim dSGElev As Double
                oTarget = oParamsElev.Value("Subgrade Inside Elevation")
                Try
                    dSGElev = oTarget.GetElevation(oAlignmentId, _
                                                    StartPoint.Station, _
                                                    Utilities.GetSide(lSide))
                    dDepth = StartPoint.Elevation - dSGElev
                    If dGran3Depth > 0 Then
                        If dDepth - (dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth) >= 0 Then
                            dGran3Depth = dDepth - (dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth)
                        Else
                            Utilities.RecordWarning(corridorState, _
                            Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange, _
                            "Depth above subgrade - inside elevation target should be adjusted", _
                            SASName)
                        End If
                    ElseIf dGran2Depth > 0 Then
                        If dDepth - (dPave1Depth + dPave2Depth + dGran1Depth) >= 0 Then
                            dGran2Depth = dDepth - (dPave1Depth + dPave2Depth + dGran1Depth)
                        Else
                            Utilities.RecordWarning(corridorState, _
                            Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange, _
                            "Depth above subgrade - inside elevation target should be adjusted", _
                            SASName)
                        End If
                    ElseIf dGran1Depth > 0 Then
                        If dDepth - (dPave1Depth + dPave2Depth) >= 0 Then
                            dGran1Depth = dDepth - (dPave1Depth + dPave2Depth)
                        Else
                            Utilities.RecordWarning(corridorState, _
                            Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange, _
                            "Depth above subgrade - inside elevation target should be adjusted", _
                            SASName)
                        End If
                    ElseIf dPave2Depth > 0 Then
                        If dDepth - (dPave1Depth) >= 0 Then
                            dPave2Depth = dDepth - (dPave1Depth)
                        Else
                            Utilities.RecordWarning(corridorState, _
                            Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange, _
                            "Depth above subgrade - inside elevation target should be adjusted", _
                            SASName)
                        End If
                    Else
                        ' With only the first material present, it takes the whole depth.
                        If dDepth >= 0 Then
                            dPave1Depth = dDepth
                        Else
                            Utilities.RecordWarning(corridorState, _
                            Autodesk.Civil.Runtime.CorridorError.ParameterOutOfRange, _
                            "Depth above subgrade - inside elevation target should be adjusted", _
                            SASName)
                        End If
                    End If

                Catch
                    Utilities.RecordWarning(corridorState, _
                                            Autodesk.Civil.Runtime.CorridorError.ParameterIgnored, _
                                            "Subgrade Inside Elevation", _
                                            SASName)
                End Try
            Catch
            End Try


            ' Stagger mode 1 lets offset targets named "Gran1 Offset" to "Gran3 Offset" replace
            ' the step offsets of each granular layer.
            If lStaggerMode = 1 Then
                'OVERRIDE SECTION
                'Set "Gran#" offsets if any targets exist
                For i As Integer = 1 To 3
                    Dim oTarget As WidthOffsetTarget = Nothing
                    ' check if variable gran# width exists in earlier versions
                    Dim bGranWidth As Boolean = False
                    ' The quoted parts of the format string are literal text, so i = 2 produces
                    ' "Gran2 Offset". If that target is not assigned, the lookup throws and the
                    ' layer keeps its entered offset.
                    Try
                        oTarget = oParamsOffset.Value(i.ToString("'Gran'0' Offset'"))
                        bGranWidth = True
                    Catch
                    End Try
                    If bGranWidth Then
                        Dim dTestOffset As Double
                        Dim dTestElev As Double
                        Dim dTestWidth As Double
                        If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, StartPoint.Station, oTarget, Utilities.GetSide(lSide), dTestOffset, dTestElev, dTestWidth) = True Then
                            ' Inside this block the mode is 1, so the step is the distance outward
                            ' from the origin. For example, origin 3.6 and a target at 5.1 on side
                            ' 0 give 1.5; on side 1 a target at 2.1 gives the same 1.5.
                            If lStaggerMode = 1 Then
                                dTestOffset = iSide * (dTestOffset - StartPoint.Offset)
                            Else
                                dTestOffset = iSide * (iSide * (dWidth + dGranShWidth) - (dTestOffset - StartPoint.Offset))
                            End If
                            Select Case i
                                Case 1
                                    ' A target is ignored for a layer with no depth, and a target
                                    ' lying inside the origin gives a negative distance that is
                                    ' clamped to zero.
                                    If dGran1Depth > 0.0 Then dStaggerGran1Offset = dTestOffset
                                    If dStaggerGran1Offset < 0.0 Then
                                        dStaggerGran1Offset = 0.0
                                    End If
                                Case 2
                                    If dGran2Depth > 0.0 Then
                                        dStaggerGran2Offset = dTestOffset
                                        bHasGran2Point = True
                                    End If
                                    If dStaggerGran2Offset < 0.0 Then
                                        dStaggerGran2Offset = 0.0
                                    End If
                                Case 3
                                    If dGran3Depth > 0.0 Then
                                        dStaggerGran3Offset = dTestOffset
                                        bHasGran3Point = True
                                    End If
                                    If dStaggerGran3Offset < 0.0 Then dStaggerGran3Offset = 0.0
                            End Select
                        Else
                            Utilities.RecordWarning(corridorState,
                                                    Autodesk.Civil.Runtime.CorridorError.ParameterIgnored,
                                                    i.ToString("'Gran'0' Offset'"),
                                                    SASName)
                        End If
                    End If
                Next
            End If 'Set Gran# offset targets
        End If

        '************************************************
        ' Define shoulder type
        '************************************************
        Dim iPavePosition As Integer
        ' Sets the layout type that every later step depends on. With both materials: 1 when the
        ' paved width is zero; otherwise 2 (no second-material width), 3 (partial width) or 4
        ' (full width), plus 3 when there is no gravel strip (giving 5 to 7). First material only:
        ' 8 (zero width), 9 (with gravel) or 10 (without). Second material only: 11 (zero width),
        ' 12 (with gravel) or 13 (without). No pavement depth: 0. For example, depths 0.10 and
        ' 0.05, width 1.5, Pave2 0.6 and gravel 0.5 give type 3.
        iPavePosition = 0
        If dPave1Depth > 0 And dPave2Depth > 0 Then
            If dWidth = 0 Then
                iPavePosition = 1
            Else
                iPavePosition = If(dPave2 = 0, 2, If(dPave2 < dWidth, 3, 4)) + If(dGranShWidth > 0, 0, 3)
            End If
        ElseIf dPave1Depth > 0 Then
            iPavePosition = If(dWidth = 0, 8, If(dGranShWidth > 0, 9, 10))
        ElseIf dPave2Depth > 0 Then
            iPavePosition = If(dPave2 = 0, 11, If(dGranShWidth = 0, 13, 12))
        Else
            iPavePosition = 0
        End If

        '***********************************************************************************
        ' Layer break points, offsets and elevations relative to the origin
        '***********************************************************************************
        Dim dStagOff(18) As Double
        ' dStagOff and dStagEl hold points 1 to 18 relative to the origin, with offsets signed by
        ' side. dStagOff2 and dStagEl2 hold the staggered positions of the point pairs 1 to 12,
        ' and use index 0 as a scratch end point for the stagger edge lines.
        Dim dStagEl(18) As Double
        ' The vertical drop at the outer edge from the last line with depth beneath it to the
        ' bottom of the structure, reported as the Last Depth output.
        Dim dLastDepth As Double = 0
        Dim dStagOff2(12) As Double
        Dim dStagEl2(12) As Double
        Dim dDepthBelow As Double
        Dim dLayerDepth As Double
        Dim dLayerSlope As Double
        Dim dOut As Double
        Dim dPrevSlope As Double

        ' Point 1 is the origin, and point 2 is the outer pavement top edge, one paved width out
        ' along the crossfall.
        dStagOff(1) = 0
        dStagEl(1) = 0

        dStagOff(2) = dStagOff(1) + iSide * dWidth
        dStagEl(2) = dStagEl(1) + dWidth * RtSlope
        ' Each pass handles one bottom line, from the top down: pt 3 is below the first material,
        ' 5 below the second, 7 below Gran1, 9 below Gran2 and 11 below Gran3. The inner point pt
        ' sits one layer depth under pt-2. The outer point pt+1 lies one run outward at the line's
        ' slope, where the run is the second-material width for pt 3 and the full width plus
        ' gravel otherwise.
        pt = 3
        dPrevSlope = RtSlope
        ' Worked example with the layout defaults on side 0: width 1.5, gravel 0.5, Pave2 width
        ' forced to 0, depths 0.10, 0, 0.15, 0.15 and 0.30, crossfall -0.02, subgrade -0.03. Point
        ' 2 is (1.5, -0.03), points 3 and 4 are both (0, -0.10), 5 is (0, -0.10) and 6 is (2.0,
        ' -0.14). Points 7/8 lie at -0.25/-0.29, 9/10 at -0.40/-0.44, and 11/12 at -0.70/-0.76.
        ' Last Depth is -0.44 - (-0.76) = 0.32.
        Do
            Select Case pt
                Case 9
                    dLayerDepth = dGran2Depth
                Case 7
                    dLayerDepth = dGran1Depth
                Case 5
                    dLayerDepth = dPave2Depth
                Case 3
                    dLayerDepth = dPave1Depth
                Case Else
                    dLayerDepth = dGran3Depth
            End Select
            ' The total depth of the layers under this line. When it is zero the line is the
            ' subgrade and takes the subgrade slope; otherwise it follows the top crossfall.
            dDepthBelow = If(pt <= 3, dPave2Depth, 0.0#) + If(pt <= 5, dGran1Depth, 0.0#) + If(pt <= 7, dGran2Depth, 0.0#) + If(pt <= 9, dGran3Depth, 0.0#)
            dLayerSlope = If(dDepthBelow = 0, dDefaultSubgradeSlope, RtSlope)
            If pt = 3 Then
                dOut = dPave2
            Else
                dOut = dWidth + dGranShWidth
            End If

            dStagOff(pt) = dStagOff(pt - 2)
            dStagOff(pt + 1) = dStagOff(pt) + iSide * dOut

            dStagEl(pt) = dStagEl(pt - 2) - dLayerDepth
            dStagEl(pt + 1) = dStagEl(pt) + dOut * dLayerSlope
            ' The first line with nothing beneath it records the drop from the previous outer
            ' point; after that, dLastDepth is no longer zero and is kept.
            If dDepthBelow + dLastDepth = 0 Then
                dLastDepth = dStagEl(pt - 1) - dStagEl(pt + 1)
            End If
            pt = pt + 2
            dPrevSlope = dLayerSlope
        Loop Until pt.Equals(13)

        dDepthBelow = dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth
        dLayerSlope = If(dDepthBelow = 0, dDefaultSubgradeSlope, RtSlope)
        ' Point 13 is the bottom of the first material directly under the pavement edge. In the
        ' example above it is at (1.5, -0.10 + 1.5 × -0.02 = -0.13).
        dStagOff(13) = dStagOff(2)
        dStagEl(13) = dStagEl(1) - dPave1Depth + dWidth * dLayerSlope

        dDepthBelow = dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth
        dLayerSlope = If(dDepthBelow = 0, dDefaultSubgradeSlope, RtSlope)

        ' Asph limit point elevation default does not account for possibility of variable
        '   depths of multiple points.
        Select Case iPavePosition
            ' Point 14 marks where the second material ends. It sits on the outer top edge (point
            ' 6) for types with no separate limit, on point 13 for types 5 to 7, and on point 4
            ' for the second-material-only types. Types 2 and 3 are handled by the intersection
            ' below.
            Case 0, 1, 4, 8, 9, 10
                dStagOff(14) = dStagOff(6)
                dStagEl(14) = dStagEl(6)
            Case 5, 6, 7
                dStagOff(14) = dStagOff(13)
                dStagEl(14) = dStagEl(13)
            Case 11, 12, 13
                dStagOff(14) = dStagOff(4)
                dStagEl(14) = dStagEl(4)
        End Select

        ' For types 2 and 3, point 14 is where the bottom of the first material, extended outward
        ' from point 13 at dLayerSlope, meets the line from the pavement edge (point 2) to the
        ' outer top edge (point 6).
        If iPavePosition = 2 Or iPavePosition = 3 Then
            BCCommon.Intersect(dStagOff(2), _
                            dStagEl(2), _
                            dStagOff(6), _
                            dStagEl(6), _
                            dStagOff(13), _
                            dStagEl(13), _
                              dStagOff(13) + iSide * 100.0#, _
                              dStagEl(13) + 100.0# * dLayerSlope, _
                              dStagOff(14), _
                              dStagEl(14), _
                              BCCommon.ExtensionType.kBoth)
        End If

        dDepthBelow = dGran1Depth + dGran2Depth + dGran3Depth
        dLayerSlope = If(dDepthBelow = 0, dDefaultSubgradeSlope, RtSlope)
        ' Point 15 lies on the line through points 5 and 6, directly under point 4. It is found by
        ' intersecting that line with a vertical line through point 4.
        BCCommon.Intersect(dStagOff(5), dStagEl(5), dStagOff(6), dStagEl(6), _
            dStagOff(4), dStagEl(4) + 10.0, dStagOff(4), dStagEl(4) - 10.0, dStagOff(15), dStagEl(15), BCCommon.ExtensionType.kBoth)
        '  Fix limit points for the shoulder type
        Select Case iPavePosition
            ' Points a type does not have are moved onto a point that it does have. Links between
            ' them then have zero length, and AddCorridorPoint hides the repeats. With no
            ' pavement, points 2, 4, 13 and 15 all move to point 6; with zero paved width, points
            ' 3, 4 and 13 move to point 5.
            Case 0
                dStagOff(2) = dStagOff(6)
                dStagEl(2) = dStagEl(6)
                dStagOff(4) = dStagOff(6)
                dStagEl(4) = dStagEl(6)
                dStagOff(13) = dStagOff(6)
                dStagEl(13) = dStagEl(6)
                dStagOff(15) = dStagOff(6)
                dStagEl(15) = dStagEl(6)
            Case 1
                dStagOff(3) = dStagOff(5)
                dStagEl(3) = dStagEl(5)
                dStagOff(4) = dStagOff(5)
                dStagEl(4) = dStagEl(5)
                dStagOff(13) = dStagOff(5)
                dStagEl(13) = dStagEl(5)
            ' With only the first material, points 4 and 15 move to point 13. With only the second
            ' material, points 2 and 13 move to point 4.
            Case 8, 9, 10
                dStagOff(4) = dStagOff(13)
                dStagEl(4) = dStagEl(13)
                dStagOff(15) = dStagOff(13)
                dStagEl(15) = dStagEl(13)
            Case 11, 12, 13
                dStagOff(2) = dStagOff(4)
                dStagEl(2) = dStagEl(4)
                dStagOff(13) = dStagOff(4)
                dStagEl(13) = dStagEl(4)
        End Select

        Dim dTp6 As Double
        Dim dTp8 As Double
        Dim dTp10 As Double
        Dim dTp12 As Double
        Dim bHasTp6 As Boolean
        Dim bHasTp8 As Boolean
        Dim bHasTp10 As Boolean
        Dim bHasTp12 As Boolean

        ' In design mode, a surface assigned to Gravel Offset Surface can set the step offsets. A
        ' search starts from the outer point of each granular layer's top, and the hit's distance
        ' from the origin, signed by side, becomes that layer's step. Hits at zero or inside the
        ' origin are not used.
        If corridorState.Mode = CorridorMode.Design Then
            Dim SfcSlope As ObjectId = ObjectId.Null
            Dim dSlope As Double
            Dim oPoint As IPoint
            Dim oPointInMem As PointInMem
            Dim iOK As Integer

            Try
                SfcSlope = oParamsSurface.Value("Gravel Offset Surface")
            Catch
                SfcSlope = ObjectId.Null
            End Try

            If SfcSlope <> ObjectId.Null Then
                iOK = 0
                oPointInMem = New PointInMem()
                oPointInMem.Station = StartPoint.Station
                dSlope = (dStagEl(5) - dStagEl(6)) / (dStagOff(5) - dStagOff(6))
                oPointInMem.Offset = StartPoint.Offset + dStagOff(6)
                oPointInMem.Elevation = StartPoint.Elevation + dStagEl(6)

                ''''''''''
                'TP6
                Try
                    oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                            oAlignmentId, _
                                                            oPointInMem, _
                                                            lSide = 1, _
                                                            -dSlope)
                    If oPoint IsNot Nothing Then
                        ' The hit's distance is measured outward from the origin; only a positive
                        ' distance counts as a hit.
                        dTp6 = iSide * (oPoint.Offset - StartPoint.Offset)
                        bHasTp6 = dTp6 > 0
                    End If
                Catch
                End Try

                ''''''''''
                'TP8
                oPointInMem.Offset = StartPoint.Offset + dStagOff(8)
                oPointInMem.Elevation = StartPoint.Elevation + dStagEl(8)
                Try
                    oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                            oAlignmentId, _
                                                            oPointInMem, _
                                                            lSide = 1, _
                                                            -dSlope)
                    If oPoint IsNot Nothing Then
                        dTp8 = iSide * (oPoint.Offset - StartPoint.Offset)
                        bHasTp8 = dTp8 > 0
                    End If
                Catch
                End Try

                ' If point 8 gives no hit but point 6 did, a second search with the other side
                ' flag and the opposite slope sign is tried. A hit there sets iOK, so TP10 and
                ' TP12 copy this value.
                If bHasTp8 = True Then
                ElseIf bHasTp6 = True Then
                    Try
                        oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                                oAlignmentId, _
                                                                oPointInMem, _
                                                                lSide = 0, _
                                                                dSlope)
                        If oPoint IsNot Nothing Then
                            ' Points 8, 10 and 12 still share one offset at this stage, so this is
                            ' the full width less 0.01. For example, width 1.5 plus gravel 0.5
                            ' gives 1.99.
                            dTp8 = iSide * dStagOff(8) - 0.01
                            bHasTp8 = True
                            iOK = 1
                        End If
                    Catch
                    End Try
                End If

                ''''''''''
                'TP10
                oPointInMem.Offset = StartPoint.Offset + dStagOff(10)
                oPointInMem.Elevation = StartPoint.Elevation + dStagEl(10)
                Try
                    oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                            oAlignmentId, _
                                                            oPointInMem, _
                                                            lSide = 1, _
                                                            -dSlope)
                    If oPoint IsNot Nothing Then
                        dTp10 = iSide * (oPoint.Offset - StartPoint.Offset)
                        bHasTp10 = dTp10 > 0
                    End If
                Catch
                End Try

                ' TP10 uses its own hit first. Failing that, it copies TP8 when the fallback above
                ' fired, or otherwise retries with the reversed search when TP8 exists.
                If bHasTp10 = True Then
                ElseIf iOK = 1 Then
                    dTp10 = dTp8
                    bHasTp10 = True
                ElseIf bHasTp8 = True Then
                    Try
                        oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                                oAlignmentId, _
                                                                oPointInMem, _
                                                                lSide = 0, _
                                                                dSlope)
                        If oPoint IsNot Nothing Then
                            dTp10 = iSide * dStagOff(8) - 0.01
                            bHasTp10 = True
                            iOK = 1
                        End If
                    Catch
                    End Try
                End If

                ''''''''''
                'TP12
                oPointInMem.Offset = StartPoint.Offset + dStagOff(12)
                oPointInMem.Elevation = StartPoint.Elevation + dStagEl(12)
                dSlope = (dStagEl(11) - dStagEl(12)) / (dStagOff(11) - dStagOff(12))
                Try
                    oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                            oAlignmentId, _
                                                            oPointInMem, _
                                                            lSide = 1, _
                                                            -dSlope)
                    If oPoint IsNot Nothing Then
                        dTp12 = iSide * (oPoint.Offset - StartPoint.Offset)
                        bHasTp12 = dTp12 > 0
                    End If
                Catch
                End Try

                ' TP12 follows the same order of choices as TP10, copying TP10 when iOK is set.
                If bHasTp12 = True Then
                ElseIf iOK = 1 Then
                    dTp12 = dTp10
                    bHasTp12 = True
                ElseIf bHasTp10 = True Then
                    Try
                        oPoint = corridorState.IntersectSurface(SfcSlope, _
                                                                oAlignmentId, _
                                                                oPointInMem, _
                                                                lSide = 0, _
                                                                dSlope)
                        If oPoint IsNot Nothing Then
                            dTp12 = iSide * dStagOff(8) - 0.01
                            bHasTp12 = True
                            iOK = 1
                        End If
                    Catch
                    End Try
                End If

            End If      ' SfcSlope#NULL
        End If        ' Corridor State = Design

        '' revert the use of grading parameter if resulting gravel widths are zero.
        If dStaggerGran1Offset = 0.0# And dStaggerGran2Offset = 0.0# And dStaggerGran3Offset = 0.0# And dStaggerPaveSlope = 100000000.0# And dStaggerGranSlope = 100000000.0# Then
            Dim bHasTp As Boolean
            bHasTp = bHasTp6 Or bHasTp8 Or bHasTp10 Or bHasTp12
            If bHasTp.Equals(False) Then
                lStaggerMode = 0
            End If
        End If

        ''' no grading then make all offsets zero and slopes large
        For iStag As Integer = 1 To 11 Step 2
            dStagOff2(iStag) = dStagOff(iStag)
            dStagOff2(iStag + 1) = dStagOff(iStag)
            dStagEl2(iStag) = dStagEl(iStag)
            dStagEl2(iStag + 1) = dStagEl(iStag)
        Next
        ' These hold the step distances from the origin for Gran1 to Gran3, later replaced by
        ' surface hits or accumulated values. They also decide below whether points 3, 5, 7 and 9
        ' are shown.
        Dim dOut1 As Double
        Dim dOut2 As Double
        Dim dOut3 As Double
        Dim dOut4 As Double
        dOut1 = dStaggerGran1Offset
        dOut2 = dStaggerGran2Offset
        dOut3 = dStaggerGran3Offset
        dOut4 = 0

        If lStaggerMode = 1 Then
            dStagOff2(0) = dStagOff(1) + If(dStaggerPaveSlope < 100000000.0#, iSide * (100.0# / dStaggerPaveSlope), 0.0#)
            dStagEl2(0) = dStagEl(1) - 100.0#
            BCCommon.Intersect(dStagOff(1), dStagEl(1), dStagOff2(0), dStagEl2(0), dStagOff(3), _
                            dStagEl(3), dStagOff(14), dStagEl(14), dStagOff2(3), dStagEl2(3), BCCommon.ExtensionType.kBoth)
            BCCommon.Intersect(dStagOff(1), dStagEl(1), dStagOff2(0), dStagEl2(0), dStagOff(5), _
                            dStagEl(5), dStagOff(6), dStagEl(6), dStagOff2(5), dStagEl2(5), BCCommon.ExtensionType.kBoth)
            ' The granular edge line starts from staggered point 5, so the inner points 7, 9 and
            ' 11 continue below the pavement edge at GranEdgeSlope.
            dStagOff2(0) = dStagOff2(5) + If(dStaggerGranSlope < 100000000.0#, iSide * (100.0# / dStaggerGranSlope), 0.0#)
            dStagEl2(0) = dStagEl2(5) - 100.0#

            BCCommon.Intersect(dStagOff2(5), dStagEl2(5), dStagOff2(0), dStagEl2(0), _
                           dStagOff(7), dStagEl(7), dStagOff(8), dStagEl(8), dStagOff2(7), dStagEl2(7), _
                            BCCommon.ExtensionType.kBoth)
            BCCommon.Intersect(dStagOff2(5), dStagEl2(5), dStagOff2(0), dStagEl2(0), _
                           dStagOff(9), dStagEl(9), dStagOff(10), dStagEl(10), dStagOff2(9), dStagEl2(9), _
                            BCCommon.ExtensionType.kBoth)
            BCCommon.Intersect(dStagOff2(5), dStagEl2(5), dStagOff2(0), dStagEl2(0), _
                           dStagOff(11), dStagEl(11), dStagOff(12), dStagEl(12), dStagOff2(11), dStagEl2(11), _
                           BCCommon.ExtensionType.kBoth)
            If (bHasTp6.Equals(False) And dOut1 > iSide * dStagOff2(5)) OrElse (bHasTp6 And dTp6 > iSide * dStagOff2(5)) Then
                If bHasTp6 Then
                    dOut1 = dTp6
                End If

                BCCommon.Intersect(dOut1 * iSide, dStagEl(1), dOut1 * iSide, dStagEl2(0), _
                                   dStagOff(5), dStagEl(5), dStagOff(6), dStagEl(6), dStagOff2(6), dStagEl2(6), BCCommon.ExtensionType.kBoth)

                dStagOff2(0) = dStagOff2(6) + If(dStaggerGranSlope < 100000000.0#, iSide * (100.0# / dStaggerGranSlope), 0.0#)
                dStagEl2(0) = dStagEl2(6) - 100.0#
                BCCommon.Intersect(dStagOff2(6), dStagEl2(6), dStagOff2(0), dStagEl2(0), _
                              dStagOff(7), dStagEl(7), dStagOff(8), dStagEl(8), dStagOff2(7), dStagEl2(7), _
                               BCCommon.ExtensionType.kBoth)
                BCCommon.Intersect(dStagOff2(6), dStagEl2(6), dStagOff2(0), dStagEl2(0), _
                              dStagOff(9), dStagEl(9), dStagOff(10), dStagEl(10), dStagOff2(9), dStagEl2(9), _
                               BCCommon.ExtensionType.kBoth)
                BCCommon.Intersect(dStagOff2(6), dStagEl2(6), dStagOff2(0), dStagEl2(0), _
                              dStagOff(11), dStagEl(11), dStagOff(12), dStagEl(12), dStagOff2(11), dStagEl2(11), _
                               BCCommon.ExtensionType.kBoth)

            Else
                dStagOff2(6) = dStagOff2(5)
                dStagEl2(6) = dStagEl2(5)
            End If
            ' Gran2's step is its surface hit or its entered offset. Versions above 1.21 add the
            ' Gran1 step, so Gran1 0.3 and Gran2 0.2 give 0.5 from the origin, while older
            ' versions give 0.2. A surface hit also moves the inner point 7 onto the step.
            If (bHasTp8.Equals(False) And If(bAccumulateOffsets, dOut1, 0.0#) + dGran2OffsetInput > iSide * dStagOff2(7)) OrElse (bHasTp8 And dTp8 > iSide * dStagOff2(7)) Then
                dOut2 = If(bHasTp8, dTp8, If(bAccumulateOffsets, dOut1, 0.0#) + dGran2OffsetInput)

                BCCommon.Intersect(dOut2 * iSide, dStagEl(1), dOut2 * iSide, dStagEl2(0), _
                                   dStagOff(7), dStagEl(7), dStagOff(8), dStagEl(8), dStagOff2(8), dStagEl2(8), BCCommon.ExtensionType.kBoth)
                If bHasTp8 Then
                    dStagOff2(7) = dStagOff2(8)
                    dStagEl2(7) = dStagEl2(8)
                End If
                dStagOff2(0) = dStagOff2(8) + If(dStaggerGranSlope < 100000000.0#, iSide * (100.0# / dStaggerGranSlope), 0.0#)
                dStagEl2(0) = dStagEl2(8) - 100.0#
                BCCommon.Intersect(dStagOff2(8), dStagEl2(8), dStagOff2(0), dStagEl2(0), _
                              dStagOff(9), dStagEl(9), dStagOff(10), dStagEl(10), dStagOff2(9), dStagEl2(9), _
                               BCCommon.ExtensionType.kBoth)
                BCCommon.Intersect(dStagOff2(8), dStagEl2(8), dStagOff2(0), dStagEl2(0), _
                              dStagOff(11), dStagEl(11), dStagOff(12), dStagEl(12), dStagOff2(11), dStagEl2(11), _
                               BCCommon.ExtensionType.kBoth)

            Else
                dStagOff2(8) = dStagOff2(7)
                dStagEl2(8) = dStagEl2(7)
            End If
            ' Gran3 accumulates from the Gran2 step when Gran2 has depth, and from the Gran1 step
            ' otherwise.
            If (bHasTp10.Equals(False) And If(bAccumulateOffsets, If(dGran2Depth > 0, dOut2, dOut1), 0.0#) + dGran3OffsetInput > iSide * dStagOff2(9)) OrElse (bHasTp10 And dTp10 > iSide * dStagOff2(9)) Then
                dOut3 = If(bHasTp10, dTp10, If(bAccumulateOffsets, If(dGran2Depth > 0, dOut2, dOut1), 0.0#) + dGran3OffsetInput)

                BCCommon.Intersect(dOut3 * iSide, dStagEl(1), dOut3 * iSide, dStagEl2(0), _
                                   dStagOff(9), dStagEl(9), dStagOff(10), dStagEl(10), dStagOff2(10), dStagEl2(10), BCCommon.ExtensionType.kBoth)
                If bHasTp10 Then
                    dStagOff2(9) = dStagOff2(10)
                    dStagEl2(9) = dStagEl2(10)
                End If
                dStagOff2(0) = dStagOff2(10) + If(dStaggerGranSlope < 100000000.0#, iSide * (100.0# / dStaggerGranSlope), 0.0#)
                dStagEl2(0) = dStagEl2(10) - 100.0#
                BCCommon.Intersect(dStagOff2(10), dStagEl2(10), dStagOff2(0), dStagEl2(0), _
                                  dStagOff(11), dStagEl(11), dStagOff(12), dStagEl(12), dStagOff2(11), dStagEl2(11), BCCommon.ExtensionType.kBoth)
            Else
                dStagOff2(10) = dStagOff2(9)
                dStagEl2(10) = dStagEl2(9)
            End If
            ' A surface hit from the subgrade moves the bottom inner point 11 out to it, and 12
            ' follows so that the pair keeps zero length.
            If bHasTp12 And dTp12 > iSide * dStagOff2(11) Then
                BCCommon.Intersect(dTp12 * iSide, dStagEl(1), dTp12 * iSide, dStagEl2(0), _
                                   dStagOff(11), dStagEl(11), dStagOff(12), dStagEl(12), dStagOff2(11), dStagEl2(11), BCCommon.ExtensionType.kBoth)
                dStagOff2(12) = dStagOff2(11)
                dStagEl2(12) = dStagEl2(11)

            End If

            ' Every staggered point must stay at least 0.001 inside the outer edge (point 6);
            ' otherwise staggering is dropped for the whole section with an info message. The
            ' comparison is reversed for side 1 because offsets there are negative.
            For ptTest As Integer = 1 To 11 Step 2
                If iSide < 0 Then
                    If dStagOff2(ptTest) < dStagOff(6) + 0.001 OrElse dStagOff2(ptTest + 1) < dStagOff(6) + 0.001 Then
                        Utilities.RecordInfo(corridorState,
                                                            0,
                                                            "Side offsets/slopes are disabled because they exceed overall width",
                                                            SASName)
                        lStaggerMode = 0
                        Exit For
                    End If
                Else
                    If dStagOff2(ptTest) > dStagOff(6) - 0.001 OrElse dStagOff2(ptTest + 1) > dStagOff(6) - 0.001 Then
                        Utilities.RecordInfo(corridorState,
                                                            0,
                                                            "Side offsets/slopes are disabled because they exceed overall width",
                                                            SASName)
                        lStaggerMode = 0
                        Exit For
                    End If
                End If
            Next
        End If
        ' Resave variables to those required as parameter sets
        oParamsDouble = corridorState.ParamsDouble
        ' Point 5 is at the origin offset and point 6 at the outer edge, so this width is the
        ' paved width plus gravel (2.0 in the layout example).
        ParamUpdate_Double(oParamsDouble, "Shoulder Width", Math.Abs(dStagOff(6) - dStagOff(5)), 100)
        ParamUpdate_Double(oParamsDouble, "Shoulder Crossfall", RtSlope, 101)    'Slope
        ParamUpdate_Double(oParamsDouble, "Last Depth", dLastDepth, 102)
        ParamUpdate_Double(oParamsDouble, "Subgrade Crossfall", dDefaultSubgradeSlope, 103)    'Slope
        ' These offsets are absolute: the origin offset plus the relative one. Clear Zone Start
        ' equals the origin offset because point 1 is at zero.
        ParamUpdate_Double(oParamsDouble, "Pavement Offset", StartPoint.Offset + dStagOff(2), 104)
        ParamUpdate_Double(oParamsDouble, "Shoulder Offset", StartPoint.Offset + dStagOff(6), 105)
        ParamUpdate_Double(oParamsDouble, "Clear Zone Start", StartPoint.Offset + dStagOff(1), 106)

        ' Fetched again on each draw because the helper methods add to whatever these fields hold.
        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links
        oCorridorShapes = corridorState.Shapes

        'Initialize points and lists
        TopSurface = BCCommon.bcSurfaceType.kNone
        ' Reset on each draw so that link ids are created again at every station instead of being
        ' treated as already added.
        For pt = 0 To NumShLinks
            LinksAdded(pt) = False
        Next pt
        ' Every point starts hidden (kNone) and unflagged at its unstaggered position; the blocks
        ' below then set what each layout type shows.
        For pt = 1 To NumShPoints
            SAPoints(pt).IsTop = False
            SAPoints(pt).IsDatum = False
            SAPoints(pt).Surface = BCCommon.bcSurfaceType.kNone
            SAPoints(pt).GranShA = False
            SAPoints(pt).GranShB = False
            SAPoints(pt).Elevation = dStagEl(pt)
            SAPoints(pt).Offset = dStagOff(pt)
        Next

        ' Staggering moves the inner points 3, 5, 7, 9 and 11 to their staggered places, and puts
        ' the step points 16, 17 and 18 at the outer ends of the Gran1, Gran2 and Gran3 pairs.
        If lStaggerMode <> 0 Then
            StaggerPoint(3, 3, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(5, 5, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(7, 7, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(9, 9, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(11, 11, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(16, 6, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(17, 8, SAPoints, dStagOff2, dStagEl2)
            StaggerPoint(NumShPoints, 10, SAPoints, dStagOff2, dStagEl2)

            ' In these types, points 4, 13 or 15 sit at the same place as an inner point before
            ' staggering, so they move with that point and stay merged.
            Select Case iPavePosition
                Case 1, 8
                    StaggerPoint(4, 3, SAPoints, dStagOff2, dStagEl2)
                    StaggerPoint(13, 3, SAPoints, dStagOff2, dStagEl2)
                    StaggerPoint(15, 5, SAPoints, dStagOff2, dStagEl2)
                Case 2, 5
                    StaggerPoint(4, 3, SAPoints, dStagOff2, dStagEl2)
                    StaggerPoint(15, 5, SAPoints, dStagOff2, dStagEl2)
                Case 11
                    StaggerPoint(15, 5, SAPoints, dStagOff2, dStagEl2)
            End Select
        End If

        Dim iSlope1 As BCCommon.bcSurfaceType
        Dim bHasPoint14 As Boolean
        ' The surface value of the uppermost granular layer with depth: 3, 4 or 5 in the order
        ' tested for Gran1, Gran2 and Gran3, or 0 when none has depth.
        iSlope1 = If(dGran1Depth > 0, 3, If(dGran2Depth > 0, 4, If(dGran3Depth > 0, 5, 0)))

        ' True for types 1 to 4, 8, 9, 11 and 12, because And binds tighter than Or here.
        bHasPoint14 = iPavePosition >= 1 And iPavePosition <= 4 Or iPavePosition = 8 Or iPavePosition = 9 Or iPavePosition >= 11 And iPavePosition <= 12

        ' Points 1 and 2 carry the top only where the first material exists (types 1 to 10). Point
        ' 2 is excluded for the zero-width types 1 and 8, and in those types point 1 also borders
        ' shoulder A.
        SAPoints(1).Surface = If(iPavePosition >= 1 And iPavePosition <= 10, 1, 0)
        SAPoints(1).IsTop = iPavePosition >= 1 And iPavePosition <= 10
        SAPoints(1).IsDatum = False
        SAPoints(1).GranShA = iPavePosition = 1 Or iPavePosition = 8
        SAPoints(1).GranShB = False

        SAPoints(2).Surface = If(iPavePosition >= 2 And iPavePosition <= 10 And iPavePosition <> 8, 1, 0)
        SAPoints(2).IsTop = iPavePosition >= 2 And iPavePosition <= 10 And iPavePosition <> 8
        SAPoints(2).IsDatum = False
        SAPoints(2).GranShA = (iPavePosition >= 2 And iPavePosition <= 4) Or iPavePosition = 9
        SAPoints(2).GranShB = False

        ' Points 3 and 4 are shown only where the second material has a visible bottom or edge.
        ' For the second-material-only types 11 to 13 they also form the top.
        SAPoints(3).Surface = If(iPavePosition = 3 Or iPavePosition = 4 Or iPavePosition = 6 Or iPavePosition = 7 Or iPavePosition = 12 Or iPavePosition = 13, 2, If(iPavePosition = 2 Or iPavePosition = 5, 8, 0))
        SAPoints(3).IsTop = iPavePosition >= 11
        SAPoints(3).IsDatum = False
        SAPoints(3).GranShA = iPavePosition = 11
        SAPoints(3).GranShB = iPavePosition = 1 Or iPavePosition = 2 Or iPavePosition = 5

        SAPoints(4).Surface = If(iPavePosition = 3 Or iPavePosition = 4 Or iPavePosition = 6 Or iPavePosition = 7 Or iPavePosition >= 12, 2, 0)
        SAPoints(4).IsTop = iPavePosition = 12 Or iPavePosition = 13
        SAPoints(4).IsDatum = False
        SAPoints(4).GranShA = iPavePosition = 12
        SAPoints(4).GranShB = iPavePosition = 3 Or iPavePosition = 4 Or iPavePosition = 6

        ' Points 5 to 12 lie on the layer lines. A pair is shown when its layer has depth and is
        ' on the top only when no material lies above it. It becomes a subgrade datum point when
        ' the layers beneath it add up to zero.
        SAPoints(5).Surface = If(dGran1Depth > 0, 3, 0)
        SAPoints(5).IsTop = SAPoints(5).Surface = BCCommon.bcSurfaceType.kGran1 And iPavePosition = 0
        SAPoints(5).IsDatum = dGran1Depth + dGran2Depth + dGran3Depth = 0
        SAPoints(5).GranShA = False
        SAPoints(5).GranShB = False
        If SAPoints(5).IsDatum Then
            SAPoints(5).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        SAPoints(6).Surface = If(dGran1Depth > 0, 3, 0)
        SAPoints(6).IsTop = SAPoints(5).IsTop Or bHasPoint14
        SAPoints(6).IsDatum = dGran1Depth + dGran2Depth + dGran3Depth = 0
        ' An outer top point borders shoulder A for types 8 and above, and shoulder B for types 1
        ' to 4.
        SAPoints(6).GranShA = SAPoints(6).IsTop And iPavePosition >= 8
        SAPoints(6).GranShB = SAPoints(6).IsTop And iPavePosition >= 1 And iPavePosition <= 4
        If SAPoints(6).IsDatum Then
            SAPoints(6).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        SAPoints(7).Surface = If(dGran2Depth > 0, 4, 0)
        SAPoints(7).IsTop = SAPoints(7).Surface = BCCommon.bcSurfaceType.kGran2 And iPavePosition = 0 And dGran1Depth = 0.0
        SAPoints(7).IsDatum = dGran2Depth + dGran3Depth = 0
        SAPoints(7).GranShA = False
        SAPoints(7).GranShB = False
        If SAPoints(7).IsDatum Then
            SAPoints(7).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        SAPoints(8).Surface = If(dGran2Depth > 0, 4, 0)
        SAPoints(8).IsTop = SAPoints(8).Surface = BCCommon.bcSurfaceType.kGran2 And (SAPoints(7).IsTop Or (dGran1Depth = 0.0 And bHasPoint14))
        SAPoints(8).IsDatum = dGran2Depth + dGran3Depth = 0
        SAPoints(8).GranShA = SAPoints(8).IsTop And iPavePosition >= 8
        SAPoints(8).GranShB = SAPoints(8).IsTop And iPavePosition >= 1 And iPavePosition <= 4
        If SAPoints(8).IsDatum Then
            SAPoints(8).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        SAPoints(9).Surface = If(dGran3Depth > 0, 5, 0)
        SAPoints(9).IsTop = SAPoints(9).Surface = BCCommon.bcSurfaceType.kGran3 And iPavePosition = 0 And dGran1Depth + dGran2Depth = 0.0
        SAPoints(9).IsDatum = dGran3Depth = 0
        SAPoints(9).GranShA = False
        SAPoints(9).GranShB = False
        If SAPoints(9).IsDatum Then
            SAPoints(9).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        SAPoints(10).Surface = If(dGran3Depth > 0, 5, 0)
        SAPoints(10).IsTop = SAPoints(10).Surface = BCCommon.bcSurfaceType.kGran3 And (SAPoints(9).IsTop Or (dGran1Depth + dGran2Depth = 0.0 And bHasPoint14))
        SAPoints(10).IsDatum = dGran3Depth = 0
        SAPoints(10).GranShA = SAPoints(10).IsTop And iPavePosition >= 8
        SAPoints(10).GranShB = SAPoints(10).IsTop And iPavePosition >= 1 And iPavePosition <= 4
        If SAPoints(10).IsDatum Then
            SAPoints(10).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        ' Points 11 and 12 are the bottom of Gran3 and are datum points whenever Gran3 has depth.
        SAPoints(11).Surface = If(dGran3Depth > 0, 6, 0)
        SAPoints(11).IsTop = False
        SAPoints(11).IsDatum = dGran3Depth > 0
        SAPoints(11).GranShA = False
        SAPoints(11).GranShB = False
        If SAPoints(11).IsDatum Then
            SAPoints(11).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        SAPoints(12).Surface = If(dGran3Depth > 0, 6, 0)
        SAPoints(12).IsTop = False
        SAPoints(12).IsDatum = dGran3Depth > 0
        SAPoints(12).GranShA = False
        SAPoints(12).GranShB = False
        If SAPoints(12).IsDatum Then
            SAPoints(12).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        ' Point 13 is shown for type 9 with the uppermost granular surface, and as part of
        ' shoulder B for types 2, 3, 5 and 6. For type 9 it becomes a datum point when there is no
        ' granular depth.
        SAPoints(13).Surface = If(iPavePosition = 9, CInt(iSlope1), If(iPavePosition = 2 Or iPavePosition = 3 Or iPavePosition = 5 Or iPavePosition = 6, 8, 0))
        SAPoints(13).IsTop = False
        SAPoints(13).IsDatum = SAPoints(5).IsDatum And iPavePosition = 9
        SAPoints(13).GranShA = False
        SAPoints(13).GranShB = iPavePosition = 2 Or iPavePosition = 3 Or iPavePosition = 5 Or iPavePosition = 6
        If SAPoints(13).GranShB Then
            SAPoints(13).Surface = BCCommon.bcSurfaceType.kGranSB
        End If
        If SAPoints(13).IsDatum Then
            SAPoints(13).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        ' Point 14 is on the top and borders shoulder A for types 1 to 4, 11 and 12; for types 1
        ' to 4 it also borders shoulder B.
        SAPoints(14).Surface = If(iPavePosition = 2 Or iPavePosition = 3 Or iPavePosition = 5 Or iPavePosition = 6, 8, If(iPavePosition = 11 Or iPavePosition = 12, 7, 0))
        SAPoints(14).IsTop = (iPavePosition >= 1 And iPavePosition <= 4) Or (iPavePosition >= 11 And iPavePosition <= 12)
        SAPoints(14).IsDatum = False
        SAPoints(14).GranShA = (iPavePosition >= 1 And iPavePosition <= 4) Or (iPavePosition >= 11 And iPavePosition <= 12)
        SAPoints(14).GranShB = iPavePosition >= 1 And iPavePosition <= 4

        ' Point 15 carries the uppermost granular surface only for types 3, 4, 6 and 12, and
        ' becomes a datum point with them when there is no granular depth.
        SAPoints(15).Surface = If(iPavePosition = 3 Or iPavePosition = 4 Or iPavePosition = 6 Or iPavePosition = 12, CInt(iSlope1), 0)
        SAPoints(15).IsTop = False
        SAPoints(15).IsDatum = SAPoints(5).IsDatum And (iPavePosition = 3 Or iPavePosition = 4 Or iPavePosition = 6 Or iPavePosition = 12)
        SAPoints(15).GranShA = False
        SAPoints(15).GranShB = False
        If SAPoints(15).IsDatum Then
            SAPoints(15).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        ' A step point is shown only when its layer has depth, staggering is on, and its pair
        ' actually split apart.
        SAPoints(16).Surface = If(dGran1Depth.Equals(0.0) OrElse lStaggerMode.Equals(0L) OrElse dStagOff2(5).Equals(dStagOff2(6)), 0, 3)
        SAPoints(16).IsTop = SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1 And iPavePosition = 0
        SAPoints(16).IsDatum = False
        SAPoints(16).GranShA = False
        SAPoints(16).GranShB = False

        SAPoints(17).Surface = If(dGran2Depth.Equals(0.0) OrElse lStaggerMode.Equals(0L) OrElse dStagOff2(7).Equals(dStagOff2(8)), 0, 4)
        SAPoints(17).IsTop = SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2 And iPavePosition = 0 And dGran1Depth = 0.0
        SAPoints(17).IsDatum = False
        SAPoints(17).GranShA = False
        SAPoints(17).GranShB = False

        SAPoints(NumShPoints).Surface = If(dGran3Depth.Equals(0.0) OrElse lStaggerMode.Equals(0L) OrElse dStagOff2(9).Equals(dStagOff2(10)), 0, 5)
        SAPoints(NumShPoints).IsTop = SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3 And iPavePosition = 0 And dGran1Depth + dGran2Depth = 0.0
        SAPoints(NumShPoints).IsDatum = False
        SAPoints(NumShPoints).GranShA = False
        SAPoints(NumShPoints).GranShB = False

        ' Once a layer starts at its step point, the inner point above it changes surface: a
        ' different value when the layer above has depth, and 0 otherwise.
        If SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1 Then
            SAPoints(5).Surface = If(dPave2Depth > 0, 6, 0)
        End If
        If SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2 Then
            SAPoints(7).Surface = If(dGran1Depth > 0, 6, 0)
        End If
        If SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3 Then
            SAPoints(9).Surface = If(dGran2Depth > 0, 6, 0)
        End If

        ' Points 3 and 5 are forced visible as subgrade when they would otherwise be hidden but
        ' the uppermost granular layer has a nonzero step distance, so the pavement bottom keeps a
        ' vertex at its inner end.
        If SAPoints(3).Surface = BCCommon.bcSurfaceType.kNone And dPave1Depth > 0 And dPave2Depth = 0 And (dGran1Depth > 0 And dOut1 > 0 Or dGran1Depth = 0 And dGran2Depth > 0 And dOut2 > 0 Or dGran1Depth = 0 And dGran2Depth = 0 And dGran3Depth > 0 And dOut3 > 0) Then
            SAPoints(3).Surface = BCCommon.bcSurfaceType.kSubgrade    'Subgrade
        End If

        If SAPoints(5).Surface = BCCommon.bcSurfaceType.kNone And dPave2Depth > 0 And (dGran1Depth > 0 And dOut1 > 0 Or dGran1Depth = 0 And dGran2Depth > 0 And dOut2 > 0 Or dGran1Depth = 0 And dGran2Depth = 0 And dGran3Depth > 0 And dOut3 > 0) Then
            SAPoints(5).Surface = BCCommon.bcSurfaceType.kSubgrade    'Subgrade
        End If

        ' Check to see if stagger has been performed before adding extra grading shot
        If SAPoints(7).Surface = BCCommon.bcSurfaceType.kNone And dGran1Depth > 0 And SAPoints(17).Offset <> SAPoints(7).Offset Then
            SAPoints(7).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If
        If SAPoints(9).Surface = BCCommon.bcSurfaceType.kNone And dGran2Depth > 0 And SAPoints(NumShPoints).Offset <> SAPoints(9).Offset Then
            SAPoints(9).Surface = BCCommon.bcSurfaceType.kSubgrade
        End If

        ' Step points that are not shown are placed on their inner point, so links naming them
        ' resolve through GetAlternate to the visible point there.
        If SAPoints(16).Surface = BCCommon.bcSurfaceType.kNone Then
            SAPoints(16).Offset = SAPoints(5).Offset
            SAPoints(16).Elevation = SAPoints(5).Elevation
        End If
        If SAPoints(17).Surface = BCCommon.bcSurfaceType.kNone Then
            SAPoints(17).Offset = SAPoints(7).Offset
            SAPoints(17).Elevation = SAPoints(7).Elevation
        End If
        If SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kNone Then
            SAPoints(NumShPoints).Offset = SAPoints(9).Offset
            SAPoints(NumShPoints).Elevation = SAPoints(9).Elevation
        End If
        '*************************************************
        ' Point codes
        '*************************************************

        Dim CodesAllowed As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim bPtOK As Boolean
        Dim sCodes As String
        Dim iSlope As Integer

        ' Short toggle strings are padded with N so every Substring below stays in range; for
        ' example, the default "NYNNYNY" becomes 18 characters.
        If sPointLabelToggles.Length < NumShPoints Then
            sPointLabelToggles = sPointLabelToggles & StrDup(NumShPoints - sPointLabelToggles.Length, "N"c)
        End If

        ' Toggle characters map to points by position: characters 1 to 4 go to points 1 to 4,
        ' character 5 to point 14, characters 6 to 14 to points 5 to 13, and characters 15 to 18
        ' to points 15 to 18. With the default "NYNNYNY", only points 2, 14 and 6 get labels.
        For pt = 1 To NumShPoints
            If pt < 5 Or pt > 14 Then
                bPtOK = sPointLabelToggles.Substring(pt - 1, 1).ToUpper.Equals("Y")
            Else
                If pt = 14 Then
                    bPtOK = sPointLabelToggles.Substring(4, 1).ToUpper.Equals("Y")
                Else
                    bPtOK = sPointLabelToggles.Substring(pt, 1).ToUpper.Equals("Y")
                End If
            End If
            sCodes = ""
            ' sCodes is each point's callout code, chosen from the point's role and the inside,
            ' outside and gravel-edge codes. When the toggle is N an empty code is stored, but the
            ' point is still added.
            Select Case pt
                Case 1, 2
                    If pt = 1 Then
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                    End If
                    If pt = 2 Then
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lOutsidePointCode)
                    End If
                ' With no first material, points 3 and 4 are the top. Otherwise point 3 gets an
                ' inside code, and point 4 gets a shoulder-B, asphalt-limit or outside code
                ' depending on how far the second material reaches.
                Case 3, 4
                    If dPave1Depth = 0 Then  'Gran surface defined elsewhere
                        If pt = 3 Then sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                        If pt = 4 Then sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lOutsidePointCode)
                    ElseIf pt = 3 Then
                        sCodes = BCCommon.GetBCLaneCodes(If(iPavePosition = 2 Or iPavePosition = 5, 8, 2), lInsidePointCode)
                    ElseIf dPave2 = 0 Then
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGranSB, lInsidePointCode)
                    ElseIf dPave2 < dWidth Then
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lAsphaltLimitPointCode)
                    Else
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kPave2, lOutsidePointCode)
                    End If
                ' For points 5, 6 and 16, when a Gran1 step exists the inside code goes to step
                ' point 16 instead of point 5. The outer point gets the gravel-edge code when
                ' there is a gravel strip. The cases for 7/8/17 and 9/10/18 repeat this pattern
                ' for Gran2 and Gran3.
                Case 5, 6, 16
                    iSlope = If(dGran1Depth + dGran2Depth + dGran3Depth = 0.0, 6, 3)
                    If dPave1Depth + dPave2Depth = 0 Then
                        If pt = 5 Then
                            If SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1 Then
                                sCodes = ""
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                            End If
                        End If
                        If pt = 16 Then
                            If SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1 Then
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                            Else
                                sCodes = ""
                            End If
                        End If
                        If pt = 6 Then sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, If(dGranShWidth > 0, lOutsideGranEdgePointCode, lOutsidePointCode))
                    Else
                        If pt = 5 Then
                            If SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1 Then
                                sCodes = ""
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lInsidePointCode)
                            End If
                        ElseIf pt = 16 Then
                            If SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1 Then
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lInsidePointCode)
                            Else
                                sCodes = ""
                            End If
                        Else
                            If dGranShWidth > 0 Then
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lOutsideGranEdgePointCode)
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lOutsidePointCode)
                            End If
                        End If
                    End If
                Case 7, 8, 17
                    iSlope = If(dGran2Depth + dGran3Depth = 0.0, 6, 4)
                    If dPave1Depth + dPave2Depth + dGran1Depth = 0 Then   'Simple top only for TP#7-8
                        If pt = 7 Then
                            If SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2 Then
                                sCodes = ""
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                            End If
                        End If
                        If pt = 17 Then
                            If SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2 Then
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                            Else
                                sCodes = ""
                            End If
                        End If
                        If pt = 8 Then
                            sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, If(dGranShWidth > 0, lOutsideGranEdgePointCode, lOutsidePointCode))
                        End If
                    Else
                        If pt = 7 Then
                            If SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2 Then
                                sCodes = ""
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lInsidePointCode)
                            End If
                        ElseIf pt = 17 Then
                            If SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2 Then
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lInsidePointCode)
                            Else
                                sCodes = ""
                            End If
                        Else
                            If dGranShWidth > 0 Then
                                sCodes = BCCommon.GetBCLaneCodes(If(SAPoints(pt).IsTop, 50, iSlope), lOutsideGranEdgePointCode)
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lOutsidePointCode)
                            End If
                        End If
                    End If

                Case 9, 10, 18
                    iSlope = If(dGran3Depth = 0.0, 6, 5)
                    If dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth = 0 Then  'Simple program - top lines only
                        If pt = 9 Then
                            If SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3 Then
                                sCodes = ""
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                            End If
                        End If
                        If pt = NumShPoints Then
                            If SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3 Then
                                sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                            Else
                                sCodes = ""
                            End If
                        End If
                        If pt = 10 Then
                            sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, If(dGranShWidth > 0, lOutsideGranEdgePointCode, lOutsidePointCode))
                        End If
                    Else
                        If pt = 9 Then
                            If SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3 Then
                                sCodes = ""
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lInsidePointCode)
                            End If
                        ElseIf pt = NumShPoints Then
                            If SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3 Then
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lInsidePointCode)
                            Else
                                sCodes = ""
                            End If
                        Else
                            If dGranShWidth > 0 Then
                                sCodes = BCCommon.GetBCLaneCodes(If(SAPoints(pt).IsTop, 50, iSlope), lOutsideGranEdgePointCode)
                            Else
                                sCodes = BCCommon.GetBCLaneCodes(iSlope, lOutsidePointCode)
                            End If
                        End If
                    End If
                ' Points 11 and 12 always carry subgrade codes, with the outer one using the
                ' gravel-edge code when there is a gravel strip.
                Case 11, 12
                    If pt = 11 Then
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, lInsidePointCode)
                    Else
                        If dGranShWidth > 0 Then
                            sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, lOutsideGranEdgePointCode)
                        Else
                            sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, lOutsidePointCode)
                        End If
                    End If
                ' Point 13 gets a code only for types 5 and 6.
                Case 13
                    If iPavePosition = 5 Or iPavePosition = 6 Then
                        sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGranSB, lOutsidePointCode)
                    End If
                ' Point 14 gets a code only with a gravel strip: a middle gravel-edge code for
                ' types 2 and 3, and an inside code for types 11 and 12.
                Case 14
                    If dGranShWidth > 0 Then
                        If iPavePosition = 2 Or iPavePosition = 3 Then
                            sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lMiddleGranEdgePointCode)
                        ElseIf iPavePosition = 11 Or iPavePosition = 12 Then
                            sCodes = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, lInsidePointCode)
                        End If
                    End If
            End Select
            ' Keys are point numbers as strings; AddCorridorPoint and the code rewrites below read
            ' them back.
            CodesAllowed.Add(pt.ToString, If(bPtOK, sCodes, ""))
        Next

        Dim bHasGrnP1 As Boolean
        Dim bHasGrnP2 As Boolean
        Dim bHasGrnP3 As Boolean
        ' Step points take part in the links only for versions above 1.11; older data draws every
        ' layer from its inner point.
        If Val(sVersion) > 1.11 Then
            bHasGrnP1 = SAPoints(16).Surface = BCCommon.bcSurfaceType.kGran1
            bHasGrnP2 = SAPoints(17).Surface = BCCommon.bcSurfaceType.kGran2
            bHasGrnP3 = SAPoints(NumShPoints).Surface = BCCommon.bcSurfaceType.kGran3
        Else
            bHasGrnP1 = False
            bHasGrnP2 = False
            bHasGrnP3 = False
        End If
        ' All 18 points are added before any link, because links are built from the Point objects
        ' that AddCorridorPoint stores.
        For pt = 1 To NumShPoints
            AddCorridorPoint(pt, CodesAllowed)
        Next pt

        Dim bHasGrnPoint As Boolean
        Dim iShoulderPoint As Integer
        Dim sPrefix As String
        Dim sShoulder As String
        Dim sSlope As String = ""
        Dim sSA1 As String
        Dim sSA2 As String
        Dim sPave As String
        Dim sGran As String
        Dim sSBase As String

        ' True when the uppermost granular layer has a visible step: Gran1, or Gran2 without
        ' Gran1, or Gran3 without either. And binds tighter than Or here.
        bHasGrnPoint = bHasGrnP1 Or bHasGrnP2 And dGran1Depth.Equals(0.0) Or bHasGrnP3 And (dGran1Depth + dGran2Depth).Equals(0.0)
        ' The first step point present: 16, else 17, else 18.
        iShoulderPoint = If(bHasGrnP1, 16, If(bHasGrnP2, 17, NumShPoints))

        ' sShoulder, sSA1, sSA2, sSlope, sPave, sGran and sSBase collect comma lists of link ids
        ' that trace each material's closed outline. sPrefix carries the link ids that form the
        ' top of the next layer down, so each layer's list starts with the bottom of the layer
        ' above.
        sPrefix = ""
        sSA1 = ""
        sSA2 = ""

        '********************************************************************
        ' Pavement links
        '*********************************************************************
        If dWidth > 0 And dPave1Depth > 0 Then
            ' The first-material outline is top link 1 (point 1 to 2), edge link 11 (2 to 13), a
            ' bottom from 13 back to 3, and link 10 up from 3 to 1. Link 11 gets the hide flag
            ' when there is no gravel strip.
            AddCorridorLink(1, 2, 1, False, False)
            AddCorridorLink(2, 13, 11, dGranShWidth = 0, False)
            ' The bottom passes through point 4 only when point 4 lies outward of point 3, giving
            ' the list 1,11,3,4,10. For types 9 and 10 with a step inside the pavement edge, it
            ' passes through the step point instead and its second link becomes a datum link.
            If (iPavePosition = 3 Or iPavePosition = 6) And (SAPoints(4).Offset - SAPoints(3).Offset) * iSide > 0 Then
                AddCorridorLink(13, 4, 3, False, False)
                AddCorridorLink(4, 3, 4, False, False)
                sShoulder = "1,11,3,4,10"
                sSA2 = "2,3,"
            ElseIf iPavePosition = 3 Or iPavePosition = 6 Then
                AddCorridorLink(13, 3, 3, False, False)
                sShoulder = "1,11,3,10"
                sSA2 = "2,3,"
            ElseIf bHasGrnPoint And (iPavePosition = 9 Or iPavePosition = 10) And (SAPoints(iShoulderPoint).Offset - SAPoints(13).Offset) * iSide < 0 Then
                'subgrade has extra points different than upper section
                AddCorridorLink(13, iShoulderPoint, 3, False, False)
                AddCorridorLink(iShoulderPoint, 3, 4, False, True)
                sShoulder = "1,11,3,4,10"
                sPrefix = "3,"
            Else
                AddCorridorLink(13, 3, 3, False, bHasGrnPoint And (iPavePosition = 9 Or iPavePosition = 10))
                sShoulder = "1,11,3,10"
                If iPavePosition = 2 Then
                    sSA2 = "2,3,"
                End If
                If iPavePosition = 5 Then
                    sSA2 = "3,"
                End If
                If Not bHasGrnPoint AndAlso (iPavePosition = 9 Or iPavePosition = 10) Then
                    sPrefix = "3,"
                End If
            End If
            ' Link 10 gets the hide flag when point 3 sits at the origin offset, making the link a
            ' vertical segment straight under the origin.
            AddCorridorLink(3, 1, 10, SAPoints(3).Offset.Equals(SAPoints(1).Offset), False)
        Else
            sShoulder = ""
        End If

        ' When point 3 is labelled and lies away from the origin, or the pavement sits on a
        ' stepped layer with no second material, its first code is replaced. At the origin it
        ' becomes a subgrade inside code; elsewhere it becomes an offset code.
        If CodesAllowed(CStr(3)) <> "" AndAlso (Not SAPoints(3).Offset.Equals(0.0) Or bHasGrnPoint And dPave2Depth.Equals(0.0)) Then
            If oCorridorAddedPoints(3).Codes.Count > 0 Then
                oCorridorAddedPoints(3).Codes.Remove(oCorridorAddedPoints(3).Codes(0))
            End If
            If oCorridorAddedPoints(3).Offset.Equals(0.0) Then
                oCorridorAddedPoints(3).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, lInsidePointCode))
            Else
                ' sfc picks the surface under point 3: one value for types below 3 and type 5,
                ' another for types 3, 4, 6 and 7, and for the first-material-only types the
                ' uppermost granular layer with depth.
                sfc = If(iPavePosition < 3, 8, If(iPavePosition = 5, 8, If(iPavePosition < 8, 2, If(dGran1Depth > 0, 3, If(dGran2Depth > 0, 4, If(dGran3Depth > 0, 5, 6))))))
                oCorridorAddedPoints(3).Codes.Add(BCCommon.GetBCLaneCodes(If(bHasGrnPoint And (iPavePosition = 9 Or iPavePosition = 10), BCCommon.bcSurfaceType.kSubgrade, sfc), BCCommon.bcCodesType.kOff1))
            End If
        End If

        '********************************************************************
        ' Granular shoulder links
        '*********************************************************************
        Select Case iPavePosition
            ' For types 1 and 4, shoulder A is links 17 (point 6 to 2), 16 (2 to 15) and 6 (15 to
            ' 6), giving "17,16,6". It becomes "17,16,2,6" through the step point when the step
            ' falls between points 15 and 6.
            Case 1, 4
                AddCorridorLink(6, 2, 17, False, False)
                AddCorridorLink(2, 15, 16, iPavePosition.Equals(1), iPavePosition.Equals(1) And lStaggerMode.Equals(1L))
                If bHasGrnPoint AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(15).Offset) * iSide > 0 AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(6).Offset) * iSide < 0 Then
                    AddCorridorLink(15, iShoulderPoint, 2, False, True)
                    AddCorridorLink(iShoulderPoint, 6, 6, False, False)
                    sSA1 = "17,16,2,6"
                End If
                If sSA1 = "" Then
                    AddCorridorLink(15, 6, 6, False, False)
                    sSA1 = "17,16,6"
                End If
                sPrefix = "6,"
            ' Types 2, 3, 8 and 9 build shoulder A as the triangle 13 (point 2 to 14), 2 (14 to
            ' 13) and 12 (13 to 2). For types 8 and 9 with a step between points 13 and 14, the
            ' outline instead runs 13, 2, 6, 12 through point 6 and the step point.
            Case 2, 3, 8, 9
                If iPavePosition = 8 Or iPavePosition = 9 Then
                    If bHasGrnPoint AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(13).Offset) * iSide > 0 AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(14).Offset) * iSide < 0 Then
                        AddCorridorLink(2, 6, 13, False, False)
                        AddCorridorLink(6, iShoulderPoint, 2, False, False)
                        AddCorridorLink(iShoulderPoint, 13, 6, False, True)
                        AddCorridorLink(13, 2, 12, False, iPavePosition.Equals(8))
                        sSA1 = "13,2,6,12"
                    End If
                End If
                If sSA1 = "" Then
                    AddCorridorLink(2, 14, 13, False, False)
                    AddCorridorLink(14, 13, 2, False, False)
                    AddCorridorLink(13, 2, 12, iPavePosition.Equals(8), iPavePosition.Equals(8) And lStaggerMode.Equals(1L))
                    sSA1 = "13,2,12"
                End If
                ' For types 8 and 9, link 2 is put in front of the prefix so the next layer's
                ' outline starts with it.
                If iPavePosition = 8 Or iPavePosition = 9 Then
                    sPrefix = "2," & sPrefix
                End If
        End Select

        ' For type 1, point 15 gets an offset code when it is labelled and either lies away from
        ' the origin or a step exists.
        If CodesAllowed(CStr(15)) <> "" AndAlso (iPavePosition = 1 And (Not SAPoints(15).Offset.Equals(0.0) Or bHasGrnPoint)) Then
            If oCorridorAddedPoints(15).Codes.Count > 0 Then
                oCorridorAddedPoints(15).Codes.Remove(oCorridorAddedPoints(15).Codes(0))
            End If
            oCorridorAddedPoints(15).Codes.Add(BCCommon.GetBCLaneCodes(If(bHasGrnPoint, 6, 8), BCCommon.bcCodesType.kOff1))
        End If
        ' For type 8, point 13 gets an offset code under the same conditions. It is subgrade-coded
        ' when a step exists and otherwise takes the uppermost granular surface.
        If CodesAllowed(CStr(13)) <> "" AndAlso (iPavePosition = 8 And (Not SAPoints(13).Offset.Equals(0.0) Or bHasGrnPoint)) Then
            If oCorridorAddedPoints(13).Codes.Count > 0 Then
                oCorridorAddedPoints(13).Codes.Remove(oCorridorAddedPoints(13).Codes(0))
            End If
            sfc = If(dGran1Depth > 0, 3, If(dGran2Depth > 0, 4, If(dGran3Depth > 0, 5, 6)))
            oCorridorAddedPoints(13).Codes.Add(BCCommon.GetBCLaneCodes(If(bHasGrnPoint, BCCommon.bcSurfaceType.kSubgrade, sfc), BCCommon.bcCodesType.kOff2))
        End If

        '********************************************************************
        ' Second pavement material links
        '*********************************************************************
        If dPave2 > 0 And dPave2Depth > 0 Then
            ' The second-material outline uses an optional link 4 (point 4 to 3) for types 12 and
            ' 13, then link 14 down from 3 to 5. Next comes the bottom from 5 to 15: link 5, or
            ' links 24 and 5 through the step point when the step lies between them. Link 15 then
            ' runs up to point 4, and sSlope starts with 4 when link 4 exists in this draw, else
            ' with 3.
            If iPavePosition >= 12 Then
                AddCorridorLink(4, 3, 4, False, False)
            End If
            AddCorridorLink(3, 5, 14, SAPoints(5).Offset.Equals(SAPoints(3).Offset), False)
            If bHasGrnPoint AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(5).Offset) * iSide > 0 AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(15).Offset) * iSide < 0 Then
                AddCorridorLink(5, iShoulderPoint, 24, False, True)
                AddCorridorLink(iShoulderPoint, 15, 5, False, False)
                sSlope = If(LinksAdded(4), "4", "3") & ",14,24,5,15"
                sPrefix = "5," & sPrefix
            ElseIf bHasGrnPoint AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(5).Offset) * iSide > 0 Then
                AddCorridorLink(5, 15, 5, False, True)
                sSlope = If(LinksAdded(4), "4", "3") & ",14,5,15"
            Else
                AddCorridorLink(5, 15, 5, False, False)
                sSlope = If(LinksAdded(4), "4", "3") & ",14,5,15"
                sPrefix = "5," & sPrefix
            End If
            AddCorridorLink(15, 4, 15, iPavePosition = 7 Or iPavePosition = 13, False)
        Else
            sSlope = ""
        End If

        ' Point 5 gets the same kind of code rewrite as point 3: a subgrade inside code at the
        ' origin, and otherwise an offset code.
        If CodesAllowed(CStr(5)) <> "" AndAlso (Not SAPoints(5).Offset.Equals(0.0) Or bHasGrnPoint) Then
            If oCorridorAddedPoints(5).Codes.Count > 0 Then
                oCorridorAddedPoints(5).Codes.Remove(oCorridorAddedPoints(5).Codes(0))
            End If
            If oCorridorAddedPoints(5).Offset.Equals(0.0) Then
                oCorridorAddedPoints(5).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, lInsidePointCode))
            Else
                sfc = If(dGran1Depth > 0, 3, If(dGran2Depth > 0, 4, If(dGran3Depth > 0, 5, 6)))
                oCorridorAddedPoints(5).Codes.Add(BCCommon.GetBCLaneCodes(If(bHasGrnPoint, BCCommon.bcSurfaceType.kSubgrade, sfc), BCCommon.bcCodesType.kOff2))
            End If
        End If

        ' For the shoulder-B types 2, 3, 5 and 6 and the second-material types 11 and 12, the
        ' outline under point 4 is built. It is 16 (point 4 to 15), the bottom from 15 to 6 (link
        ' 6, or links 27 and 6 through the step point) and 17 (6 to 14). Types above 10 store it
        ' as shoulder A; the others append it to shoulder B.
        Select Case iPavePosition
            Case 2, 3, 5, 6, 11, 12
                AddCorridorLink(4, 15, 16, dPave2.Equals(0.0), lStaggerMode.Equals(1L) And dPave2.Equals(0.0))
                If bHasGrnPoint AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(15).Offset) * iSide > 0 AndAlso (oCorridorAddedPoints(iShoulderPoint).Offset - oCorridorAddedPoints(6).Offset) * iSide < 0 Then
                    AddCorridorLink(15, iShoulderPoint, NumShLinks, False, True)
                    AddCorridorLink(iShoulderPoint, 6, 6, False, False)
                    If iPavePosition > 10 Then
                        sSA1 = "16,27,6,17"
                    Else
                        sSA2 &= "16,27,6,17"
                    End If
                    sPrefix = "6,"
                Else
                    AddCorridorLink(15, 6, 6, False, False)
                    If iPavePosition > 10 Then
                        sSA1 = "16,6,17"
                    Else
                        sSA2 &= "16,6,17"
                    End If
                    sPrefix &= "6,"
                End If
                AddCorridorLink(6, 14, 17, iPavePosition = 5 Or iPavePosition = 6, False)
        End Select

        ' Where point 15 is not directly on point 4, both points lose their first code. For types
        ' below 6 and type 11 they then get offset codes: point 4 for shoulder B and point 15 for
        ' the uppermost granular surface.
        If (iPavePosition > 1 And iPavePosition <> 4 And iPavePosition <= 6 Or iPavePosition >= 11 And iPavePosition <= 12) AndAlso Not SAPoints(15).Offset.Equals(SAPoints(4).Offset) Then
            If CodesAllowed(CStr(4)) <> "" AndAlso oCorridorAddedPoints(4).Codes.Count > 0 Then
                oCorridorAddedPoints(4).Codes.Remove(oCorridorAddedPoints(4).Codes(0))
            End If
            If CodesAllowed(CStr(15)) <> "" AndAlso oCorridorAddedPoints(15).Codes.Count > 0 Then
                oCorridorAddedPoints(15).Codes.Remove(oCorridorAddedPoints(15).Codes(0))
            End If
            If iPavePosition < 6 Or iPavePosition = 11 Then
                If CodesAllowed(CStr(4)) <> "" And iPavePosition < 6 Then
                    oCorridorAddedPoints(4).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGranSB, BCCommon.bcCodesType.kOff1))
                End If
                If CodesAllowed(CStr(15)) <> "" Then
                    sfc = If(dGran1Depth > 0, 3, If(dGran2Depth > 0, 4, If(dGran3Depth > 0, 5, 6)))
                    oCorridorAddedPoints(15).Codes.Add(BCCommon.GetBCLaneCodes(sfc, BCCommon.bcCodesType.kOff2))
                End If
            End If
        End If

        '*********************************************************************
        ' Granular layer links, alternating direction
        '*********************************************************************
        Dim iDirection As Integer
        ' iDirection chooses whether each granular outline is drawn inner edge first (1) or outer
        ' edge first (-1). It flips after every layer with depth, and types 8 to 10 start with the
        ' inner edge.
        iDirection = If(iPavePosition >= 8 And iPavePosition <= 10, 1, -1)

        ' Gran1 layer
        If dGran1Depth > 0 Then
            If iDirection.Equals(1) Then
                ' Link id 18 is passed as NumShPoints, matching the "18" in the Gran1 list. The
                ' inner edge starts at step point 16 when it exists and is then a datum link;
                ' otherwise it gets the hide flag.
                AddCorridorLink(If(bHasGrnP1, 16, 5), 7, NumShPoints, Not bHasGrnP1, bHasGrnP1)
                ' Gran1's bottom runs through the next step point (17, or 18 when Gran2 has no
                ' depth) so the layer below can start there; OrElse binds looser than AndAlso.
                If bHasGrnP2 OrElse bHasGrnP3 AndAlso dGran2Depth.Equals(0.0) Then
                    AddCorridorLink(7, If(bHasGrnP2, 17, NumShPoints), 25, False, True)
                    AddCorridorLink(If(bHasGrnP2, 17, NumShPoints), 8, 7, False, False)
                    sPave = sPrefix & "18,25,7,19"
                Else
                    AddCorridorLink(7, 8, 7, False, False)
                    sPave = sPrefix & "18,7,19"
                End If
                AddCorridorLink(8, 6, 19, True, False)
                iDirection = -1
            Else
                ' When point 5, or the visible point standing in for it, is on the top, Gran1 is
                ' exposed and link 5 across its top starts the outline.
                If SAPoints(GetAlternate(5)).IsTop Then
                    AddCorridorLink(If(bHasGrnP1, 16, 5), 6, 5, False, False)
                    sPrefix = "5,"
                End If
                AddCorridorLink(6, 8, 19, True, False)
                If bHasGrnP2 OrElse bHasGrnP3 AndAlso dGran2Depth.Equals(0.0) Then
                    AddCorridorLink(8, If(bHasGrnP2, 17, NumShPoints), 7, False, False)
                    AddCorridorLink(If(bHasGrnP2, 17, NumShPoints), 7, 25, False, True)
                    sPave = sPrefix & "19,7,25,18"
                Else
                    AddCorridorLink(8, 7, 7, False, False)
                    sPave = sPrefix & "19,7,18"
                End If
                AddCorridorLink(7, If(bHasGrnP1, 16, 5), NumShPoints, Not bHasGrnP1, bHasGrnP1)
                iDirection = 1
            End If
            sPrefix = "7,"
        Else
            sPave = ""
        End If

        ' Gran2 layer
        If dGran2Depth > 0 Then
            ' Gran2 mirrors Gran1 with links 20, 8, 21 and 26 and step points 17 and 18. Its
            ' exposed top uses link id 7, which point 7 can only need when Gran1 has no depth.
            If iDirection.Equals(1) Then
                AddCorridorLink(If(bHasGrnP2, 17, 7), 9, 20, Not bHasGrnP2, bHasGrnP2)
                If bHasGrnP3 Then
                    AddCorridorLink(9, NumShPoints, 26, False, True)
                    AddCorridorLink(NumShPoints, 10, 8, False, False)
                    sGran = sPrefix & "20,26,8,21"
                Else
                    AddCorridorLink(9, 10, 8, False, False)
                    sGran = sPrefix & "20,8,21"
                End If
                AddCorridorLink(10, 8, 21, True, False)
                iDirection = -1
            Else
                If SAPoints(GetAlternate(7)).IsTop Then
                    AddCorridorLink(If(bHasGrnP2, 17, 7), 8, 7, False, False)
                    sPrefix = "7,"
                End If
                AddCorridorLink(8, 10, 21, True, False)
                If bHasGrnP3 Then
                    AddCorridorLink(10, NumShPoints, 8, False, False)
                    AddCorridorLink(NumShPoints, 9, 26, False, True)
                    sGran = sPrefix & "21,8,26,20"
                Else
                    AddCorridorLink(10, 9, 8, False, False)
                    sGran = sPrefix & "21,8,20"
                End If
                AddCorridorLink(9, If(bHasGrnP2, 17, 7), 20, Not bHasGrnP2, bHasGrnP2)
                iDirection = 1
            End If
            sPrefix = "8,"
        Else
            sGran = ""
        End If

        ' Gran3 layer
        If dGran3Depth > 0 Then
            ' Gran3 is outlined by links 22, 9 and 23. Its exposed top uses link id 8, and its
            ' inner edge starts at step point 18 when that point exists.
            If iDirection.Equals(1) Then
                AddCorridorLink(If(bHasGrnP3, NumShPoints, 9), 11, 22, Not bHasGrnP3, bHasGrnP3)
                AddCorridorLink(11, 12, 9, False, False)
                AddCorridorLink(12, 10, 23, True, False)
                sSBase = sPrefix & "22,9,23"
            Else
                If SAPoints(GetAlternate(9)).IsTop Then
                    AddCorridorLink(If(bHasGrnP3, NumShPoints, 9), 10, 8, False, False)
                    sPrefix = "8,"
                End If
                AddCorridorLink(10, 12, 23, True, False)
                AddCorridorLink(12, 11, 9, False, False)
                AddCorridorLink(11, If(bHasGrnP3, NumShPoints, 9), 22, Not bHasGrnP3, bHasGrnP3)
                sSBase = sPrefix & "23,9,22"
            End If
        Else
            sSBase = ""
        End If

        '*********************************************************************
        ' Offset codes for the granular stagger points
        '*********************************************************************
        If bHasGrnP1 And CodesAllowed(CStr(16)) <> "" Then
            If oCorridorAddedPoints(16).Codes.Count > 0 Then
                oCorridorAddedPoints(16).Codes.Remove(oCorridorAddedPoints(16).Codes(0))
            End If
            oCorridorAddedPoints(16).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran1, BCCommon.bcCodesType.kOff3))
        End If
        If (SAPoints(7).Offset <> 0 Or bHasGrnP2 Or bHasGrnP3 And dGran2Depth = 0) And CodesAllowed(CStr(7)) <> "" Then
            If oCorridorAddedPoints(7).Codes.Count > 0 Then
                oCorridorAddedPoints(7).Codes.Remove(oCorridorAddedPoints(7).Codes(0))
            End If
            sfc = If(dGran2Depth > 0, 4, If(dGran3Depth > 0, 5, 6))
            oCorridorAddedPoints(7).Codes.Add(BCCommon.GetBCLaneCodes(If(bHasGrnP2 Or bHasGrnP3 And dGran2Depth = 0, BCCommon.bcSurfaceType.kSubgrade, sfc), BCCommon.bcCodesType.kOff4))
        End If
        If bHasGrnP2 And CodesAllowed(CStr(17)) <> "" Then
            If oCorridorAddedPoints(17).Codes.Count > 0 Then
                oCorridorAddedPoints(17).Codes.Remove(oCorridorAddedPoints(17).Codes(0))
            End If
            oCorridorAddedPoints(17).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran2, BCCommon.bcCodesType.kOff5))
        End If
        If (SAPoints(9).Offset <> 0 Or bHasGrnP3) And CodesAllowed(CStr(9)) <> "" Then
            If oCorridorAddedPoints(9).Codes.Count > 0 Then
                oCorridorAddedPoints(9).Codes.Remove(oCorridorAddedPoints(9).Codes(0))
            End If
            sfc = If(dGran3Depth > 0, 5, 6)
            oCorridorAddedPoints(9).Codes.Add(BCCommon.GetBCLaneCodes(If(bHasGrnP3, BCCommon.bcSurfaceType.kSubgrade, sfc), BCCommon.bcCodesType.kOff6))
        End If
        If bHasGrnP3 And CodesAllowed(CStr(NumShPoints)) <> "" Then
            If oCorridorAddedPoints(NumShPoints).Codes.Count > 0 Then
                oCorridorAddedPoints(NumShPoints).Codes.Remove(oCorridorAddedPoints(NumShPoints).Codes(0))
            End If
            oCorridorAddedPoints(NumShPoints).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran3, BCCommon.bcCodesType.kOff7))
        End If
        If SAPoints(11).Offset <> 0 And CodesAllowed(CStr(11)) <> "" Then
            If oCorridorAddedPoints(11).Codes.Count > 0 Then
                oCorridorAddedPoints(11).Codes.Remove(oCorridorAddedPoints(11).Codes(0))
            End If
            oCorridorAddedPoints(11).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, BCCommon.bcCodesType.kOff8))
        End If

        'toggle codes
        Dim oLink As Link
        ' For grade labels, bit 1 of GradeLabel adds "GradeLabel" to links 1, 4, 5, 7 and 8 that
        ' carry the top surface code. Bit 2 adds it to links 4, 5, 7, 8 and 9 that carry the datum
        ' code. GradeLabel 3 does both, and the Contains checks stop a link getting the code
        ' twice.
        For iLink As Integer = 1 To NumShLinks
            oLink = oCorridorAddedLinks(iLink)
            ' Add auto grading label code for layers with grading label between params
            If oLink IsNot Nothing Then
                ' if codes exist for this layer and the codeset has a gradelabel toggle on
                If (iLink = 1 Or iLink = 4 Or iLink = 5 Or iLink = 7 Or iLink = 8) AndAlso (oLink.Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface)) And (iGradeLabel And 1) = 1) AndAlso Not oLink.Codes.Contains("GradeLabel") Then
                    oLink.Codes.Add("GradeLabel")
                End If
                If (iLink = 4 Or iLink = 5 Or iLink = 7 Or iLink = 8 Or iLink = 9) AndAlso (oLink.Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface)) And (iGradeLabel And 2) = 2) AndAlso Not oLink.Codes.Contains("GradeLabel") Then
                    oLink.Codes.Add("GradeLabel")
                End If
            End If
        Next

        '********************************************************
        ' Add shapes if there is a pavement point in model
        '********************************************************
        Dim sSplitList() As String

        ' Shapes are built last from the link-id lists. Each list is padded with zeros because
        ' AddCorridorShape stops at the first token that is not a positive number, which also
        ' handles lists ending in a comma.
        If iPavePosition >= 1 AndAlso iPavePosition <= 10 AndAlso dWidth > 0 AndAlso sShoulder <> "" Then
            sSplitList = Split(sShoulder & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kPave1, BCCommon.bcCodesType.kMaterial))
        End If

        ' GetAlternate(6) checks the outer top point, or the visible point standing in for it, so
        ' shoulder A for types 1 to 9 is drawn only when it reaches the top.
        If iPavePosition >= 1 And iPavePosition <= 9 And SAPoints(GetAlternate(6)).IsTop And sSA1 <> "" Then
            sSplitList = Split(sSA1 & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGranSA, BCCommon.bcCodesType.kMaterial))
        ElseIf iPavePosition >= 11 And iPavePosition <= 12 And sSA1 <> "" Then
            sSplitList = Split(sSA1 & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGranSA, BCCommon.bcCodesType.kMaterial))
        End If
        If dPave2 > 0 And dPave2Depth > 0 Then
            sSplitList = Split(sSlope & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kPave2, BCCommon.bcCodesType.kMaterial))
        End If

        ' For type 3 with point 4 outward of point 3, the shoulder-B list is "2,3,16,6,17". It
        ' traces points 14 to 13, 13 to 4, 4 to 15, 15 to 6 and 6 back to 14.
        If iPavePosition > 1 And iPavePosition <> 4 And iPavePosition <= 6 And sSA2 <> "" Then
            sSplitList = Split(sSA2 & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGranSB, BCCommon.bcCodesType.kMaterial))
        End If

        If sPave <> "" Then
            sSplitList = Split(sPave & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran1, BCCommon.bcCodesType.kMaterial))
        End If

        If sGran <> "" Then
            sSplitList = Split(sGran & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran2, BCCommon.bcCodesType.kMaterial))
        End If

        If sSBase <> "" Then
            sSplitList = Split(sSBase & ",0,0,0,0", ",")
            AddCorridorShape(sSplitList, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran3, BCCommon.bcCodesType.kMaterial))
        End If

        ' Make top datum links unique when requested through USERS1
        Dim sUsers1 As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("USERS1"))
        ' The USERS1 drawing system variable enables unique top and datum link codes when its text
        ' contains TOP in any letter case.
        If sUsers1.ToUpper().Contains("TOP") Then
            BCCommon.MakeTopDatumLinksUnique(oCorridorLinks)
        End If

        ' ADD PARAMETERS
        oParamsLong.Add("Side", lSide)
        ' The values actually used are written back: the width after targets, and GranShWidth
        ' measured from the pavement edge to the outer edge. Pave2Width is taken between points 3
        ' and 4, and the depths are those left after any subgrade elevation target.
        oParamsDouble.Add("Width", dWidth)
        oParamsDouble.Add("GranShWidth", Math.Abs(dStagOff(6) - dStagOff(2)))
        oParamsDouble.Add("Pave2Width", Math.Abs(dStagOff(4) - dStagOff(3)))
        oParamsDouble.Add("DefaultSlope", dDefaultSlope)
        oParamsDouble.Add("Pave1Depth", dPave1Depth)
        oParamsDouble.Add("Pave2Depth", dPave2Depth)
        oParamsDouble.Add("Gran1Depth", dGran1Depth)
        oParamsDouble.Add("Gran2Depth", dGran2Depth)
        oParamsDouble.Add("Gran3Depth", dGran3Depth)
        oParamsLong.Add("UseSuperelevation", iUseSuperelevation)
        oParamsLong.Add("SlopeDirection", iSlopeDirection)
        oParamsLong.Add("InsidePointCode", lInsidePointCode)
        oParamsLong.Add("OutsidePaveEdgePointCode", lOutsidePointCode)
        oParamsString.Add("PointLabelToggles", sPointLabelToggles)

        'Subgrade elements
        oParamsDouble.Add("SubgradeDefaultSlope", dSubgrade)
        ' The subgrade option is written back after GetSubgradeSuper may have changed it.
        oParamsLong.Add("SubgradeSuperelevation", iSubgradeSuperelevation)
        oParamsLong.Add("SubgradeUseSuperelevation", iSubgradeUseSuperelevation)

    End Sub
    ''' <summary>
    ''' Adds one SAPoints entry to the corridor and stores its Point for the links. Points must be
    ''' added in increasing order: a point at the same position as an earlier visible point is
    ''' hidden and passes its flags to that earlier point.
    ''' </summary>
    Private Sub AddCorridorPoint(ByRef pointIndex As Integer, ByRef CodesAllowed As Dictionary(Of String, String))

        ' Versions before 1.11 do not add the stagger points
        If Val(sVersion) < 1.11 Then
            ' Data older than 1.11 has no step points, so points 16 to 18 are not added at all.
            If pointIndex > 15 Then
                Exit Sub
            End If
        End If

        ' Below 1.01, hidden points are not added.
        If Val(sVersion) < 1.01 Then
            If (SAPoints(pointIndex).Surface).Equals(BCCommon.bcSurfaceType.kNone) Then
                Exit Sub
            End If
        End If
        Dim pt As Integer
        Dim iAlt As Integer = -1
        Dim sCallOutCode As String
        Try
            ' If the key is not in the dictionary, the point gets no callout code.
            sCallOutCode = CodesAllowed(pointIndex.ToString)
        Catch
            sCallOutCode = ""
        End Try
        '************************
        ' Hide a point that repeats an earlier point
        '************************
        For pt = 1 To pointIndex - 1
            ' Only visible earlier points count, and both coordinates must match exactly. The
            ' earlier point gains any flags this point has, so links routed to it still find the
            ' right codes.
            If Not ((SAPoints(pt).Surface).Equals(BCCommon.bcSurfaceType.kNone)) AndAlso (SAPoints(pt).Offset.Equals(SAPoints(pointIndex).Offset) And (SAPoints(pt).Elevation.Equals(SAPoints(pointIndex).Elevation))) Then
                If SAPoints(pointIndex).GranShA = True Then SAPoints(pt).GranShA = True
                If SAPoints(pointIndex).GranShB = True Then SAPoints(pt).GranShB = True
                If SAPoints(pointIndex).IsDatum = True Then SAPoints(pt).IsDatum = True
                If SAPoints(pointIndex).IsTop = True Then SAPoints(pt).IsTop = True
                SAPoints(pointIndex).Surface = BCCommon.bcSurfaceType.kNone
                Exit For
            End If
        Next
        ' Above 1.01 every point is added, with hidden ones marked IsHidden, so all 18 entries get
        ' a Point. Otherwise only visible points are added.
        If Val(sVersion) > 1.01 Then
            oCorridorAddedPoints(pointIndex) = oCorridorPoints.Add(SAPoints(pointIndex).Offset, SAPoints(pointIndex).Elevation, sCallOutCode)
            oCorridorAddedPoints(pointIndex).IsHidden = (SAPoints(pointIndex).Surface).Equals(BCCommon.bcSurfaceType.kNone)
        Else
            If Not (SAPoints(pointIndex).Surface).Equals(BCCommon.bcSurfaceType.kNone) Then
                oCorridorAddedPoints(pointIndex) = oCorridorPoints.Add(SAPoints(pointIndex).Offset, SAPoints(pointIndex).Elevation, sCallOutCode)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the index itself if that point is visible. Otherwise it returns the lowest-numbered
    ''' visible point at exactly the same position, or the index unchanged if there is none, so
    ''' links connect to the Point that is actually shown.
    ''' </summary>
    Private Function GetAlternate(ByRef ptIndex As Integer) As Integer
        Dim iAlternate As Integer
        iAlternate = ptIndex

        If Not ((SAPoints(ptIndex).Surface).Equals(BCCommon.bcSurfaceType.kNone)) Then
            Return iAlternate
        End If
        For zz As Integer = 0 To SAPoints.GetUpperBound(0)
            If Not ((SAPoints(zz).Surface).Equals(BCCommon.bcSurfaceType.kNone)) AndAlso SAPoints(zz).Offset = SAPoints(ptIndex).Offset AndAlso SAPoints(zz).Elevation = SAPoints(ptIndex).Elevation Then
                iAlternate = zz
                Exit For
            End If
        Next

        Return iAlternate

    End Function
    ''' <summary>
    ''' Creates or extends link linkIndex between two points, resolving hidden endpoints through
    ''' GetAlternate. It then picks a top code and a datum code from the endpoint flags, and IsDatum
    ''' forces datum and subgrade codes. Both endpoints must already have been added by
    ''' AddCorridorPoint.
    ''' </summary>
    Private Sub AddCorridorLink(ByVal ptIndex1 As Integer, ByVal ptIndex2 As Integer, ByRef linkIndex As Integer, Optional ByVal Hide As Boolean = False, Optional ByVal IsDatum As Boolean = False)

        Dim sTopCode As String
        Dim sDapCode As String
        Dim iSurfTop As BCCommon.bcSurfaceType
        Dim iSurfDat As BCCommon.bcSurfaceType

        iSurfTop = BCCommon.bcSurfaceType.kNone
        iSurfDat = BCCommon.bcSurfaceType.kNone

        If (SAPoints(ptIndex1).Surface).Equals(BCCommon.bcSurfaceType.kNone) Then
            ptIndex1 = GetAlternate(ptIndex1)
        End If

        If (SAPoints(ptIndex2).Surface).Equals(BCCommon.bcSurfaceType.kNone) Then
            ptIndex2 = GetAlternate(ptIndex2)
        End If

        ' Rules are tried in order and the first match wins: same surface, both in shoulder A, the
        ' shoulder edge link 17 from point 6 to 2, both in shoulder B, then fixed point pairs near
        ' the origin.
        If IsDatum Then
            iSurfTop = BCCommon.bcSurfaceType.kDatum
            iSurfDat = BCCommon.bcSurfaceType.kSubgrade
        Else
            ' if both points have the same surface type then keep the link the same without code switch
            If SAPoints(ptIndex1).Surface = SAPoints(ptIndex2).Surface Then
                ' if both are top surface then top link for both
                If SAPoints(ptIndex1).IsTop And SAPoints(ptIndex2).IsTop Then
                    iSurfTop = BCCommon.bcSurfaceType.kTop
                    iSurfDat = SAPoints(ptIndex1).Surface
                    ' if both are datum but not top then a datum to datum link
                ElseIf SAPoints(ptIndex1).IsDatum And SAPoints(ptIndex2).IsDatum Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kSubgrade
                Else
                    ' if both are not top links then keep the code the same
                    iSurfTop = SAPoints(ptIndex1).Surface
                End If
                ' if surfaces are granular shoulder A then keep the shoulder code
            ElseIf SAPoints(ptIndex1).GranShA And SAPoints(ptIndex2).GranShA Then
                ' if both are top links then keep shoulder surface code
                If SAPoints(ptIndex1).IsTop And SAPoints(ptIndex2).IsTop Then
                    iSurfTop = BCCommon.bcSurfaceType.kTop
                    iSurfDat = BCCommon.bcSurfaceType.kGranSA
                    ' if both are datum then keep the shoulder surface code
                ElseIf SAPoints(ptIndex1).IsDatum And SAPoints(ptIndex2).IsDatum Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kGranSA
                Else
                    iSurfTop = BCCommon.bcSurfaceType.kGranSA
                End If
                ' link from granular shoulder B to A at the shoulder edge
            ElseIf SAPoints(ptIndex1).GranShB And SAPoints(ptIndex2).GranShA And ptIndex1 = 6 And ptIndex2 = 2 And linkIndex = 17 Then
                ' if both are top links then keep shoulder surface code
                If SAPoints(ptIndex1).IsTop And SAPoints(ptIndex2).IsTop Then
                    iSurfTop = BCCommon.bcSurfaceType.kTop
                    iSurfDat = BCCommon.bcSurfaceType.kGranSA
                    ' if both are datum then keep the shoulder surface code
                ElseIf SAPoints(ptIndex1).IsDatum And SAPoints(ptIndex2).IsDatum Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kGranSA
                Else
                    iSurfTop = BCCommon.bcSurfaceType.kGranSA
                End If
                ' if surfaces are granular shoulder B then keep the shoulder code
            ElseIf SAPoints(ptIndex1).GranShB And SAPoints(ptIndex2).GranShB Then
                ' if both are top links then keep shoulder surface code
                If SAPoints(ptIndex1).IsTop And SAPoints(ptIndex2).IsTop Then
                    iSurfTop = BCCommon.bcSurfaceType.kTop
                    iSurfDat = BCCommon.bcSurfaceType.kGranSB
                    ' if both are datum then keep the shoulder surface code
                ElseIf SAPoints(ptIndex1).IsDatum And SAPoints(ptIndex2).IsDatum Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kGranSB
                Else
                    iSurfTop = BCCommon.bcSurfaceType.kGranSB
                End If
                ' if last link to datum then force codes same
            ElseIf ptIndex2 = 1 AndAlso SAPoints(3).Offset <> SAPoints(1).Offset Then
                iSurfTop = BCCommon.bcSurfaceType.kDatum
                iSurfDat = BCCommon.bcSurfaceType.kSubgrade
            ElseIf ptIndex1 = 3 AndAlso SAPoints(5).Offset <> SAPoints(3).Offset Then
                iSurfTop = BCCommon.bcSurfaceType.kDatum
                iSurfDat = BCCommon.bcSurfaceType.kSubgrade
            ElseIf (ptIndex1 = 5 AndAlso ptIndex2 = 7) OrElse (ptIndex1 = 7 AndAlso ptIndex2 = 5) Then
                ' An inner edge link between points 5 and 7, 7 and 9, or 9 and 11 becomes a datum
                ' link when the named inner point (5, 9 or 11) has moved off the origin offset.
                ' Otherwise its kNone codes are kept.
                If SAPoints(5).Offset <> SAPoints(1).Offset Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kSubgrade
                End If
            ElseIf (ptIndex1 = 9 AndAlso ptIndex2 = 7) OrElse (ptIndex1 = 7 AndAlso ptIndex2 = 9) Then
                If SAPoints(9).Offset <> SAPoints(1).Offset Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kSubgrade
                End If
            ElseIf (ptIndex1 = 9 AndAlso ptIndex2 = 11) OrElse (ptIndex1 = 11 AndAlso ptIndex2 = 9) Then
                If SAPoints(11).Offset <> SAPoints(1).Offset Then
                    iSurfTop = BCCommon.bcSurfaceType.kDatum
                    iSurfDat = BCCommon.bcSurfaceType.kSubgrade
                End If
            End If
        End If

        'Only add a second code if OK to add
        sTopCode = BCCommon.GetBCLaneCodes(iSurfTop, BCCommon.bcCodesType.kSurface)
        sDapCode = BCCommon.GetBCLaneCodes(iSurfDat, BCCommon.bcCodesType.kSurface)

        ' The first call for an id creates the link with the top code and adds the datum code when
        ' that is non-empty and different. If there is no top code and Hide is set, it adds
        ' HideLink instead. Later calls with the same id only add codes the link lacks, so the
        ' endpoints from the first call are kept.
        If LinksAdded(linkIndex) = False Then
            Dim oLk(1) As Point
            oLk(0) = oCorridorAddedPoints(ptIndex1)
            oLk(1) = oCorridorAddedPoints(ptIndex2)
            oCorridorAddedLinks(linkIndex) = oCorridorLinks.Add(oLk, sTopCode)
            'Add datum surface if required
            If (String.IsNullOrEmpty(sDapCode)).Equals(False) And sDapCode.Equals(sTopCode).Equals(False) Then
                oCorridorAddedLinks(linkIndex).Codes.Add(sDapCode)
            ElseIf sTopCode = "" And Hide = True Then
                oCorridorAddedLinks(linkIndex).Codes.Add("HideLink")
            End If
            LinksAdded(linkIndex) = True
        Else
            'Add codes to the existing link
            If (String.IsNullOrEmpty(sTopCode)).Equals(False) And (oCorridorAddedLinks(linkIndex).Codes.Contains(sTopCode)).Equals(False) Then
                oCorridorAddedLinks(linkIndex).Codes.Add(sTopCode)
            End If
            If (String.IsNullOrEmpty(sDapCode)).Equals(False) And (oCorridorAddedLinks(linkIndex).Codes.Contains(sDapCode)).Equals(False) Then
                oCorridorAddedLinks(linkIndex).Codes.Add(sDapCode)
            End If
            If Hide AndAlso oCorridorAddedLinks(linkIndex).Codes.Count = 0 Then
                oCorridorAddedLinks(linkIndex).Codes.Add("HideLink")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts ids up to the first token whose Val is not positive, then builds the shape from the
    ''' stored links in list order. For example, "1,11,3,10,0,0,0,0" gives four links, and "2,3,,0"
    ''' stops at the empty token after two.
    ''' </summary>
    Private Sub AddCorridorShape(ByVal linkIndexes As String(), ByVal MaterialName As String)
        Dim linkList() As Link
        Dim iCount As Integer = 0
        For i As Integer = 0 To UBound(linkIndexes) Step 1
            If Val(linkIndexes(i)) <= 0 Then
                Exit For
            End If
            iCount = iCount + 1
        Next i
        ReDim linkList(iCount - 1)
        For i As Integer = 0 To iCount - 1 Step 1
            linkList(i) = oCorridorAddedLinks(Val(linkIndexes(i)))
        Next

        oCorridorShapes.Add(linkList, MaterialName)
    End Sub
    ''' <summary>
    ''' Maps a point number to a toggle position: 13 to 5, 14 to 6, 5 to 7 and 15 to 8. Other points
    ''' from 6 up map to their number plus 3 (for example 10 to 13), and points 1 to 4 map to
    ''' themselves.
    ''' </summary>
    Private Function TogglePos(ByVal PointNum As Integer) As Integer
        'Calculate position in sPointLabelToggles for a specific point shot
        If PointNum = 13 Then     'AC Limit
            TogglePos = 5
        ElseIf PointNum = 14 Then     'SB repeat
            TogglePos = 6
        ElseIf PointNum = 5 Then      'SG
            TogglePos = 7
        ElseIf PointNum = 15 Then     'SB
            TogglePos = 8
        ElseIf PointNum >= 6 Then
            TogglePos = PointNum + 3
        Else
            TogglePos = PointNum
        End If
    End Function
    ''' <summary>
    ''' Copies the staggered position at index iStagger into point iPoint. The array parameter is
    ''' ByVal but still refers to the caller's array, so the change lands in the SAPoints table that
    ''' was passed in.
    ''' </summary>
    Private Sub StaggerPoint(ByVal iPoint As Integer, ByVal iStagger As Integer, ByVal SAPoints() As SAPointType, ByVal staggerOffsets() As Double, ByVal staggerElevations() As Double)
        SAPoints(iPoint).Offset = staggerOffsets(iStagger)
        SAPoints(iPoint).Elevation = staggerElevations(iStagger)
    End Sub
End Class
