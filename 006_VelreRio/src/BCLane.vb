' Defines a corridor subassembly that draws one lane as a stack of up to five material layers (two
' pavement, three granular) above a datum line, with optional staggered granular edges and sloped
' side faces. The base-class hooks register the targets, inputs and outputs, and DrawImplement
' does the work: it reads and checks the inputs, takes width and slopes from fixed values, targets
' or alignment superelevation, computes every corner into Offset/Elev arrays indexed by point
' number, then creates points, surface links, side links and shapes in that order.
' AddCorridorPoint, AddCorridorLink and AddCorridorShape share state through class fields set
' during the draw (the created point and link arrays, MaterialsRequired, TopSurface/BotSurface,
' AltPoint/AltLink, iDirection and the stagger values), so each stage needs the earlier ones
' finished. The draw ends by setting axis-of-rotation data and writing the resolved inputs back to
' the corridor state.
Imports System.Math
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.SettingsServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices.Styles

''' <summary>
''' Point numbers used throughout: 1-2 are the inside and outside top of the lane, and each
''' following pair 3-4, 5-6, 7-8, 9-10 and 11-12 is the bottom of Pave1, Pave2, Gran1, Gran2 and
''' Gran3 in turn, odd numbers inside and even outside; 13-15 are staggered corner points on the
''' tops of Gran1, Gran2 and Gran3, and 0 is scratch space for the far end of slope lines.
''' </summary>
Public Class BCLane
    Inherits SATemplate

    ''' <summary>
    ''' Collections of the corridor state, captured near the end of DrawImplement; the Add helpers
    ''' write through them, so they must be assigned before the first AddCorridorPoint call.
    ''' </summary>
    Private oCorridorPoints As PointCollection
    Private oCorridorLinks As LinkCollection
    Private oCorridorShapes As ShapeCollection
    ''' <summary>
    ''' Created points stored by point number (index 0 is never filled); AddCorridorLink walks this
    ''' array in steps of two to skip layers whose points were never added.
    ''' </summary>
    Private oCorridorAddedPoints(15) As Autodesk.Civil.DatabaseServices.Point
    ''' <summary>
    ''' Created links by link number: 1-5 are the tops of Pave1 to Gran3, 6 the datum, 7-16 the
    ''' inside (odd) and outside (even) side links of each layer, and 17-19 the second segments of
    ''' the Gran1 to Gran3 top links when a stagger corner splits them.
    ''' </summary>
    Private oCorridorAddedLinks(19) As Link
    ''' <summary>
    ''' Indexed 1-6 for Pave1, Pave2, Gran1, Gran2, Gran3 and the datum; a layer is required only
    ''' when its depth is positive, the datum always. The index equals the number of that layer's
    ''' top link, which AddCorridorLink and AddCorridorShape rely on when they test a link number
    ''' against this array.
    ''' </summary>
    Private MaterialsRequired(6) As Boolean

    ''' <summary>
    ''' Surface of the first present layer and of the bottom of the lowest present layer;
    ''' AddCorridorPoint and AddCorridorLink compare against these to give top or datum/subgrade
    ''' codes in place of the layer's own code.
    ''' </summary>
    Private TopSurface As BCCommon.bcSurfaceType
    Private BotSurface As BCCommon.bcSurfaceType

    Private Const SASName As String = "BCLane"

    'Defaults for Input parameters
    Private Const SideDefault As Integer = 0
    Private Const WidthDefault As Double = 3.6
    Private Const DefaultSlopeDefault As Double = -0.02
    Private Const Pave1DepthDefault As Double = 0.1
    Private Const Pave2DepthDefault As Double = 0.0
    Private Const Gran1DepthDefault As Double = 0.15
    Private Const Gran2DepthDefault As Double = 0.15
    Private Const Gran3DepthDefault As Double = 0.3
    Private Const UseSuperelevationDefault As Integer = 0
    Private Const SlopeDirectionDefault As Integer = 0
    Private Const SupportAORDefault As Integer = 1
    Private Const SupportAORCrownDefault As Integer = 1
    Private Const GradeLabelDefault As Integer = 1
    Private Const InsidePointCodeDefault As Integer = 1
    Private Const OutsidePointCodeDefault As Integer = 3
    ''' <summary>
    ''' One Y/N character per point number starting at point 1, so the default labels only point 2.
    ''' </summary>
    Private Const PointLabelTogglesDefault As String = "NY"
    Private Const SubgradeDefaultSlopeDefault As Double = -0.03
    Private Const SubgradeSuperelevationDefault As Integer = 3
    Private Const SubgradeUseSuperelevationDefault As Integer = 0
    Private Const StaggerModeDefault As Integer = 0
    Private Const StaggerGran1OffsetDefault As Double = 0.0
    Private Const StaggerGran2OffsetDefault As Double = 0.0
    Private Const StaggerGran3OffsetDefault As Double = 0.0
    ''' <summary>
    ''' 1e8 is the "no edge slope" value: the draw code compares against it exactly, a line at this
    ''' slope is vertical, and a depth divided by it gives a negligible width.
    ''' </summary>
    Private Const StaggerPaveSlopeDefault As Double = 100000000.0
    Private Const StaggerGranSlopeDefault As Double = 100000000.0
    Private Const StaggerOpposingSlopeDefault As Double = 100000000.0

    ''' <summary>
    ''' Identity map from point number to point number, except that a layer-top point that has a
    ''' stagger corner maps to 13, 14 or 15; DrawImplement resets it at the start of every draw.
    ''' </summary>
    Private AltPoint(15) As Integer
    ''' <summary>
    ''' Identity map from link number, except that AddCorridorLink maps links 3-5 to 17-19 when it
    ''' splits them.
    ''' </summary>
    Private AltLink(19) As Integer
    ''' <summary>
    ''' Stagger offsets of the Gran1 to Gran3 tops, measured from the stagger-side edge;
    ''' DrawImplement forces their sign to match the stagger mode, positive for kInside and negative
    ''' for kOutside.
    ''' </summary>
    Private vGran1Offset As Double
    Private vGran2Offset As Double
    Private vGran3Offset As Double
    ''' <summary>
    ''' Edge slopes as rise over run for the pavement faces, the granular faces and the face on the
    ''' opposite side; 1e8 means not set.
    ''' </summary>
    Private vPaveEdgeSlope As Double
    Private vGranEdgeSlope As Double
    Private vOpposingEdgeSlope As Double
    ''' <summary>
    ''' 0 is off, 1 staggers from the inside edge, 2 from the outside edge; DrawImplement sets it
    ''' back to 0 when nothing is set or the offsets do not fit in the width.
    ''' </summary>
    Private vStaggerMode As Long
    ''' <summary>
    ''' Either 1 or -1; flipped after each present layer so successive links are created with their
    ''' endpoints in opposite order, which lets each shape's links run head to tail (see
    ''' AddCorridorShape).
    ''' </summary>
    Private iDirection As Integer
    ''' <summary>
    ''' Sized from the highest values of the surface-type and code-type enums.
    ''' </summary>
    Private BCLaneCodes(BCCommon.EnumMax(GetType(BCCommon.bcSurfaceType)), BCCommon.EnumMax(GetType(BCCommon.bcCodesType))) As String

    ''' <summary>
    ''' Maps a point number to the stagger offset of the granular layer whose top it lies on: 5-6
    ''' give Gran1, 7-8 Gran2, 9-10 Gran3, and any other number gives 0. For example 8 falls in the
    ''' 7-8 band and returns vGran2Offset.
    ''' </summary>
    Private Function GetGranOffset(pointIndex As Integer) As Double
        GetGranOffset = 0.0
        If pointIndex < 5 Or pointIndex > 10 Then Exit Function
        If pointIndex > 8 Then
            GetGranOffset = vGran3Offset
        ElseIf pointIndex > 6 Then
            GetGranOffset = vGran2Offset
        Else
            GetGranOffset = vGran1Offset
        End If
    End Function

    ''' <summary>
    ''' Mirror of GetGranOffset with the same bands; numbers outside 5-10 change nothing.
    ''' </summary>
    Private Sub SetGranOffset(pointIndex As Integer, Offset As Double)
        If pointIndex < 5 Or pointIndex > 10 Then Exit Sub
        If pointIndex > 8 Then
            vGran3Offset = Offset
        ElseIf pointIndex > 6 Then
            vGran2Offset = Offset
        Else
            vGran1Offset = Offset
        End If
    End Sub

    ''' <summary>
    ''' Implement the getLogicalNamesImplement function
    ''' This function tells AutoCAD Civil 3D the targets that this subassembly can use
    ''' </summary>

    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        'The parameter sets that consist of user input parameters and computed parameters
        'are parts of the corridorState object. These are the parameter sets that are
        'automatically inherited from the previous subassembly. The inherited parameters
        'should not be shown in the output parameters list. If any new parameters are added
        'by this subassembly, they should be appended to the inherited parameters.
        'Anything that is appended to the inherited parameter list corresponds to a
        'new parameter.
        Dim oParamLong As ParamLong

        ' Lane Width and the three Gran offsets, added with 4, are read back in DrawImplement from
        ' the offset-target collection, and Lane Outside Elevation, added with 5, from the
        ' elevation-target collection; a name with no mapped target makes that read throw, which
        ' DrawImplement catches.
        With corridorState.ParamsLong
            oParamLong = .Add("Lane Width", 4)
            oParamLong.DisplayName = "Lane Width"
            oParamLong = .Add("Lane Outside Elevation", 5)
            oParamLong.DisplayName = "Lane Outside Elevation"
            oParamLong = .Add("Subgrade Alignment", 4)
            oParamLong.DisplayName = "Subgrade Alignment"
            oParamLong = .Add("Gran1 Offset", 4)
            oParamLong.DisplayName = "Gran1 Offset"
            oParamLong = .Add("Gran2 Offset", 4)
            oParamLong.DisplayName = "Gran2 Offset"
            oParamLong = .Add("Gran3 Offset", 4)
            oParamLong.DisplayName = "Gran3 Offset"
        End With
    End Sub

    ''' <summary>
    ''' Implement the getInputParametersImplement function
    ''' </summary>

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim pdc As ParamDoubleCollection = corridorState.ParamsDouble
        Dim plc As ParamLongCollection = corridorState.ParamsLong
        Dim psc As ParamStringCollection = corridorState.ParamsString
        ' Each name here must match the string DrawImplement passes to GetParameter, or the draw
        ' quietly falls back to the default constant.
        plc.Add("Side", SideDefault)
        pdc.Add("Width", WidthDefault)
        pdc.Add("DefaultSlope", DefaultSlopeDefault)
        pdc.Add("Pave1Depth", Pave1DepthDefault)
        pdc.Add("Pave2Depth", Pave2DepthDefault)
        pdc.Add("Gran1Depth", Gran1DepthDefault)
        pdc.Add("Gran2Depth", Gran2DepthDefault)
        pdc.Add("Gran3Depth", Gran3DepthDefault)
        plc.Add("UseSuperelevation", UseSuperelevationDefault)
        plc.Add("SlopeDirection", SlopeDirectionDefault)
        plc.Add("SupportAOR", SupportAORDefault)
        plc.Add("SupportAORCrown", SupportAORDefault)
        plc.Add("GradeLabel", GradeLabelDefault)
        plc.Add("InsidePointCode", InsidePointCodeDefault)
        plc.Add("OutsidePointCode", OutsidePointCodeDefault)
        psc.Add("PointLabelToggles", PointLabelTogglesDefault)
        pdc.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        plc.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
        plc.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)
        ' The stagger inputs default to the 1e8 slope value and zero offsets, which leave stagger
        ' inactive even when StaggerMode is set, because DrawImplement then finds no slope mode on
        ' either side and resets the mode to 0.
        plc.Add("StaggerMode", StaggerModeDefault)
        pdc.Add("PaveEdgeSlope", StaggerPaveSlopeDefault)
        pdc.Add("GranEdgeSlope", StaggerGranSlopeDefault)
        pdc.Add("OpposingEdgeSlope", StaggerOpposingSlopeDefault)
        pdc.Add("Gran1Offset", StaggerGran1OffsetDefault)
        pdc.Add("Gran2Offset", StaggerGran2OffsetDefault)
        pdc.Add("Gran3Offset", StaggerGran3OffsetDefault)
    End Sub

    ''' <summary>
    ''' Implement the getOutputParametersImplement function
    ''' This function is used to display any values you wish to show on the Subassembly Properties
    ''' dialog or Feature Line Properties dialog
    ''' </summary>

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        'Add any output parameters to the corridorState object
        'Output parameters are the parameters shown by CorridorProperties - Parameters
        'The output parameters cannot be edited by the user and are used to state the results
        'of the subassembly from the domain and calculations
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble

        ' Registers the outputs with default values so they exist before any draw; DrawImplement
        ' later overwrites the same names through this helper with computed values.
        ParamUpdate_Double(oParamsDouble, "Lane Width", WidthDefault, 100)
        ParamUpdate_Double(oParamsDouble, "Lane Crossfall", DefaultSlopeDefault, 101)
        ParamUpdate_Double(oParamsDouble, "Last Depth", Gran3DepthDefault, 102)
        ParamUpdate_Double(oParamsDouble, "Subgrade Crossfall", SubgradeDefaultSlopeDefault, 103)
        ParamUpdate_Double(oParamsDouble, "Lane Offset", WidthDefault, 104)
    End Sub

    ''' <summary>
    ''' Output names drop their spaces before the prefix, so "Lane Width" is stored as "oLaneWidth"
    ''' while "Lane Width" stays the display name; Add is called on every draw, so calling it again
    ''' with the same name is how DrawImplement refreshes the value.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        'If the parameter doesn't exist then create a parameter of this name
        Dim oParam As ParamDouble = Nothing

        'Create Double parameter's with actual parameter names prefixed with "o" for legacy support
        oParam = oParamsDouble.Add("o" & Name.Replace(" ", ""), Value)
        'Then set it's display name, calculated access setting, text format type and display order based on parameter name
        If oParam IsNot Nothing Then
            oParam.DisplayName = Name
            oParam.Access = CType(2, ParamAccessType)

            ' Crossfall is tested before Slope, so a name containing both words takes the
            ' crossfall format.
            If Name.Contains("Crossfall") Then
                oParam.TypeInfo = CType(9, TypeInfoDouble)
            ElseIf Name.Contains("Slope") Then
                oParam.TypeInfo = CType(10, TypeInfoDouble)
            Else
                oParam.TypeInfo = CType(0, TypeInfoDouble)
            End If

            oParam.DisplayOrder = CUShort(DisplayOrder)
        End If
    End Sub

    ''' <summary>
    ''' Reads a named value through a late-bound Value call on whichever parameter collection is
    ''' passed, which needs Option Strict Off; any exception, such as a name that is not present,
    ''' returns the supplied default. Callers convert the result with CLng, CDbl or CStr.
    ''' </summary>
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object) As Object
        Dim vResult As Object = vDefault

        Try
            vResult = oParams.Value(sParamID)
        Catch
            vResult = vDefault
        End Try

        Return vResult
    End Function

    ''' <summary>
    ''' Draws the lane from the corridor state at the current station; any early Exit Sub leaves the
    ''' station without geometry and with a recorded warning or error, and all of those exits happen
    ''' before the first point is created.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        'setup transaction manager
        Dim oTransactionManager As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager

        'setup collection variables
        Dim oParamsElevationTarget As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim oParamsOffsetTarget As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString

        'Setup variables for the variables in the UI.
        '   These variables have default values to use in case of domain or other errors.
        '   Each call to GetParameter uses the named parameter from the drop down.  If that cannot
        '   be obtained then the default is assigned.
        Dim Side As Long = CLng(GetParameter(oParamsLong, "Side", SideDefault))
        Dim Width As Double = CDbl(GetParameter(oParamsDouble, "Width", WidthDefault))
        Dim DefaultSlope As Double = CDbl(GetParameter(oParamsDouble, "DefaultSlope", DefaultSlopeDefault))
        Dim Pave1Depth As Double = CDbl(GetParameter(oParamsDouble, "Pave1Depth", Pave1DepthDefault))
        Dim Pave2Depth As Double = CDbl(GetParameter(oParamsDouble, "Pave2Depth", Pave2DepthDefault))
        Dim Gran1Depth As Double = CDbl(GetParameter(oParamsDouble, "Gran1Depth", Gran1DepthDefault))
        Dim Gran2Depth As Double = CDbl(GetParameter(oParamsDouble, "Gran2Depth", Gran2DepthDefault))
        Dim Gran3Depth As Double = CDbl(GetParameter(oParamsDouble, "Gran3Depth", Gran3DepthDefault))
        Dim UseSuperelevation As Long = CLng(GetParameter(oParamsLong, "UseSuperelevation", UseSuperelevationDefault))
        Dim SlopeDirection As Long = CLng(GetParameter(oParamsLong, "SlopeDirection", SlopeDirectionDefault))
        Dim SupportAOR As Long = CLng(GetParameter(oParamsLong, "SupportAOR", SupportAORDefault))
        Dim SupportAORCrown As Long = CLng(GetParameter(oParamsLong, "SupportAORCrown", SupportAORCrownDefault))
        Dim GradeLabel As Long = CLng(GetParameter(oParamsLong, "GradeLabel", GradeLabelDefault))
        Dim InsidePointCode As Long = CLng(GetParameter(oParamsLong, "InsidePointCode", InsidePointCodeDefault))
        Dim OutsidePointCode As Long = CLng(GetParameter(oParamsLong, "OutsidePointCode", OutsidePointCodeDefault))
        ' The stagger values go into fields rather than locals because GetGranOffset,
        ' SetGranOffset and AddCorridorLink read them.
        vStaggerMode = CLng(GetParameter(oParamsLong, "StaggerMode", StaggerModeDefault))
        vPaveEdgeSlope = CDbl(GetParameter(oParamsDouble, "PaveEdgeSlope", StaggerPaveSlopeDefault))
        vGranEdgeSlope = CDbl(GetParameter(oParamsDouble, "GranEdgeSlope", StaggerGranSlopeDefault))
        vOpposingEdgeSlope = CDbl(GetParameter(oParamsDouble, "OpposingEdgeSlope", StaggerOpposingSlopeDefault))
        vGran1Offset = CDbl(GetParameter(oParamsDouble, "Gran1Offset", StaggerGran1OffsetDefault))
        vGran2Offset = CDbl(GetParameter(oParamsDouble, "Gran2Offset", StaggerGran2OffsetDefault))
        vGran3Offset = CDbl(GetParameter(oParamsDouble, "Gran3Offset", StaggerGran3OffsetDefault))
        Dim PointLabelToggles As String = CStr(GetParameter(oParamsString, "PointLabelToggles", PointLabelTogglesDefault))
        Dim SubgradeDefaultSlope As Double = CDbl(GetParameter(oParamsDouble, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault))
        Dim SubgradeSuperelevation As Long = CLng(GetParameter(oParamsLong, "SubgradeSuperelevation", SubgradeSuperelevationDefault))
        Dim SubgradeUseSuperelevation As Long = CLng(GetParameter(oParamsLong, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault))

        ' Set when a stagger target supplies Gran2 or Gran3, so the increment rule further down
        ' does not overwrite a targeted value.
        Dim bAddedGran2Offset As Boolean = False
        Dim bAddedGran3Offset As Boolean = False
        Dim bAlternateOffsetDefined As Boolean = False

        ' Called before any GetBCLaneCodes lookup in this draw.
        Call BCCommon.SetBCLaneCodes()

        Dim tempVerStr As String = Utilities.GetVersion(corridorState)

        'Ensure that the values match the size of the PointLabelToggle string
        If PointLabelToggles.Length < UBound(oCorridorAddedPoints) Then
            PointLabelToggles &= StrDup(UBound(oCorridorAddedPoints) - PointLabelToggles.Length, "N"c)
        End If

        ' Keeps the 1e8 value unless the stagger width check below computes a real one.
        Dim AddedEdgeSlope As Double = 100000000.0
        ' Negative width or depths are reported as errors and replaced by their defaults rather
        ' than stopping the draw; zero values pass here and are caught by the no-width and
        ' no-depth checks.
        If Width < 0 Then
            Call Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Width", SASName)
            Width = WidthDefault
        End If

        If Pave1Depth < 0 Then
            Call Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Pave1Depth", SASName)
            Pave1Depth = Pave1DepthDefault
        End If

        If Pave2Depth < 0 Then
            Call Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Pave2Depth", SASName)
            Pave2Depth = Pave2DepthDefault
        End If

        If Gran1Depth < 0 Then
            Call Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Gran1Depth", SASName)
            Gran1Depth = Gran1DepthDefault
        End If

        If Gran2Depth < 0 Then
            Call Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Gran2Depth", SASName)
            Gran2Depth = Gran2DepthDefault
        End If

        If Gran3Depth < 0 Then
            Call Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Gran3Depth", SASName)
            Gran3Depth = Gran3DepthDefault
        End If

        Dim Gran2_Edge_Offset, Gran3_Edge_Offset As Double

        ' When the version string parses above 1.01, the Gran2 and Gran3 inputs are saved now,
        ' before targets can replace the fields, and later become increments over the layer above.
        ' Val reads only the leading number, so a string that does not start with a number gives 0
        ' and skips this.
        If Val(tempVerStr) > 1.01 Then
            Gran2_Edge_Offset = vGran2Offset
            Gran3_Edge_Offset = vGran3Offset
            bAlternateOffsetDefined = True
        End If

        ' bUseGradeTarget is used with opposite senses: for the width target it is True when no
        ' target was found, in the stagger loop True when one was.
        Dim oSideSlopeTarget As WidthOffsetTarget = Nothing
        Dim bUseGradeTarget As Boolean = True

        'set direction multiplier
        Dim Direction As Double = 1.0
        ' Side 1 lays the lane out toward decreasing offsets; every offset computed below is
        ' multiplied by Direction, and Side 1 is also what flips the width-target check.
        If Side = 1 Then Direction = -1.0

        'set slope direction multiplier
        Dim SlopeDirMultiplier As Double = 1.0
        ' SlopeDirection 1 reverses the sign of both the lane and subgrade slopes, so a default of
        ' -0.02 becomes +0.02.
        If SlopeDirection.Equals(1) Then SlopeDirMultiplier = -1.0

        Dim oAlignment As Alignment = Nothing
        Dim oAlignmentId As ObjectId = Nothing
        Dim oPoint As New PointInMem
        ' Fills the baseline alignment id and the inside point (station, offset, elevation) from
        ' which all targets and the lane's outside point are measured.
        Utilities.GetAlignmentAndOrigin(corridorState, oAlignmentId, oPoint)

        ' Assigning Nothing to a Double gives 0. This keeps the superelevation slope before the
        ' slope-direction sign is applied, for SetAxisOfRotationInformation at the end.
        Dim dStationAORDerivedFromSuperelevation As Double = Nothing
        Dim superDerivedAOR As Boolean = False
        ' Stays at this value when UseSuperelevation has no case below, the same value that case 4
        ' sets.
        Dim AORSECT As SuperelevationCrossSegmentType = CType(257, SuperelevationCrossSegmentType)

        Dim dSubgradeSlope As Double = SubgradeDefaultSlopeDefault

        Dim OuterOffset As Double
        Dim dOffsetElevation As Double
        Dim Slope As Double

        ' In Mode 1 no targets or superelevation are read: the fixed slopes are used, and the
        ' width and depth checks run first.
        If corridorState.Mode = 1 Then
            'Skip if Width is zero or no layer has depth
            If Width = 0.0 Then
                Call Utilities.RecordWarning(corridorState, CType(0, CorridorError), "Lane has no width", SASName)
                Exit Sub
            ElseIf Pave1Depth + Pave2Depth + Gran1Depth + Gran2Depth + Gran3Depth = 0.0 Then
                Call Utilities.RecordWarning(corridorState, CType(0, CorridorError), "Lane materials have no depth", SASName)
                Exit Sub
            End If

            'set slope direction multiplier + subgrade slope
            Slope = DefaultSlope * SlopeDirMultiplier
            ' SubgradeSuperelevation 0 ties the subgrade to the lane slope; any other value uses
            ' the subgrade default with the same direction sign.
            If SubgradeSuperelevation = 0 Then
                ' No subgrade super: subgrade slope = lane slope
                dSubgradeSlope = Slope
            Else
                dSubgradeSlope = SubgradeDefaultSlope * SlopeDirMultiplier
            End If
        Else

            'Get the width of the subassembly from the target associated with the lane's outside point
            Try
                ' Value throws when no offset target is mapped to Lane Width; the catch keeps the
                ' input width.
                oSideSlopeTarget = oParamsOffsetTarget.Value("Lane Width")
                bUseGradeTarget = False
            Catch
                ' No width target. Using drop down/palette width
            End Try

            'Use width target if it exists
            If Not bUseGradeTarget Then
                Dim tgFromO1 As Double = Nothing, tgFromE1 As Double = Nothing
                ' Example: inside offset 3.5 on the right side (Side 0) and a target at 7.1 give
                ' Width 3.6; a target at 3.0 lies inside the lane and stops the draw with an
                ' error, and a target at exactly 3.5 gives zero width, which the next check turns
                ' into a warning.
                If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, oPoint.Station, oSideSlopeTarget, Utilities.GetSide(Side), OuterOffset, tgFromO1, tgFromE1) Then
                    'Compare to see if target offset is beyond the inside offset
                    If OuterOffset > oPoint.Offset And Side = 1 Or OuterOffset < oPoint.Offset And Side = 0 Then
                        Call Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Lane width target", SASName)
                        Exit Sub
                    ElseIf OuterOffset = oPoint.Offset Then
                        'Width target is the same as the inside offset 
                        Width = 0.0
                    Else

                        Width = Abs(OuterOffset - oPoint.Offset)

                    End If
                Else
                    'Can not use the width target so keep the input width
                    Call Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Lane Width", SASName)
                End If
            End If

            ' Checked again here because a width target may have set Width to 0.
            If Width = 0.0 Then
                Call Utilities.RecordWarning(corridorState, CType(0, CorridorError), "Lane has no width", SASName)
                Exit Sub

            ElseIf Pave1Depth + Pave2Depth + Gran1Depth + Gran2Depth + Gran3Depth = 0.0 Then
                'Skip if no layer has depth
                Call Utilities.RecordWarning(corridorState, CType(0, CorridorError), "Lane materials have no depth", SASName)
                Exit Sub
            End If

            'Does alignment support superelevation?
            If UseSuperelevation = 0 Then
                'No Super
                Slope = DefaultSlope

            Else

                ' Any failure while opening the alignment or reading its cross slope falls back to
                ' DefaultSlope and leaves no superelevation-derived rotation.
                Try
                    oAlignment = CType(oTransactionManager.GetObject(oAlignmentId, OpenMode.ForRead, False), Alignment)
                    ' Set the superelevation crossSegmentType

                    Select Case UseSuperelevation
                        Case 1
                            AORSECT = CType(1, SuperelevationCrossSegmentType)
                        Case 2
                            AORSECT = CType(3, SuperelevationCrossSegmentType)
                        Case 3
                            AORSECT = CType(259, SuperelevationCrossSegmentType)
                        Case 4
                            AORSECT = CType(257, SuperelevationCrossSegmentType)
                        Case 5
                            AORSECT = CType(0, SuperelevationCrossSegmentType)
                        Case 6
                            AORSECT = CType(2, SuperelevationCrossSegmentType)
                        Case 7
                            AORSECT = CType(258, SuperelevationCrossSegmentType)
                        Case 8
                            AORSECT = CType(256, SuperelevationCrossSegmentType)
                    End Select

                    Slope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, AORSECT, True)
                    superDerivedAOR = True

                Catch
                    Slope = DefaultSlope
                    superDerivedAOR = False
                Finally
                    ' Runs on success and on failure, so the kept slope is the superelevation
                    ' value or DefaultSlope, always before the slope-direction sign.
                    dStationAORDerivedFromSuperelevation = Slope
                End Try
            End If

            ' If subgrade alignment super, need to get super #
            If (SubgradeSuperelevation = 2 And oAlignment Is Nothing) Then
                oAlignment = CType(oTransactionManager.GetObject(oAlignmentId, OpenMode.ForRead, False), Alignment)
            End If
            ' The subgrade slope is worked out from unsigned slopes, and then both slopes take the
            ' slope-direction sign together.
            dSubgradeSlope = BCCommon.GetSubgradeSuper(SubgradeSuperelevation, SubgradeUseSuperelevation, Slope, SubgradeDefaultSlope, DefaultSlope, oAlignment, oPoint.Station, corridorState, oTransactionManager, SASName)
            Slope *= SlopeDirMultiplier
            dSubgradeSlope *= SlopeDirMultiplier
            ' The outer Try skips a missing elevation target; the inner one warns when the target
            ' exists but gives no elevation. A found elevation sets both slopes to rise over width
            ' after the direction sign, so it is never reversed: inside elevation 100.0, target
            ' 99.928 and width 3.6 give -0.02. Superelevation-derived rotation is then dropped.
            Try
                Dim etTopElev As SlopeElevationTarget = oParamsElevationTarget.Value("Lane Outside Elevation")
                Try
                    dOffsetElevation = etTopElev.GetElevation(oAlignmentId, oPoint.Station, Utilities.GetSide(Side))
                    Slope = (dOffsetElevation - oPoint.Elevation) / Width
                    dSubgradeSlope = Slope ' if grade target then sub slope = top slope
                    superDerivedAOR = False
                Catch
                    Call Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Lane Outside Elevation", SASName)
                End Try
            Catch

            End Try

            'Check the stagger offset targets
            If vStaggerMode <> 0 Then

                Dim i As Integer = 1

                Do
                    bUseGradeTarget = False
                    Try
                        'This throws an error if a target is not found
                        oSideSlopeTarget = oParamsOffsetTarget.Value(i.ToString("'Gran'0' Offset'"))
                        bUseGradeTarget = True
                    Catch

                    End Try

                    If bUseGradeTarget Then
                        ' Calculate the offset from the given alignment
                        Dim tgFromO1 As Double = Nothing, tgFromE1 As Double = Nothing

                        If Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, oPoint.Station, oSideSlopeTarget, Utilities.GetSide(Side), OuterOffset, tgFromO1, tgFromE1) Then
                            If vStaggerMode = 1 Then
                                OuterOffset = Direction * (OuterOffset - oPoint.Offset)
                            Else
                                OuterOffset = Direction * (Direction * Width - (OuterOffset - oPoint.Offset))
                            End If

                            Select Case i
                                Case 1
                                    vGran1Offset = OuterOffset
                                Case 2
                                    vGran2Offset = OuterOffset
                                    bAddedGran2Offset = True
                                Case 3
                                    vGran3Offset = OuterOffset
                                    bAddedGran3Offset = True
                            End Select
                        Else
                            'Not able to calc offset so keep the input offset
                            Call Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), i.ToString("'Gran'0' Offset'"), SASName)
                        End If
                    End If
                    i += 1
                Loop While i <= 3

            End If
        End If ' End of corridor mode <> 1

        'Set the slope directions of the staggered edges
        Dim InsideSlopeMode As BCCommon.bcFlipType = BCCommon.bcFlipType.kNone
        Dim OutsideSlopeDir As BCCommon.bcFlipType = BCCommon.bcFlipType.kNone

        ' The inside slope mode takes its sign from the first of PaveEdgeSlope, GranEdgeSlope,
        ' Gran1Offset, Gran2Offset and Gran3Offset that is set (slopes differ from 1e8, offsets
        ' from 0): negative gives kOutside, anything else kInside, and kNone when none is set. A
        ' slope of exactly 0 counts as set and gives kInside. Any stagger also cancels
        ' superelevation-derived rotation.
        If vStaggerMode <> 0 Then
            superDerivedAOR = False

            If vPaveEdgeSlope < 0 Then
                InsideSlopeMode = BCCommon.bcFlipType.kOutside
            ElseIf vPaveEdgeSlope = 100000000.0 Then
                If vGranEdgeSlope < 0 Then
                    InsideSlopeMode = BCCommon.bcFlipType.kOutside
                ElseIf vGranEdgeSlope = 100000000.0 Then
                    If vGran1Offset < 0 Then
                        InsideSlopeMode = BCCommon.bcFlipType.kOutside
                    ElseIf vGran1Offset = 0 Then
                        If vGran2Offset < 0 Then
                            InsideSlopeMode = BCCommon.bcFlipType.kOutside
                        ElseIf vGran2Offset = 0 Then
                            If vGran3Offset < 0 Then
                                InsideSlopeMode = BCCommon.bcFlipType.kOutside
                            ElseIf vGran3Offset = 0 Then
                                InsideSlopeMode = BCCommon.bcFlipType.kNone
                            Else
                                InsideSlopeMode = BCCommon.bcFlipType.kInside
                            End If
                        Else
                            InsideSlopeMode = BCCommon.bcFlipType.kInside
                        End If
                    Else
                        InsideSlopeMode = BCCommon.bcFlipType.kInside
                    End If
                Else
                    InsideSlopeMode = BCCommon.bcFlipType.kInside
                End If
            Else
                InsideSlopeMode = BCCommon.bcFlipType.kInside
            End If

            ' The opposite side's mode follows the sign of OpposingEdgeSlope alone, in the same
            ' way.
            If vOpposingEdgeSlope < 0 Then
                OutsideSlopeDir = BCCommon.bcFlipType.kOutside
            ElseIf vOpposingEdgeSlope = 100000000.0 Then
                OutsideSlopeDir = BCCommon.bcFlipType.kNone
            Else
                OutsideSlopeDir = BCCommon.bcFlipType.kInside
            End If

            ' With nothing set on either side, stagger is switched off. Otherwise GranEdgeSlope
            ' and the three offsets are forced to the sign of the inside mode; for kOutside a 1e8
            ' GranEdgeSlope is left positive so later exact comparisons still find it unset.
            ' PaveEdgeSlope keeps its sign.
            If InsideSlopeMode = BCCommon.bcFlipType.kNone And OutsideSlopeDir = BCCommon.bcFlipType.kNone Then
                vStaggerMode = 0
            ElseIf InsideSlopeMode = BCCommon.bcFlipType.kInside Then
                If vGranEdgeSlope < 0 Then vGranEdgeSlope = vGranEdgeSlope * -1.0
                If vGran1Offset < 0 Then vGran1Offset = vGran1Offset * -1.0
                If vGran2Offset < 0 Then vGran2Offset = vGran2Offset * -1.0
                If vGran3Offset < 0 Then vGran3Offset = vGran3Offset * -1.0
            ElseIf InsideSlopeMode = BCCommon.bcFlipType.kOutside Then
                If vGranEdgeSlope > 0 And vGranEdgeSlope < 100000000.0 Then vGranEdgeSlope = vGranEdgeSlope * -1.0
                If vGran1Offset > 0 Then vGran1Offset = vGran1Offset * -1.0
                If vGran2Offset > 0 Then vGran2Offset = vGran2Offset * -1.0
                If vGran3Offset > 0 Then vGran3Offset = vGran3Offset * -1.0
            End If

            ' After the swap the stagger side's mode is InsideSlopeMode in mode 1 and
            ' OutsideSlopeDir in mode 2, which is how StaggerEdge, FlipOutsideSlope and the
            ' increment rule below read them.
            If vStaggerMode = 2 Then
                Call BCCommon.SwapLong(InsideSlopeMode, OutsideSlopeDir)
            End If

            ' A Gran2 or Gran3 value not set by a target becomes an increment on the layer above:
            ' with Gran1Offset 0.2 and both inputs 0.3, a kInside stagger side gives 0.5 and 0.8;
            ' otherwise the increment is subtracted.
            If bAlternateOffsetDefined Then
                'Add Gran2 Offset
                If bAddedGran2Offset.Equals(False) Then
                    If vStaggerMode.Equals(1) AndAlso InsideSlopeMode.Equals(BCCommon.bcFlipType.kInside) Or vStaggerMode.Equals(2) AndAlso OutsideSlopeDir.Equals(BCCommon.bcFlipType.kInside) Then
                        vGran2Offset = vGran1Offset + Math.Abs(Gran2_Edge_Offset)
                    Else
                        vGran2Offset = vGran1Offset - Math.Abs(Gran2_Edge_Offset)
                    End If
                End If

                'Add Gran3 Offset
                If bAddedGran3Offset.Equals(False) Then
                    If vStaggerMode.Equals(1) AndAlso InsideSlopeMode.Equals(BCCommon.bcFlipType.kInside) Or vStaggerMode.Equals(2) AndAlso OutsideSlopeDir.Equals(BCCommon.bcFlipType.kInside) Then
                        vGran3Offset = vGran2Offset + Math.Abs(Gran3_Edge_Offset)
                    Else
                        vGran3Offset = vGran2Offset - Math.Abs(Gran3_Edge_Offset)
                    End If
                End If
            End If

        End If

        ' Turns stagger off when it leaves less than 0.001 of width: the horizontal widths taken
        ' by the edge slopes (depth over slope, near zero at 1e8) and each granular offset plus
        ' the slopes below it are subtracted from Width. With Width 3.6, depths 0.1, 0, 0.15,
        ' 0.15, 0.3, PaveEdgeSlope 1 and the rest at 1e8, about 0.1 is taken, so Gran1Offset 3.5
        ' passes and 3.6 turns stagger off.
        If vStaggerMode <> 0 Then
            Try
                AddedEdgeSlope = ((Pave1Depth + Pave2Depth) / vPaveEdgeSlope) + ((Gran1Depth + Gran2Depth + Gran3Depth) / vGranEdgeSlope)
                Dim OpposingEdgeSlopeWidth As Double = (Pave1Depth + Pave2Depth + Gran1Depth + Gran2Depth + Gran3Depth) / vOpposingEdgeSlope

                If Width - AddedEdgeSlope - OpposingEdgeSlopeWidth < 0.001 Or
                    Width - vGran1Offset - ((Gran1Depth + Gran2Depth + Gran3Depth) / vGranEdgeSlope) - OpposingEdgeSlopeWidth < 0.001 Or
                    Width - vGran2Offset - ((Gran2Depth + Gran3Depth) / vGranEdgeSlope) - OpposingEdgeSlopeWidth < 0.001 Or
                    Width - vGran3Offset - (Gran3Depth / vGranEdgeSlope) - OpposingEdgeSlopeWidth < 0.001 Then
                    'Set Stagger Mode to None
                    vStaggerMode = 0

                    Utilities.RecordInfo(corridorState, CType(0, CorridorError), "Side offsets/slopes are disabled because they exceed overall width", SASName)

                End If

            Catch
                ' Any exception in the check abandons the whole draw after a warning, before any
                ' point is created.
                Utilities.RecordWarning(corridorState, CType(0, CorridorError), "Error checking side slope offset compared to lane width", SASName)

                Exit Sub
            End Try
        End If

        ' True only when stagger is still on and the stagger side, inside in mode 1 or outside in
        ' mode 2 after the swap, has a mode.
        Dim StaggerEdge As Boolean = vStaggerMode = 1 And InsideSlopeMode <> BCCommon.bcFlipType.kNone Or vStaggerMode = 2 And OutsideSlopeDir <> BCCommon.bcFlipType.kNone

        ' Both maps restart as identity maps because the fields outlive a draw and only the
        ' staggered entries get overwritten later.
        Dim tempPointAlt As Integer
        For tempPointAlt = 0 To Me.AltPoint.GetUpperBound(0)
            Me.AltPoint(tempPointAlt) = tempPointAlt
        Next

        Dim tempLinkAlt As Integer
        For tempLinkAlt = 0 To Me.AltLink.GetUpperBound(0)
            Me.AltLink(tempLinkAlt) = tempLinkAlt
        Next

        ' With +1 the edge-slope lines below slant from the inside edge toward the outside (mode
        ' 1); with -1 from the outside edge back toward the inside (mode 2). Later blocks reassign
        ' it.
        Dim StaggerDirection As Double = If(vStaggerMode = 1, 1.0, -1.0)

        ' Working coordinates by point number relative to the inside top point at (0, 0); offsets
        ' already carry Direction, and index 0 holds the far end of each slope line.
        Dim Offset(15) As Double
        Dim Elev(15) As Double

        Dim dLastDepth As Double = 0.0

        Offset(1) = 0.0
        Elev(1) = 0.0
        ' Example: right side, Width 3.6 and Slope -0.02 put point 2 at (3.6, -0.072).
        Offset(2) = Direction * Width
        Elev(2) = Width * Slope

        ' Each pass sets the bottom pair of one layer by dropping the pair above by the layer
        ' depth; the lowest layer with depth instead takes its outside point from the subgrade
        ' slope and keeps that drop as Last Depth. With the defaults (Width 3.6, Slope -0.02,
        ' subgrade -0.03), point 10 sits at -0.472, so point 12 drops 0.3 + 3.6 × 0.01 = 0.336 to
        ' -0.808 while point 11 is at -0.7, a slope of -0.03.
        Dim curLayerNum As Integer = 3
        Do
            ' points 3-4 are the bottom of the first layer and so on
            Dim layerDepth As Double

            Select Case curLayerNum
                Case 3, 4
                    layerDepth = Pave1Depth
                Case 5, 6
                    layerDepth = Pave2Depth
                Case 7, 8
                    layerDepth = Gran1Depth
                Case 9, 10
                    layerDepth = Gran2Depth
                Case 11, 12
                    layerDepth = Gran3Depth
            End Select

            Dim CurDepth As Double = layerDepth

            Dim BotElevThisSegment As Double = CurDepth

            'Depth of the layers below this one
            Dim layerCumDepth As Double = If(curLayerNum <= 3, Pave2Depth, 0.0) + If(curLayerNum <= 5, Gran1Depth, 0.0) + If(curLayerNum <= 7, Gran2Depth, 0.0) + If(curLayerNum <= 9, Gran3Depth, 0.0)
            'The lowest layer with depth follows the subgrade slope
            If layerCumDepth = 0.0 AndAlso CurDepth <> 0 Then
                BotElevThisSegment = CurDepth + (Width * (Slope - dSubgradeSlope))
                If dLastDepth = 0.0 Then dLastDepth = BotElevThisSegment
            End If
            ' The inside point of each pair sits directly below the inside point of the pair
            ' above.
            Offset(curLayerNum) = Offset(curLayerNum - 2)
            Elev(curLayerNum) = Elev(curLayerNum - 2) - CurDepth
            curLayerNum += 1 'Increase the Current layer type by 1
            Offset(curLayerNum) = Offset(curLayerNum - 2)
            Elev(curLayerNum) = Elev(curLayerNum - 2) - BotElevThisSegment
            curLayerNum += 1 'Increase the Current layer type by 1

            ' After the Pave2, Gran1 or Gran2 bottom pair is set (curLayerNum now 7, 9 or 11), a
            ' nonzero offset puts a stagger corner on that line, 13 on the Gran1 top, 14 on Gran2
            ' and 15 on Gran3, measured from the inside point along the lane slope, or the
            ' subgrade slope if no layer with depth lies below. Mode 2 offsets are converted to
            ' distances from the inside first. AltPoint then sends the stagger-side point of the
            ' pair (5, 7, 9 in mode 1; 6, 8, 10 in mode 2) to the corner.
            If StaggerEdge And (curLayerNum = 7 Or curLayerNum = 9 Or curLayerNum = 11) Then

                Dim GranOffset As Double = GetGranOffset(curLayerNum - 2)

                If GranOffset <> 0 Then
                    Dim Points As Integer

                    Select Case curLayerNum
                        Case 9
                            Points = 14
                        Case 7
                            Points = 13
                        Case Else
                            Points = 15
                    End Select

                    If vStaggerMode = 2 Then GranOffset = Width - GranOffset
                    Offset(Points) = Direction * GranOffset
                    Elev(Points) = Elev(curLayerNum - 2) + (GranOffset * If(layerCumDepth > 0.0, Slope, dSubgradeSlope))
                    AltPoint(curLayerNum - If(vStaggerMode = 2, 1, 2)) = Points
                End If
            End If
        Loop While curLayerNum <= 12

        ' For each layer a line is dropped from its top stagger-side point, or that point's
        ' corner, at PaveEdgeSlope for pavement layers and GranEdgeSlope for granular ones, and
        ' the layer's bottom stagger-side point moves to where it crosses the bottom line. The
        ' line runs 100 down and 100/slope across, so a slope of 2 shifts 50 and 1e8 stays
        ' vertical. If that crossing lies further from the top edge point (1 in mode 1, 2 in mode
        ' 2) than the next granular offset, the offset and its corner are pushed out to it.
        If StaggerEdge Then

            Dim FlipOutsideSlope As Boolean = vStaggerMode = 1 And InsideSlopeMode = BCCommon.bcFlipType.kOutside Or vStaggerMode = 2 And OutsideSlopeDir = BCCommon.bcFlipType.kOutside

            For curLayerNum = 5 To 13 Step 2
                Dim EdgePoint As Integer

                Select Case curLayerNum
                    Case 9
                        EdgePoint = 14
                    Case 7
                        EdgePoint = 13
                    Case Else
                        EdgePoint = 15
                End Select

                Dim AlignSlope As Double = If(curLayerNum < 9, vPaveEdgeSlope, vGranEdgeSlope)
                Dim FlipSlopePoint As Double = If(vStaggerMode = 1, 1, 2)

                StaggerDirection = If(vStaggerMode = 1, 1.0, -1.0)
                Dim AlignPt As Integer = If(vStaggerMode = 1, curLayerNum - 4, curLayerNum - 3)
                ' Starting from AltPoint(AlignPt) makes the edge lines chain down from the
                ' staggered corners rather than the plain layer points.
                Offset(0) = Offset(AltPoint(AlignPt))
                If AlignSlope < 100000000.0 Then
                    Offset(0) += StaggerDirection * Direction * (100.0 / AlignSlope)
                End If
                Elev(0) = Elev(AltPoint(AlignPt)) - 100.0

                ' The crossing of the edge line with the line through the layer's bottom pair is
                ' written into Offset/Elev(AlignPt + 2), the bottom stagger-side point of this
                ' layer, with kBoth extension passed.
                BCCommon.Intersect(Offset(AltPoint(AlignPt)), Elev(AltPoint(AlignPt)), Offset(0), Elev(0), Offset(curLayerNum - 2), Elev(curLayerNum - 2), Offset(curLayerNum - 1), Elev(curLayerNum - 1), Offset(AlignPt + 2), Elev(AlignPt + 2), BCCommon.ExtensionType.kBoth)
                If curLayerNum > 5 And curLayerNum < 13 AndAlso Abs(GetGranOffset(curLayerNum - 2)) < Abs(Offset(AlignPt + 2) - Offset(CInt(FlipSlopePoint))) Then
                    SetGranOffset(curLayerNum - 2, Abs(Offset(AlignPt + 2) - Offset(CInt(FlipSlopePoint))))
                    If FlipOutsideSlope Then
                        SetGranOffset(curLayerNum - 2, -GetGranOffset(curLayerNum - 2))
                    End If
                    Offset(EdgePoint) = Offset(AlignPt + 2)
                    Elev(EdgePoint) = Elev(AlignPt + 2)
                End If
            Next
        End If

        ' The side opposite the stagger gets its own face: a line from its top point (2 in mode 1,
        ' 1 in mode 2) slants back into the lane, and each bottom point on that side (even 4-12 in
        ' mode 1, odd 3-11 in mode 2) moves to where that line crosses its bottom line. For a
        ' right-side lane in mode 1 with OpposingEdgeSlope 2, the line runs from point 2 to
        ' Offset(2) - 50 at 100 down.
        If vStaggerMode <> 0 And vOpposingEdgeSlope < 100000000.0 Then

            Dim AlignPt As Integer

            If vStaggerMode = 1 Then
                AlignPt = 2
                StaggerDirection = 1.0
            Else
                AlignPt = 1
                StaggerDirection = -1.0
            End If

            Offset(0) = Offset(AlignPt) - StaggerDirection * Direction * (100.0 / vOpposingEdgeSlope)
            Elev(0) = Elev(AlignPt) - 100.0

            For curLayerNum = 3 To 11 Step 2
                BCCommon.Intersect(Offset(AlignPt), Elev(AlignPt), Offset(0), Elev(0), Offset(curLayerNum), Elev(curLayerNum), Offset(curLayerNum + 1), Elev(curLayerNum + 1), Offset(curLayerNum + AlignPt - 1), Elev(curLayerNum + AlignPt - 1), BCCommon.ExtensionType.kBoth)
            Next

        End If

        oParamsDouble = corridorState.ParamsDouble
        ' The stagger steps never move points 1 and 2, so Lane Width reports Width; Lane Offset is
        ' the absolute outside offset, for example 3.5 + 3.6 = 7.1 for a right-side lane starting
        ' at offset 3.5.
        ParamUpdate_Double(oParamsDouble, "Lane Width", Abs(Offset(2) - Offset(1)), 100)
        ParamUpdate_Double(oParamsDouble, "Lane Crossfall", Slope, 101)
        ParamUpdate_Double(oParamsDouble, "Last Depth", dLastDepth, 102)
        ParamUpdate_Double(oParamsDouble, "Subgrade Crossfall", dSubgradeSlope, 103)
        ParamUpdate_Double(oParamsDouble, "Lane Offset", oPoint.Offset + Offset(2), 104)
        ' Captured here because every Add helper below writes through these fields.
        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links
        oCorridorShapes = corridorState.Shapes

        MaterialsRequired(1) = Pave1Depth > 0.0
        MaterialsRequired(2) = Pave2Depth > 0.0
        MaterialsRequired(3) = Gran1Depth > 0.0
        MaterialsRequired(4) = Gran2Depth > 0.0
        MaterialsRequired(5) = Gran3Depth > 0.0
        MaterialsRequired(6) = True 'Set Datum to always true

        ' The top surface is the first present layer and the bottom surface the one below the
        ' lowest present layer, Datum when Gran3 exists; the last choice in each chain is reached
        ' when only Gran3, or only Pave1, has depth.
        TopSurface = If(MaterialsRequired(1), BCCommon.bcSurfaceType.kPave1, If(MaterialsRequired(2), BCCommon.bcSurfaceType.kPave2, If(MaterialsRequired(3), BCCommon.bcSurfaceType.kGran1, If(MaterialsRequired(4), BCCommon.bcSurfaceType.kGran2, BCCommon.bcSurfaceType.kGran3))))
        BotSurface = If(MaterialsRequired(5), BCCommon.bcSurfaceType.kDatum, If(MaterialsRequired(4), BCCommon.bcSurfaceType.kGran3, If(MaterialsRequired(3), BCCommon.bcSurfaceType.kGran2, If(MaterialsRequired(2), BCCommon.bcSurfaceType.kGran1, BCCommon.bcSurfaceType.kPave2))))

        Dim Point1GranNum As Integer = 0
        Dim Point2GranNum As Integer = 0
        Dim Point3GranNum As Integer = 0
        Dim surfaceNum As BCCommon.bcSurfaceType = BCCommon.bcSurfaceType.kPave1
        Dim bLabelPoint As Boolean

        'Add the points of each material layer
        curLayerNum = 1
        Do
            If MaterialsRequired((curLayerNum + 1) / 2) Then
                'Add Points for each material layer depth
                bLabelPoint = PointLabelToggles.Substring(curLayerNum - 1, 1).ToUpper.Equals("Y")
                AddCorridorPoint(Offset(curLayerNum), Elev(curLayerNum), curLayerNum, surfaceNum, If(bLabelPoint, InsidePointCode, 0L), "")
                curLayerNum += 1
                bLabelPoint = PointLabelToggles.Substring(curLayerNum - 1, 1).ToUpper.Equals("Y")
                AddCorridorPoint(Offset(curLayerNum), Elev(curLayerNum), curLayerNum, surfaceNum, If(bLabelPoint, OutsidePointCode, 0L), "")
                curLayerNum += 1
            Else
                If Offset(curLayerNum) <> Offset(curLayerNum + 2) Then
                    Offset(curLayerNum + 2) = Offset(curLayerNum)
                    Elev(curLayerNum + 2) = Elev(curLayerNum)
                End If
                If Offset(curLayerNum + 1) <> Offset(curLayerNum + 3) Then
                    Offset(curLayerNum + 3) = Offset(curLayerNum + 1)
                    Elev(curLayerNum + 3) = Elev(curLayerNum + 1)
                End If
                curLayerNum += 2
            End If
            surfaceNum += 1 'increase the surface type by 1
        Loop Until curLayerNum = 13

        ' Stagger corners are added only when their layer exists and the running total of offsets
        ' down to that layer is nonzero; they use the toggle of their layer's inside point
        ' (characters 4, 6 and 8 for points 5, 7 and 9) with the inside code, and "O" is inserted
        ' before each underscore of that code.
        If vStaggerMode <> 0 Then

            ' Add Gran1 Outside Point
            If vGran1Offset <> 0 And MaterialsRequired(3) Then
                surfaceNum = BCCommon.bcSurfaceType.kGran1
                bLabelPoint = PointLabelToggles.Substring(4, 1).ToUpper.Equals("Y")
                AddCorridorPoint(Offset(13), Elev(13), 13, surfaceNum, If(bLabelPoint, InsidePointCode, 0L), "O")
                Point1GranNum = 13
            End If

            ' Add Gran2 Outside Point
            If vGran1Offset + vGran2Offset <> 0 And MaterialsRequired(4) Then
                surfaceNum = BCCommon.bcSurfaceType.kGran2
                bLabelPoint = PointLabelToggles.Substring(6, 1).ToUpper.Equals("Y")
                AddCorridorPoint(Offset(14), Elev(14), 14, surfaceNum, If(bLabelPoint, InsidePointCode, 0L), "O")
                Point2GranNum = 14
            End If

            ' Add Gran3 Outside Point
            If vGran1Offset + vGran2Offset + vGran3Offset <> 0 And MaterialsRequired(5) Then
                surfaceNum = BCCommon.bcSurfaceType.kGran3
                bLabelPoint = PointLabelToggles.Substring(8, 1).ToUpper.Equals("Y")
                AddCorridorPoint(Offset(15), Elev(15), 15, surfaceNum, If(bLabelPoint, InsidePointCode, 0L), "O")
                Point3GranNum = 15
            End If
        End If

        ' First pass: the top link of each present layer and then the datum, with iDirection
        ' flipping after each layer so the endpoint order alternates.
        iDirection = 1

        If MaterialsRequired(1) Then
            AddCorridorLink(1, 2, 1, BCCommon.bcSurfaceType.kPave1)
            iDirection *= -1
        End If

        If MaterialsRequired(2) Then
            AddCorridorLink(3, 4, 2, BCCommon.bcSurfaceType.kPave2)
            iDirection *= -1
        End If

        If MaterialsRequired(3) Then
            AddCorridorLink(5, 6, 3, BCCommon.bcSurfaceType.kGran1)
            iDirection *= -1
        End If

        If MaterialsRequired(4) Then
            AddCorridorLink(7, 8, 4, BCCommon.bcSurfaceType.kGran2)
            iDirection *= -1
        End If

        If MaterialsRequired(5) Then
            AddCorridorLink(9, 10, 5, BCCommon.bcSurfaceType.kGran3)
            iDirection *= -1
        End If

        'Always add the datum link
        AddCorridorLink(11, 12, 6, BotSurface)

        'Add grade label codes to links
        For Each plink As Link In oCorridorAddedLinks
            If plink IsNot Nothing Then

                If plink.Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface)) And (GradeLabel And 1) = 1 AndAlso Not plink.Codes.Contains("GradeLabel") Then
                    plink.Codes.Add("GradeLabel")
                End If

                If plink.Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface)) And (GradeLabel And 2) = 2 AndAlso Not plink.Codes.Contains("GradeLabel") Then
                    plink.Codes.Add("GradeLabel")
                End If

            End If
        Next

        ' Second pass: the inside and outside side links of each present layer, restarting
        ' iDirection at 1 so they alternate in step with the top links; an end on an absent
        ' layer's point is carried down to the next present pair by AddCorridorLink.
        iDirection = 1

        ' Add Datums
        If MaterialsRequired(1) Then
            AddCorridorLink(3, 1, 7, BCCommon.bcSurfaceType.kNone)
            AddCorridorLink(2, 4, 8, BCCommon.bcSurfaceType.kNone)
            iDirection *= -1
        End If

        If MaterialsRequired(2) Then
            AddCorridorLink(5, 3, 9, BCCommon.bcSurfaceType.kNone)
            AddCorridorLink(4, 6, 10, BCCommon.bcSurfaceType.kNone)
            iDirection *= -1
        End If

        If MaterialsRequired(3) Then
            AddCorridorLink(7, 5, 11, BCCommon.bcSurfaceType.kNone)
            AddCorridorLink(6, 8, 12, BCCommon.bcSurfaceType.kNone)
            iDirection *= -1
        End If

        If MaterialsRequired(4) Then
            AddCorridorLink(9, 7, 13, BCCommon.bcSurfaceType.kNone)
            AddCorridorLink(8, 10, 14, BCCommon.bcSurfaceType.kNone)
            iDirection *= -1
        End If

        If MaterialsRequired(5) Then
            AddCorridorLink(11, 9, 15, BCCommon.bcSurfaceType.kNone)
            AddCorridorLink(10, 12, 16, BCCommon.bcSurfaceType.kNone)

        End If

        'Add Pave1
        Dim Sides As Integer = 31 'bitmapped value; add shape based on if the material is to be added (used to handle stagger)

        iDirection = 1

        ' Before each shape, ExtraLinkTop and ExtraLinkBottom name the split segment (17-19, or 0)
        ' that may lie along its top or bottom; for Pave1 the bottom is whichever staggered
        ' granular top comes first when every layer between has no depth.
        ExtraLinkBottom = 0
        ExtraLinkTop = 0
        If Pave2Depth = 0 And Gran1Depth > 0 And vGran1Offset <> 0 Then ExtraLinkBottom = 17
        If Pave2Depth + Gran1Depth = 0 And Gran2Depth > 0 And vGran2Offset <> 0 Then ExtraLinkBottom = 18
        If Pave2Depth + Gran1Depth + Gran2Depth = 0 And Gran3Depth > 0 And vGran3Offset <> 0 Then ExtraLinkBottom = 19
        If (Sides And 1) <> 0 Then AddCorridorShape(1, 8, 2, 7, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kPave1, BCCommon.bcCodesType.kMaterial))

        'Add Pave2
        ExtraLinkBottom = 0
        ExtraLinkTop = 0
        If Gran1Depth > 0.0 And vGran1Offset <> 0 Then ExtraLinkBottom = 17
        If Gran1Depth = 0 And Gran2Depth > 0 And vGran2Offset <> 0 Then ExtraLinkBottom = 18
        If Gran1Depth + Gran2Depth = 0.0 And Gran3Depth > 0.0 And vGran3Offset <> 0 Then ExtraLinkBottom = 19
        If (Sides And 2) <> 0 Then AddCorridorShape(2, 10, 3, 9, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kPave2, BCCommon.bcCodesType.kMaterial))

        'Add Gran1
        ExtraLinkBottom = 0
        ExtraLinkTop = 0
        If Gran1Depth > 0.0 And vGran1Offset <> 0 Then ExtraLinkTop = 17
        If Gran1Depth > 0.0 And Gran2Depth > 0 And vGran2Offset <> 0 Then ExtraLinkBottom = 18
        If Gran1Depth > 0.0 And Gran2Depth = 0.0 And Gran3Depth > 0 And vGran3Offset <> 0 Then ExtraLinkBottom = 19
        If (Sides And 4) <> 0 Then AddCorridorShape(3, 12, 4, 11, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran1, BCCommon.bcCodesType.kMaterial))

        'Add Gran2
        ExtraLinkBottom = 0
        ExtraLinkTop = 0
        If Gran2Depth > 0.0 And vGran2Offset <> 0 Then ExtraLinkTop = 18
        If Gran2Depth > 0.0 And Gran3Depth > 0.0 And vGran3Offset <> 0 Then ExtraLinkBottom = 19
        If (Sides And 8) <> 0 Then AddCorridorShape(4, 14, 5, 13, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran2, BCCommon.bcCodesType.kMaterial))

        'Add Gran3
        ExtraLinkBottom = 0
        ExtraLinkTop = 0
        If Gran3Depth > 0.0 And vGran3Offset <> 0 Then ExtraLinkTop = 19
        If (Sides And 16) <> 0 Then AddCorridorShape(5, 16, 6, 15, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kGran3, BCCommon.bcCodesType.kMaterial))


        ' Rotation data is passed only when the slope came from superelevation and neither stagger
        ' nor an elevation target replaced it; in Mode 1 without stagger the layout helper sets
        ' the crown point; otherwise SupportAOR is cleared, and that 0 is what gets written back
        ' below.
        If superDerivedAOR Then
            'Set Superelevation Point Parameters
            corridorState.SetAxisOfRotationInformation(SupportAOR <> 0, dStationAORDerivedFromSuperelevation, AORSECT, SlopeDirection = 1)
            If SupportAORCrown > 0 Then
                corridorState.SetAxisOfRotationCrownPoint(CUInt(SupportAORCrown))
            End If
        ElseIf corridorState.Mode = 1 And vStaggerMode = 0 Then
            Utilities.SetSEAORCrownPointForLayout(corridorState, SupportAORCrown)
        Else
            SupportAOR = 0
        End If

        'Fix unique datum links at top
        Dim userLocation As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("USERS1"))
        If userLocation.ToUpper.Contains("TOP") Then
            BCCommon.MakeTopDatumLinksUnique(oCorridorLinks)
        End If

        'Update Parameters
        'Input Parameters are computed up the subassembly (this is the case if your subassembly is valid)
        oParamsLong.Add("Side", Side)
        ' Width is written back as drawn; DefaultSlope and SubgradeDefaultSlope are written back
        ' as given, so the next draw does not apply the direction sign or superelevation again.
        oParamsDouble.Add("Width", Abs(Offset(2) - Offset(1)))
        oParamsDouble.Add("DefaultSlope", DefaultSlope)
        oParamsDouble.Add("Pave1Depth", Pave1Depth)
        oParamsDouble.Add("Pave2Depth", Pave2Depth)
        oParamsDouble.Add("Gran1Depth", Gran1Depth)
        oParamsDouble.Add("Gran2Depth", Gran2Depth)
        oParamsDouble.Add("Gran3Depth", Gran3Depth)
        oParamsLong.Add("UseSuperelevation", UseSuperelevation)
        oParamsLong.Add("SlopeDirection", SlopeDirection)
        oParamsLong.Add("SupportAOR", SupportAOR)
        oParamsLong.Add("InsidePointCode", InsidePointCode)
        oParamsLong.Add("OutsidePointCode", OutsidePointCode)
        oParamsDouble.Add("SubgradeDefaultSlope", SubgradeDefaultSlope)
        oParamsLong.Add("SubgradeSuperelevation", SubgradeSuperelevation)
        oParamsLong.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevation)

    End Sub

    ''' <summary>
    ''' Returns 0 for equal offsets, otherwise 1 or -1. Each of the three flags (left side of the
    ''' assembly, inside edge, and that edge's mode being kInside, read from InsideSlopeMode for the
    ''' inside and OutsideSlopeDir for the outside) reverses the sense: with an odd count set the
    ''' result is 1 when Offset1 &gt; Offset2, with an even count when Offset1 &lt; Offset2. The
    ''' parity test and the nested branches below agree in all eight cases.
    ''' </summary>
    Private Function CompareTwoPoints(Offset1 As Double, Offset2 As Double, IsLeftSideOfAssembly As Boolean, IsInsideOfSubassembly As Boolean, InsideSlopeMode As BCCommon.bcFlipType, OutsideSlopeDir As BCCommon.bcFlipType) As Integer

        Dim FlipOutsideSlope As Boolean = If(IsInsideOfSubassembly, InsideSlopeMode = BCCommon.bcFlipType.kInside, OutsideSlopeDir = BCCommon.bcFlipType.kInside)

        CompareTwoPoints = 0
        If Offset1 = Offset2 Then Exit Function

        Dim Test As Integer = (If(IsLeftSideOfAssembly, 1, 0)) + (If(IsInsideOfSubassembly, 1, 0)) + (If(FlipOutsideSlope, 1, 0))

        ' An Integer used as a condition: a set low bit means an odd number of flags.
        If Test And 1 Then

            CompareTwoPoints = If(Offset1 > Offset2, 1, -1)
        Else
            CompareTwoPoints = If(Offset1 < Offset2, 1, -1)
        End If

        If IsLeftSideOfAssembly Then

            If IsInsideOfSubassembly Then

                If FlipOutsideSlope Then
                    CompareTwoPoints = If(Offset1 > Offset2, 1, -1)
                Else
                    CompareTwoPoints = If(Offset1 < Offset2, 1, -1)
                End If
            Else
                If FlipOutsideSlope Then
                    CompareTwoPoints = If(Offset1 < Offset2, 1, -1)
                Else
                    CompareTwoPoints = If(Offset1 > Offset2, 1, -1)
                End If
            End If
        Else
            If IsInsideOfSubassembly Then

                If FlipOutsideSlope Then
                    CompareTwoPoints = If(Offset1 < Offset2, 1, -1)
                Else
                    CompareTwoPoints = If(Offset1 > Offset2, 1, -1)
                End If
            Else
                If FlipOutsideSlope Then
                    CompareTwoPoints = If(Offset1 > Offset2, 1, -1)
                Else
                    CompareTwoPoints = If(Offset1 < Offset2, 1, -1)
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Creates a point and stores it under its point number. A point on the top surface takes the
    ''' kTop codes and one on the bottom surface the kSubgrade codes instead of its layer's own;
    ''' pointCodeType selects the code kind, 0 for unlabelled, and OffsetCode is inserted before
    ''' every underscore, so with "O" a code X_Y becomes XO_Y.
    ''' </summary>
    Private Sub AddCorridorPoint(dOffset As Double, dElevation As Double, pointIndex As Integer, Surface As BCCommon.bcSurfaceType, pointCodeType As Long, Optional OffsetCode As String = "")
        If Surface = TopSurface Then
            oCorridorAddedPoints(pointIndex) = oCorridorPoints.Add(dOffset, dElevation, Replace(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, CType(CInt(pointCodeType), BCCommon.bcCodesType)), "_", OffsetCode & "_"))
        ElseIf Surface = BotSurface Then
            oCorridorAddedPoints(pointIndex) = oCorridorPoints.Add(dOffset, dElevation, Replace(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, CType(CInt(pointCodeType), BCCommon.bcCodesType)), "_", OffsetCode & "_"))
        Else
            oCorridorAddedPoints(pointIndex) = oCorridorPoints.Add(dOffset, dElevation, Replace(BCCommon.GetBCLaneCodes(Surface, CType(CInt(pointCodeType), BCCommon.bcCodesType)), "_", OffsetCode & "_"))
        End If
    End Sub

    ''' <summary>
    ''' Creates the link between two point numbers and stores it under linkIndex, splitting it into
    ''' two links when one end has a stagger corner. Top and bottom surface links take the top or
    ''' datum/subgrade codes, other surface links their own layer code.
    ''' </summary>
    Private Sub AddCorridorLink(ptIndex1 As Integer, ptIndex2 As Integer, linkIndex As Integer, Optional Surface As BCCommon.bcSurfaceType = BCCommon.bcSurfaceType.kNone)
        Dim StaggerLink As Boolean = False
        Dim LinkPoints(1) As Autodesk.Civil.DatabaseServices.Point

        ' A point number never added moves down two at a time to the same side of the next present
        ' pair; callers pass only 1-12, and the walk stops at the datum pair 11-12, which is
        ' always added.
        Do While oCorridorAddedPoints(ptIndex1) Is Nothing
            ptIndex1 += 2
        Loop

        Do While oCorridorAddedPoints(ptIndex2) Is Nothing
            ptIndex2 += 2
        Loop

        Dim Code1 As String = ""
        Dim Code2 As String = ""

        If Surface = TopSurface Then
            Code1 = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface)
            Code2 = BCCommon.GetBCLaneCodes(Surface, BCCommon.bcCodesType.kSurface)
            If String.IsNullOrEmpty(Code2) Or Code2.Equals(Code1) Then Code2 = ""
        ElseIf Surface = BotSurface Then
            Code1 = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface)
            Code2 = BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, BCCommon.bcCodesType.kSurface)
            If String.IsNullOrEmpty(Code2) Or Code2.Equals(Code1) Then Code2 = ""
        Else
            If MaterialsRequired(CInt(Surface)) Then
                Code1 = BCCommon.GetBCLaneCodes(Surface, BCCommon.bcCodesType.kSurface)
                Code2 = ""
            End If
        End If

        Dim iPte1 As Integer = ptIndex1
        Dim iPte2 As Integer = ptIndex2

        'Handle points that don't match the direction and if there is an alternate point that needs to be added
        Dim AltPt As Integer = 0

        ' Reversing the ends when iDirection is -1 keeps this link head to tail with its
        ' neighbours in the shape.
        If Me.iDirection = -1 Then
            BCCommon.SwapInteger(iPte1, iPte2)
        End If

        ' An end whose AltPoint entry differs from itself has a stagger corner; the first end is
        ' checked first, and a corner that was never added is ignored.
        If AltPoint(iPte1) <> iPte1 Then
            AltPt = AltPoint(iPte1)
        ElseIf AltPoint(iPte2) <> iPte2 Then
            AltPt = AltPoint(iPte2)
        End If

        If AltPt > 0 AndAlso oCorridorAddedPoints(AltPt) Is Nothing Then AltPt = 0

        ' StaggerLink is set for forward links in mode 1 and reversed links in mode 2; it decides
        ' which of the two link numbers each segment gets and which segment carries the surface
        ' code.
        If AltPt > 0 Then

            If iDirection = 1 And vStaggerMode = 1 Then
                StaggerLink = True
            ElseIf iDirection = -1 And vStaggerMode = 2 Then
                StaggerLink = True
            End If

            ' For a surface link the three points are sorted along the link's direction, e.g. with
            ' increasing offsets and the corner before both ends the order is corner, first end,
            ' second end, and the link becomes first to middle plus middle to last. SetOrder reads
            ' its first three arguments by value, so passing the same variables as outputs uses
            ' their old values.
            If linkIndex <= 5 Then

                If oCorridorAddedPoints(iPte1).Offset < oCorridorAddedPoints(iPte2).Offset Then
                    If oCorridorAddedPoints(AltPt).Offset < oCorridorAddedPoints(iPte1).Offset Then
                        SetOrder(AltPt, iPte1, iPte2, iPte1, iPte2, AltPt)
                    ElseIf oCorridorAddedPoints(AltPt).Offset < oCorridorAddedPoints(iPte2).Offset Then
                        SetOrder(iPte1, AltPt, iPte2, iPte1, iPte2, AltPt)
                    Else
                        SetOrder(iPte1, iPte2, AltPt, iPte1, iPte2, AltPt)
                    End If
                Else
                    If oCorridorAddedPoints(AltPt).Offset > oCorridorAddedPoints(iPte1).Offset Then
                        SetOrder(AltPt, iPte1, iPte2, iPte1, iPte2, AltPt)
                    ElseIf oCorridorAddedPoints(AltPt).Offset > oCorridorAddedPoints(iPte2).Offset Then
                        SetOrder(iPte1, AltPt, iPte2, iPte1, iPte2, AltPt)
                    Else
                        SetOrder(iPte1, iPte2, AltPt, iPte1, iPte2, AltPt)
                    End If
                End If

            Else
                ' Side links are not split; instead an upper end on a layer-top point (5, 7 or 9
                ' as the second point, 6, 8 or 10 as the first) is replaced by its AltPoint, so
                ' the side face starts at the stagger corner.
                AltPt = 0
                For tempPoint As Integer = 5 To 9 Step 2
                    If ptIndex2 = tempPoint Then
                        If iPte2 = tempPoint Then iPte2 = AltPoint(tempPoint)
                        If iPte1 = tempPoint Then iPte1 = AltPoint(tempPoint)
                    End If
                Next
                For tempPoint As Integer = 6 To 10 Step 2
                    If ptIndex1 = tempPoint Then
                        If iPte2 = tempPoint Then iPte2 = AltPoint(tempPoint)
                        If iPte1 = tempPoint Then iPte1 = AltPoint(tempPoint)
                    End If
                Next

            End If
        End If

        Dim iLink1 As Integer = linkIndex
        Dim iLink2 As Integer

        ' Links 3, 4 and 5 (Gran1 to Gran3 tops) get 17, 18 and 19 for their second segment; after
        ' the optional swap the number 3-5 always lands on the segment carrying the surface code
        ' and 17-19 on the one coded as datum and subgrade, which is the link AddCorridorShape
        ' looks up as an extra segment.
        If AltPt > 0 Then
            If linkIndex = 3 Then
                AltLink(linkIndex) = 17
            ElseIf linkIndex = 4 Then
                AltLink(linkIndex) = 18
            ElseIf linkIndex = 5 Then
                AltLink(linkIndex) = 19
            End If
            iLink2 = AltLink(linkIndex)

            If StaggerLink Then
                BCCommon.SwapInteger(iLink1, iLink2)
            End If

        End If

        LinkPoints(0) = oCorridorAddedPoints(iPte1)
        LinkPoints(1) = oCorridorAddedPoints(iPte2)

        ' When the link is both staggered and on the top surface no first segment is created;
        ' otherwise the first segment carries the surface codes unless it is the staggered one.
        If StaggerLink.Equals(False) Or (TopSurface = Surface).Equals(False) Then

            oCorridorAddedLinks(iLink1) = oCorridorLinks.Add(LinkPoints, If(StaggerLink, "", Code1))

            If Code2 <> "" And StaggerLink = False Then
                oCorridorAddedLinks(iLink1).Codes.Add(Code2)
            End If

            ' For links with neither code, on the non-stagger side (every link with stagger off;
            ' even, outside numbers in mode 1; odd, inside numbers in mode 2) a vertical link is
            ' hidden and a sloped one coded as datum and subgrade. On the stagger side, handled
            ' next, a link is hidden only when no granular offset or edge slope is set.
            If Code1 = "" And Code2 = "" And (vStaggerMode = 0 Or vStaggerMode = 1 And (iLink1 And 1) = 0 Or vStaggerMode = 2 And (iLink1 And 1) = 1) Then
                If LinkPoints(0).Offset = LinkPoints(1).Offset And (vStaggerMode = 0 Or vStaggerMode = 1 And (iLink1 And 1) = 0 Or vStaggerMode = 2 And (iLink1 And 1) = 1) Then
                    oCorridorAddedLinks(iLink1).Codes.Add("HideLink")
                Else
                    oCorridorAddedLinks(iLink1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    oCorridorAddedLinks(iLink1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, BCCommon.bcCodesType.kSurface))
                End If
            End If

            If Code1 = "" And Code2 = "" And (vStaggerMode = 1 And (iLink1 And 1) = 1 Or vStaggerMode = 2 And (iLink1 And 1) = 0) Then
                If vGran1Offset + vGran2Offset + vGran3Offset = 0.0 And vGranEdgeSlope = 100000000.0 And vPaveEdgeSlope = 100000000.0 Then
                    oCorridorAddedLinks(iLink1).Codes.Add("HideLink")
                Else
                    oCorridorAddedLinks(iLink1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    oCorridorAddedLinks(iLink1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, BCCommon.bcCodesType.kSurface))
                End If
            End If

            ' A staggered first segment of a coded surface link is the part moved off the surface,
            ' so it is coded as datum and subgrade rather than with the surface code.
            If Code1 <> "" And StaggerLink Then
                oCorridorAddedLinks(iLink1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                oCorridorAddedLinks(iLink1).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, BCCommon.bcCodesType.kSurface))
            End If

        End If

        ' The second segment runs from the middle point to the last; unless staggered it gets
        ' datum and subgrade codes once.
        If AltPt > 0 Then
            If StaggerLink Or (TopSurface = Surface).Equals(False) Then
                LinkPoints(0) = oCorridorAddedPoints(iPte2)
                LinkPoints(1) = oCorridorAddedPoints(AltPt)

                oCorridorAddedLinks(iLink2) = oCorridorLinks.Add(LinkPoints, If(StaggerLink, Code1, ""))

                If Code2 <> "" And StaggerLink Then
                    oCorridorAddedLinks(iLink2).Codes.Add(Code2)
                End If

                If StaggerLink.Equals(False) Then
                    If oCorridorAddedLinks(iLink2).Codes.Contains(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface)).Equals(False) Then
                        oCorridorAddedLinks(iLink2).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                        oCorridorAddedLinks(iLink2).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kSubgrade, BCCommon.bcCodesType.kSurface))
                    End If

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Inputs are by value, so callers can pass the same variables as outputs to permute three
    ''' values in one call.
    ''' </summary>
    Private Sub SetOrder(In1 As Integer, In2 As Integer, In3 As Integer, ByRef Out1 As Integer, ByRef Out2 As Integer, ByRef Out3 As Integer)
        Out1 = In1
        Out2 = In2
        Out3 = In3
    End Sub

    ''' <summary>
    ''' Set by DrawImplement before each AddCorridorShape call: 17-19, or 0 for none, naming a split
    ''' segment that may need inserting into the shape's top or bottom.
    ''' </summary>
    Private ExtraLinkBottom, ExtraLinkTop As Integer

    ''' <summary>
    ''' Builds a closed material shape from the top link, outside side, bottom link and inside side
    ''' (arguments 1-4), skipping absent layers; the bottom moves to the next present surface link,
    ''' ending at the datum link 6. With Pave1 and Pave2 present, links 1 (1 to 2), 8 (2 to 4), 2
    ''' reversed (4 to 3) and 7 (3 to 1) run head to tail; for the next shape iDirection is -1, so
    ''' the side links swap places in the list to keep the loop closed.
    ''' </summary>
    Private Sub AddCorridorShape(linkIndex1 As Integer, linkIndex2 As Integer, linkIndex3 As Integer, linkIndex4 As Integer, MaterialName As String)
        If MaterialsRequired(linkIndex1).Equals(False) Then
            Exit Sub
        Else
            Do While MaterialsRequired(linkIndex3).Equals(False)
                linkIndex3 += 1
            Loop
        End If

        If iDirection = -1 Then BCCommon.SwapInteger(linkIndex2, linkIndex4)

        Dim count As Integer = 4
        Dim LinkIDs(5) As Integer
        LinkIDs(0) = linkIndex1

        ' count tracks the list length, 4 to 6, so later entries shift along when a segment is
        ' inserted; LinkIDs has room for six.
        If ExtraLinkTop > 0 And oCorridorAddedLinks(ExtraLinkTop) IsNot Nothing Then
            'Add the ExtraLinkTop as the second or third Link in the Shape but not as an added Link
            If IsLinkBetween(oCorridorAddedLinks(linkIndex4), oCorridorAddedLinks(ExtraLinkTop), oCorridorAddedLinks(linkIndex1)) Then
                LinkIDs(0) = ExtraLinkTop
                LinkIDs(1) = linkIndex1
                count += 1
            ElseIf IsLinkBetween(oCorridorAddedLinks(linkIndex1), oCorridorAddedLinks(ExtraLinkTop), oCorridorAddedLinks(linkIndex2)) Then
                LinkIDs(1) = ExtraLinkTop
                count += 1
            End If
        End If

        LinkIDs(count - 3) = linkIndex2
        If ExtraLinkBottom > 0 And oCorridorAddedLinks(ExtraLinkBottom) IsNot Nothing Then
            'Add the ExtraLinkBottom as the second or third Link in the Shape but not as an added Link
            If IsLinkBetween(oCorridorAddedLinks(linkIndex2), oCorridorAddedLinks(ExtraLinkBottom), oCorridorAddedLinks(linkIndex3)) Then
                LinkIDs(count - 2) = ExtraLinkBottom
                LinkIDs(count - 1) = linkIndex3
                count += 1
            ElseIf IsLinkBetween(oCorridorAddedLinks(linkIndex3), oCorridorAddedLinks(ExtraLinkBottom), oCorridorAddedLinks(linkIndex4)) Then
                LinkIDs(count - 2) = linkIndex3
                LinkIDs(count - 1) = ExtraLinkBottom
                count += 1
            Else
                LinkIDs(count - 2) = linkIndex3
            End If
        Else
            LinkIDs(count - 2) = linkIndex3
        End If
        LinkIDs(count - 1) = linkIndex4

        ' The list is handed to the shape in this order, so it must run around the shape;
        ' iDirection flips only when a shape is actually made.
        Dim LinkPtr(count - 1) As Link
        Dim i As Integer
        For i = 0 To LinkPtr.GetUpperBound(0)
            LinkPtr(i) = oCorridorAddedLinks(LinkIDs(i))
        Next

        iDirection *= -1
        oCorridorShapes.Add(LinkPtr, MaterialName)
    End Sub

    ''' <summary>
    ''' True when Link2 bridges a gap: Link1 does not already end where Link3 starts, but Link1 ends
    ''' where Link2 starts and Link2 ends where Link3 starts, taking Points(0) and Points(1) as each
    ''' link's start and end.
    ''' </summary>
    Private Function IsLinkBetween(Link1 As Link, Link2 As Link, Link3 As Link) As Boolean
        IsLinkBetween = False
        If IsPointMatch(Link1.Points(1), Link3.Points(0)) = False Then
            If IsPointMatch(Link1.Points(1), Link2.Points(0)) Then
                If IsPointMatch(Link2.Points(1), Link3.Points(0)) Then
                    IsLinkBetween = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Compares points by position rather than identity, within 0.0001 in both offset and
    ''' elevation, so separately created points at the same corner count as joined.
    ''' </summary>
    Private Function IsPointMatch(Point1 As Autodesk.Civil.DatabaseServices.Point, Point2 As Autodesk.Civil.DatabaseServices.Point) As Boolean
        If Math.Abs(Point1.Offset - Point2.Offset) < 0.0001 And Math.Abs(Point1.Elevation - Point2.Elevation) < 0.0001 Then
            Return True
        End If
        Return False
    End Function


End Class
