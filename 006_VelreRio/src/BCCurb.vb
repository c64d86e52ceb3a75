' Builds one side of a Civil 3D corridor cross-section: a curb and gutter beyond an optional paved
' shoulder, with up to two pavement layers and three granular layers beneath it. The three
' Get...Implement overrides declare the target names, the input defaults and the output values.
' DrawImplement reads the inputs back through GetParameter and GetParameterVersion, which fall
' back to the defaults whenever a lookup fails. It then settles width, crossfall and letdown from
' targets or superelevation, gets the six curb vertices from GetCurbPoints, and fills numbered
' offset/elevation arrays for the layer and arm points. It adds points, links and shapes in that
' numbering and stores curb and gravel positions per side in CurbGravelsPosition.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

''' <summary>
''' DrawImplement works on one station at a time. GetAlignmentAndOrigin supplies that station
''' together with the origin offset and elevation. Every computed offset and elevation stays
''' relative to that origin until the CurbGravelsPosition values are made absolute at the end.
''' </summary>
Public Class BCCurb
    Inherits Autodesk.Civil.Runtime.SATemplate

#Region "Private Member"

    ''' <summary>
    ''' Bound to corridorState.Points, Links and Shapes in each DrawImplement call just before
    ''' geometry is added, so the collections of an earlier call are replaced, not reused.
    ''' </summary>
    Private oCorridorPoints As Autodesk.Civil.DatabaseServices.PointCollection
    Private oCorridorLinks As Autodesk.Civil.DatabaseServices.LinkCollection
    Private oCorridorShapes As Autodesk.Civil.DatabaseServices.ShapeCollection
    ''' <summary>
    ''' Created corridor points, indexed with the same numbers as dOffsets/dElevations. Slots 1 to
    ''' 16 hold layer, arm and bedding points, and slots 21 to 26 hold curb vertices 1 to 6 from
    ''' GetCurbPoints. Links fetch points from here by slot, so a point must be added in the same
    ''' call before any link that uses its slot.
    ''' </summary>
    Private oCorridorAddedPoints(26) As Autodesk.Civil.DatabaseServices.Point
    Private oCorridorAddedLinks(26) As Autodesk.Civil.DatabaseServices.Link
    Private TopSurface As bcSurfaceType
    Private BotSurface As bcSurfaceType
    ''' <summary>
    ''' Source name passed with every error, warning and info message that DrawImplement records.
    ''' </summary>
    Private Const SASName As String = "BCCurb"
#End Region

#Region "Default Values"

    ''' <summary>
    ''' Side 1 sets dFlip to -1, so all widths and curb dimensions are laid out toward negative
    ''' offsets; any other value builds toward positive offsets. The value also indexes
    ''' CurbGravelsPosition and is passed to GetSide for target lookups.
    ''' </summary>
    Private Const SideDefault As Integer = 0  'Left
    ''' <summary>
    ''' CurbType picks a preset curb string in GetCurbPoints. The value 9 uses the CustomCurbValues
    ''' input, and any value without a preset falls back to CustomCurbDefault.
    ''' </summary>
    Private Const CurbTypeDefault As Integer = 1
    ''' <summary>
    ''' Insertion types of 20 or more mirror the finished section about curb back vertex 4 and
    ''' invert the slope direction. The remainder of the type picks the letdown behaviour and the
    ''' pavement superelevation segment used for the curb crossfall.
    ''' </summary>
    Private Const CurbInsertionTypeDefault As Integer = 0
    ''' <summary>
    ''' With CurbGravels 1 the granular arms run out to the outermost of curb vertices 4 and 5. With
    ''' 0 they stop at gutter vertex 6, and several closing links get datum and subgrade codes.
    ''' </summary>
    Private Const CurbGravelsDefault As Integer = 1
    ''' <summary>
    ''' Letdown is in drawing units and is subtracted from the curb top elevation. It is read from
    ''' the parameters only when the stored version is above 1.01.
    ''' </summary>
    Private Const LetdownDefault As Double = 0.0
    Private Const WidthDefault As Double = 1.5
    Private Const BedWidthDefault As Double = 0.3
    Private Const BedDepthDefault As Double = 0.1
    ''' <summary>
    ''' Crossfall is rise over run. With the default width of 1.5 it puts the curb face 1.5 * -0.02
    ''' = -0.03 below the origin.
    ''' </summary>
    Private Const DefaultSlopeDefault As Double = -0.02
    ''' <summary>
    ''' The five default layer depths total 0.1 + 0 + 0.15 + 0.15 + 0.3 = 0.7 below the origin.
    ''' </summary>
    Private Const Pave1DepthDefault As Double = 0.1
    Private Const Pave2DepthDefault As Double = 0.0
    Private Const Gran1DepthDefault As Double = 0.15
    Private Const Gran2DepthDefault As Double = 0.15
    Private Const Gran3DepthDefault As Double = 0.3
    ''' <summary>
    ''' The value 0 keeps DefaultSlope. Values 1 to 8 each read the alignment cross slope at the
    ''' station for a different superelevation segment, unless a Curb Elevation target supplies a
    ''' rise.
    ''' </summary>
    Private Const UseSuperelevationDefault As Integer = 0
    ''' <summary>
    ''' The value 1 negates the crossfalls through dFlipSlopeDir.
    ''' </summary>
    Private Const SlopeDirectionDefault As Integer = 0
    ''' <summary>
    ''' These codes are passed to GetBCLaneCodes to build point labels when the matching toggles are
    ''' set.
    ''' </summary>
    Private Const InsidePointCodeDefault As Integer = 2
    Private Const OutsidePaveEdgePointCodeDefault As Integer = 3
    ''' <summary>
    ''' Besides being a point code, 22 is the first curb slot visited by the gutter link loop and
    ''' the value that ends that loop.
    ''' </summary>
    Private Const GutterPointCodeDefault As Integer = 22 'Gutter
    Private Const CurbFacePointCodeDefault As Integer = 23
    Private Const CurbBackPointCodeDefault As Integer = 24
    ''' <summary>
    ''' Besides being a point code, 25 is used directly as the slot of curb vertex 5, the curb base,
    ''' when the bedding links are built.
    ''' </summary>
    Private Const BeddingDepthPointCodeDefault As Integer = 25
    ''' <summary>
    ''' Ten comma-separated curb dimensions, scaled by 0.001 in GetCurbPoints. In order they are:
    ''' gutter width behind vertex 1, face width, top width, outer top width, base width, rise to
    ''' the outer top, rise to the top, face material height, back material depth and curb height.
    ''' </summary>
    Private Const CustomCurbDefault As String = "0,400,50,150,0,0,150,-25,200,0"
    ''' <summary>
    ''' One Y/N flag per optional point label. DrawImplement pads the string with N to six flags,
    ''' and only an upper-case Y turns a label on.
    ''' </summary>
    Private Const PointLabelTogglesDefault As String = "NYY"
    ''' <summary>
    ''' Subgrade crossfall used when no superelevation replaces it. In the base pass,
    ''' SubgradeSuperelevation 0 makes it copy the shoulder crossfall instead.
    ''' </summary>
    Private Const SubgradeDefaultSlopeDefault As Double = -0.03
    Private Const SubgradeSuperelevationDefault As Integer = 3
    Private Const SubgradeUseSuperelevationDefault As Integer = 0

#End Region

#Region "Overridden Methods"

    ''' <summary>
    ''' Declares the targets a user can attach. DrawImplement looks up Paved Width among the offset
    ''' targets, and Curb Elevation, Curb Letdown and Subgrade Inside Elevation among the elevation
    ''' targets, by these exact strings. A rename here must be matched there. When a target is
    ''' missing, the matching input value stays in force.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        'Long Collection
        Dim oParamLong As Autodesk.Civil.Runtime.ParamLong
        With corridorState.ParamsLong
            oParamLong = .Add("Paved Width", 4)
            oParamLong.DisplayName = "Paved Width"
            oParamLong = .Add("Curb Elevation", 5)
            oParamLong.DisplayName = "Curb Elevation"
            oParamLong = .Add("Curb Letdown", 5)
            oParamLong.DisplayName = "Curb Letdown"
            oParamLong = .Add("Subgrade Inside Elevation", 5)
            oParamLong.DisplayName = "Subgrade Inside Elevation"
            oParamLong = .Add("Subgrade Alignment", 4)
            oParamLong.DisplayName = "Subgrade Alignment"
        End With
    End Sub

    ''' <summary>
    ''' Registers every input with its default. DrawImplement reads the same names back and writes
    ''' them again at its end, and any missing entry silently yields the matching default constant
    ''' through GetParameter.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        'Double, Long and String Collections
        Dim oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsLong As Autodesk.Civil.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim oParamsString As Autodesk.Civil.Runtime.ParamStringCollection = corridorState.ParamsString
        oParamsLong.Add("Side", SideDefault)
        oParamsLong.Add("CurbType", CurbTypeDefault)
        oParamsLong.Add("CurbInsertionType", CurbInsertionTypeDefault)
        oParamsLong.Add("CurbGravels", CurbGravelsDefault)
        oParamsDouble.Add("Letdown", LetdownDefault)
        oParamsDouble.Add("Width", WidthDefault)
        oParamsDouble.Add("BedWidth", BedWidthDefault)
        oParamsDouble.Add("BedDepth", BedDepthDefault)
        oParamsDouble.Add("DefaultSlope", DefaultSlopeDefault)
        oParamsDouble.Add("Pave1Depth", Pave1DepthDefault)
        oParamsDouble.Add("Pave2Depth", Pave2DepthDefault)
        oParamsDouble.Add("Gran1Depth", Gran1DepthDefault)
        oParamsDouble.Add("Gran2Depth", Gran2DepthDefault)
        oParamsDouble.Add("Gran3Depth", Gran3DepthDefault)
        oParamsLong.Add("UseSuperelevation", UseSuperelevationDefault)
        oParamsLong.Add("SlopeDirection", SlopeDirectionDefault)
        oParamsLong.Add("InsidePointCode", InsidePointCodeDefault)
        oParamsLong.Add("OutsidePaveEdgePointCode", OutsidePaveEdgePointCodeDefault)
        oParamsString.Add("CustomCurbValues", CustomCurbDefault)
        oParamsString.Add("PointLabelToggles", PointLabelTogglesDefault)
        oParamsDouble.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        oParamsLong.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)
        oParamsLong.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)
    End Sub

    ''' <summary>
    ''' Declares the four outputs with the input defaults as placeholders and display orders 100 to
    ''' 103. DrawImplement rewrites the same four names with computed values once the geometry is
    ''' settled.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)

        Dim oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        ParamUpdate_Double(oParamsDouble, "Paved Width", WidthDefault, 100)
        ParamUpdate_Double(oParamsDouble, "Gravels Crossfall", DefaultSlopeDefault, 101)
        ParamUpdate_Double(oParamsDouble, "Last Depth", Gran3DepthDefault, 102)
        ParamUpdate_Double(oParamsDouble, "Subgrade Crossfall", SubgradeDefaultSlopeDefault, 103)
    End Sub

    ''' <summary>
    ''' Adds or updates an output double named "o" plus the display name with its spaces removed, so
    ''' "Gravels Crossfall" becomes oGravelsCrossfall while the display name keeps its spaces. The
    ''' type is chosen by substring, and Crossfall is tested before Slope, so Subgrade Crossfall
    ''' gets the crossfall type. All arguments are ByRef, but none of them is reassigned.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection, _
                                   ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        Dim oParamDouble As Autodesk.Civil.Runtime.ParamDouble = Nothing
        oParamDouble = oParamsDouble.Add("o" & Name.Replace(" ", ""), Value)
        If oParamDouble IsNot Nothing Then
            oParamDouble.DisplayName = Name
            oParamDouble.Access = CType(2, Autodesk.Civil.Runtime.ParamAccessType)
            If Name.Contains("Crossfall") Then
                oParamDouble.TypeInfo = CType(9, Autodesk.Civil.Runtime.TypeInfoDouble)
            ElseIf Name.Contains("Slope") Then
                oParamDouble.TypeInfo = CType(10, Autodesk.Civil.Runtime.TypeInfoDouble)
            Else
                oParamDouble.TypeInfo = CType(0, Autodesk.Civil.Runtime.TypeInfoDouble)
            End If
            oParamDouble.DisplayOrder = DisplayOrder
        End If
    End Sub

    ''' <summary>
    ''' Returns the parameter only when Val(sVersion) exceeds dVersionTest. For example, "1.02"
    ''' against 1.01 reads it, while "1.01", "1.0" or a non-numeric version (Val gives 0) keep
    ''' vDefault. Because oParams is typed Object, Value is bound at run time, and any failure,
    ''' including a missing key, returns vDefault.
    ''' </summary>
    Private Function GetParameterVersion(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object, ByVal sVersion As String, ByVal dVersionTest As Double) As Object
        ' Get the value of the parameter specified.  If there is a problem, set it to the default value.
        GetParameterVersion = vDefault
        If Val(sVersion) > dVersionTest Then
            Try
                GetParameterVersion = oParams.Value(sParamID)
            Catch
                GetParameterVersion = vDefault  'Collection Doesn't Contain Key
            End Try
        End If
    End Function

    ''' <summary>
    ''' Late-bound read of one named value. Any exception returns vDefault, so a misspelt name never
    ''' stops drawing but quietly yields the default.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object) As Object
        ' Get the value of the parameter specified.  If there is a problem, set it to the default value.
        GetParameter = vDefault
        Try
            GetParameter = oParams.Value(sParamID)
        Catch
            GetParameter = vDefault  'Collection Doesn't Contain Key
        End Try
    End Function

    ''' <summary>
    ''' Runs in two modes. Corridor mode 1 uses only the inputs and the letdown sentinels, while
    ''' other modes also resolve targets and alignment superelevation. Once depths, width and
    ''' crossfalls are fixed, the geometry is computed as numbered points, optionally mirrored, and
    ''' only then added to the corridor, followed by the output and input write-back. The early
    ''' exits leave the station with no geometry.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        Dim oTransactionMgr As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        ' Used to open the alignment for read when superelevation or the letdown crossfall is
        ' queried.
        oTransactionMgr = HostApplicationServices.WorkingDatabase.TransactionManager

        'The ElevationTarget can be a Profile, ProfileView or Spline...
        Dim oElevationTarget As Autodesk.Civil.Runtime.ParamElevationTargetCollection
        ' Targets are looked up below by the names declared in GetLogicalNamesImplement.
        oElevationTarget = corridorState.ParamsElevationTarget

        'The OffsetTarget can be an Alignment, Point or Spline...
        Dim oOffsetTarget As Autodesk.Civil.Runtime.ParamOffsetTargetCollection
        oOffsetTarget = corridorState.ParamsOffsetTarget

        Dim oParamsLongCollection As Autodesk.Civil.Runtime.ParamLongCollection
        oParamsLongCollection = corridorState.ParamsLong

        Dim oParamsDoubleCollection As Autodesk.Civil.Runtime.ParamDoubleCollection
        oParamsDoubleCollection = corridorState.ParamsDouble

        Dim oParamsStringCollection As Autodesk.Civil.Runtime.ParamStringCollection
        oParamsStringCollection = corridorState.ParamsString

        'Find which version of the Subassembly values are being used for.
        Dim sVersion As String = GetVersion(corridorState)

        'SAName Parameters

        'Long Collection
        Dim lSide As Long = CLng(GetParameter(oParamsLongCollection, "Side", SideDefault))
        ' Each input is read by its exact name; a missing or failing entry takes the matching
        ' default without recording an error.
        Dim lCurbType As Long = CLng(GetParameter(oParamsLongCollection, "CurbType", CurbTypeDefault))
        Dim lCurbInsertionType As Long = CLng(GetParameter(oParamsLongCollection, "CurbInsertionType", CurbInsertionTypeDefault))
        Dim lCurbGravels As Long = CLng(GetParameter(oParamsLongCollection, "CurbGravels", CurbGravelsDefault))

        'Double Collection
        Dim dLetdown As Double = CDbl(GetParameterVersion(oParamsDoubleCollection, "Letdown", LetdownDefault, sVersion, 1.01))
        Dim dWidth As Double = CDbl(GetParameter(oParamsDoubleCollection, "Width", WidthDefault))
        Dim dBedWidth As Double = CDbl(GetParameter(oParamsDoubleCollection, "BedWidth", BedWidthDefault))
        Dim dBedDepth As Double = CDbl(GetParameter(oParamsDoubleCollection, "BedDepth", BedDepthDefault))
        Dim dDefaultSlope As Double = CDbl(GetParameter(oParamsDoubleCollection, "DefaultSlope", DefaultSlopeDefault))
        Dim dPave1Depth As Double = CDbl(GetParameter(oParamsDoubleCollection, "Pave1Depth", Pave1DepthDefault))
        Dim dPave2Depth As Double = CDbl(GetParameter(oParamsDoubleCollection, "Pave2Depth", Pave2DepthDefault))
        Dim dGran1Depth As Double = CDbl(GetParameter(oParamsDoubleCollection, "Gran1Depth", Gran1DepthDefault))
        Dim dGran2Depth As Double = CDbl(GetParameter(oParamsDoubleCollection, "Gran2Depth", Gran2DepthDefault))
        Dim dGran3Depth As Double = CDbl(GetParameter(oParamsDoubleCollection, "Gran3Depth", Gran3DepthDefault))

        Dim lUseSuperelevation As Long = CLng(GetParameter(oParamsLongCollection, "UseSuperelevation", UseSuperelevationDefault))
        Dim lSlopeDirection As Long = CLng(GetParameter(oParamsLongCollection, "SlopeDirection", SlopeDirectionDefault))
        Dim lInsidePointCode As Long = CLng(GetParameter(oParamsLongCollection, "InsidePointCode", InsidePointCodeDefault))
        Dim lOutsidePaveEdgePointCode As Long = CLng(GetParameter(oParamsLongCollection, "OutsidePaveEdgePointCode", OutsidePaveEdgePointCodeDefault))

        'String Collection
        Dim sCustomCurbValues As String = CStr(GetParameter(oParamsStringCollection, "CustomCurbValues", PointLabelTogglesDefault))
        Dim sPointLabelToggles As String = CStr(GetParameter(oParamsStringCollection, "PointLabelToggles", PointLabelTogglesDefault))

        'Double Collection
        Dim dSubgradeDefaultSlope As Double = CDbl(GetParameter(oParamsDoubleCollection, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault))

        'Long Collection
        Dim lSubgradeSuperelevation As Long = CLng(GetParameter(oParamsLongCollection, "SubgradeSuperelevation", SubgradeSuperelevationDefault))
        Dim lSubgradeUseSuperelevation As Long = CLng(GetParameter(oParamsLongCollection, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault))

        'Assign default values and set Customizations code
        Dim GutterPointCode As Long = GutterPointCodeDefault
        Dim CurbFacePointCode As Long = CurbFacePointCodeDefault
        Dim CurbBackPointCode As Long = CurbBackPointCodeDefault
        Dim BeddingDepthPointCode As Long = BeddingDepthPointCodeDefault
        ' SetBCLaneCodes runs before every GetBCLaneCodes lookup. Each lookup returns the code
        ' string for a layer, either its surface code or its material name, for use when links and
        ' shapes are added.
        SetBCLaneCodes()
        Dim Pave1CodeTC As String = GetBCLaneCodes(bcSurfaceType.kPave1, bcCodesType.kSurface)
        Dim Pave2CodeTC As String = GetBCLaneCodes(bcSurfaceType.kPave2, bcCodesType.kSurface)
        Dim Gran1CodeTC As String = GetBCLaneCodes(bcSurfaceType.kGran1, bcCodesType.kSurface)
        Dim Gran2CodeTC As String = GetBCLaneCodes(bcSurfaceType.kGran2, bcCodesType.kSurface)
        Dim Gran3CodeTC As String = GetBCLaneCodes(bcSurfaceType.kGran3, bcCodesType.kSurface)
        Dim CurbCodeTC As String = GetBCLaneCodes(bcSurfaceType.kCurb, bcCodesType.kSurface)
        Dim TopCodeTC As String = GetBCLaneCodes(bcSurfaceType.kTop, bcCodesType.kSurface)
        Dim DatumCodeTC As String = GetBCLaneCodes(bcSurfaceType.kDatum, bcCodesType.kSurface)
        Dim SubgradeCodeTC As String = GetBCLaneCodes(bcSurfaceType.kSubgrade, bcCodesType.kSurface)
        Dim Pave1MaterialTC As String = GetBCLaneCodes(bcSurfaceType.kPave1, bcCodesType.kMaterial)
        Dim Pave2MaterialTC As String = GetBCLaneCodes(bcSurfaceType.kPave2, bcCodesType.kMaterial)
        Dim Gran1MaterialTC As String = GetBCLaneCodes(bcSurfaceType.kGran1, bcCodesType.kMaterial)
        Dim Gran2MaterialTC As String = GetBCLaneCodes(bcSurfaceType.kGran2, bcCodesType.kMaterial)
        Dim Gran3MaterialTC As String = GetBCLaneCodes(bcSurfaceType.kGran3, bcCodesType.kMaterial)
        Dim CurbMaterialTC As String = GetBCLaneCodes(bcSurfaceType.kCurb, bcCodesType.kMaterial)
        ' Pads the flags to six so that the Substring calls below cannot run past the end: "NYY"
        ' becomes "NYYNNN". Characters beyond the sixth are kept but ignored.
        If sPointLabelToggles.Length < 6 Then sPointLabelToggles &= StrDup(6 - sPointLabelToggles.Length, "N"c)
        ' A label is an empty string unless its flag is "Y", so an unlabeled point is added with
        ' no code.
        Dim GutterTC As String = If(sPointLabelToggles.Substring(0, 1) = "Y", GetBCLaneCodes(bcSurfaceType.kTop, lInsidePointCode), "")
        Dim OuterPavedEdgeTC As String = If(sPointLabelToggles.Substring(1, 1) = "Y", GetBCLaneCodes(bcSurfaceType.kTop, lOutsidePaveEdgePointCode), "")
        Dim CurbFaceTC As String = If(sPointLabelToggles.Substring(2, 1) = "Y", GetBCLaneCodes(bcSurfaceType.kTop, GutterPointCode), "")
        Dim BeddingDepthTC As String = If(sPointLabelToggles.Substring(3, 1) = "Y", GetBCLaneCodes(bcSurfaceType.kTop, CurbFacePointCode), "")
        Dim CurbBackTC As String = If(sPointLabelToggles.Substring(4, 1) = "Y", GetBCLaneCodes(bcSurfaceType.kTop, CurbBackPointCode), "")
        Dim CurbDepthTC As String = If(sPointLabelToggles.Substring(5, 1) = "Y", GetBCLaneCodes(bcSurfaceType.kTop, BeddingDepthPointCode), "")

        'check for input errors
        If dWidth < 0.0 Then
            ' A negative input is reported and replaced by its default, and drawing carries on.
            ' Zero is accepted for every dimension checked here.
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Width", SASName)
            dWidth = WidthDefault
        End If
        If dBedWidth < 0.0 Then
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "BedWidth", SASName)
            dBedWidth = BedWidthDefault
        End If
        If dBedDepth < 0.0 Then
            ' BedDepth is reported with a different error value from the other inputs, but it is
            ' handled the same way.
            RecordError(corridorState, CType(&H80040017, Autodesk.Civil.Runtime.CorridorError), "BedDepth", SASName)
            dBedDepth = BedDepthDefault
        End If
        If dPave1Depth < 0.0 Then
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Pave1Depth", SASName)
            dPave1Depth = Pave1DepthDefault
        End If
        If dPave2Depth < 0.0 Then
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Pave2Depth", SASName)
            dPave2Depth = Pave2DepthDefault
        End If
        If dGran1Depth < 0.0 Then
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Gran1Depth", SASName)
            dGran1Depth = Gran1DepthDefault
        End If
        If dGran2Depth < 0.0 Then
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Gran2Depth", SASName)
            dGran2Depth = Gran2DepthDefault
        End If
        If dGran3Depth < 0.0 Then
            RecordError(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Gran3Depth", SASName)
            dGran3Depth = Gran3DepthDefault
        End If

        'Set dFlip to -1 for L side curb
        Dim dFlip As Double = 1.0
        ' Every width and curb dimension is multiplied by dFlip, so side 1 mirrors the layout
        ' toward negative offsets.
        If lSide = 1 Then
            dFlip = -1.0
        End If

        'Set dFlipSlopeDir to -1 for reverse slope
        Dim dFlipSlopeDir As Double = 1.0
        ' dFlipSlopeDir negates crossfalls. A reversed SlopeDirection combined with an insertion
        ' type of 20 or more inverts it twice, so it returns to 1.
        If lSlopeDirection.Equals(1L) Then
            dFlipSlopeDir = -1.0
        End If

        'change flip in dFlipSlopeDir if the target side is opp. of the slope direction
        If lCurbInsertionType >= 20 Then dFlipSlopeDir = dFlipSlopeDir * -1.0

        'Use Civil 3D API to obtain values for the current station being calculated.
        Dim oAlignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing
        Dim oPointInMem As New Autodesk.Civil.DatabaseServices.PointInMem
        Dim objId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        ' Fills objId with the alignment and oPointInMem with the origin's station, offset and
        ' elevation. The target lookups and superelevation queries below use these values.
        GetAlignmentAndOrigin(corridorState, objId, oPointInMem)

        ' Assigning Nothing to a Double gives 0.0.
        Dim dResultOffset As Double = Nothing
        Dim dResultElevation As Double = Nothing
        Dim dResultSlope As Double = Nothing
        Dim dShoulderCrossfall As Double = DefaultSlopeDefault
        ' The value 777 marks a curb crossfall that is not yet chosen. GetCurbPoints treats 999 as
        ' needing no curb slope adjustment and -999 as sloping away at the letdown, and uses any
        ' other value as the actual crossfall.
        Dim dLetdownElevation As Double = 777.0 'Letdown
        Dim dCurbElevationCalculated As Double = 777.0
        Dim dCurbElevation As Double = 777.0
        Dim bLetdownZero As Boolean = False
        ' Replaced only when a Subgrade Inside Elevation target is read; the default depths give
        ' 0.7.
        Dim dTotalGranDepth As Double = dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth
        Dim bCurbElevationGiven As Boolean = False
        Dim dCurbLetdown As Double = 0.0

        ' In mode 1, targets and alignment data are not consulted. The crossfalls are the inputs
        ' scaled by dFlipSlopeDir.
        If corridorState.Mode = CType(1, Autodesk.Civil.Runtime.CorridorMode) Then
            dShoulderCrossfall = dDefaultSlope * dFlipSlopeDir
            If lSubgradeSuperelevation = 0 Then ' Use same values as shoulder for now.  Use actual SE in second pass.
                dSubgradeDefaultSlope = dShoulderCrossfall
            Else
                dSubgradeDefaultSlope = dSubgradeDefaultSlope * dFlipSlopeDir ' Use custom value, which should work unless sloped away from slope direction
            End If

            ' Types 0/20 and 1/21 select the 999 and -999 sentinels. Every other type uses the
            ' shoulder crossfall directly for the curb.
            Select Case lCurbInsertionType
                Case 0, 20
                    dLetdownElevation = 999.0
                Case 1, 21
                    dLetdownElevation = -999.0
                Case Else
                    dLetdownElevation = dShoulderCrossfall
            End Select

        Else ' if not base calc

            Try
                Dim oWidthOffsetTarget As Autodesk.Civil.DatabaseServices.WidthOffsetTarget = Nothing

                ' Throws when no Paved Width target is attached; the outer Catch then keeps the
                ' Width input.
                oWidthOffsetTarget = oOffsetTarget.Value("Paved Width")
                If CalcAlignmentOffsetToThisAlignment(objId, oPointInMem.Station, oWidthOffsetTarget, GetSide(lSide), dResultOffset, dResultElevation, dResultSlope) Then
                    ' And binds tighter than Or. The test therefore reads (target beyond the
                    ' origin on side 1) or (target before the origin on side 0). A target on the
                    ' wrong side of the origin records an error and ends drawing for the station.
                    If dResultOffset > oPointInMem.Offset And lSide = 1 Or _
                        dResultOffset < oPointInMem.Offset And lSide = 0 Then
                        RecordError(corridorState, CType(&H80040016, Autodesk.Civil.Runtime.CorridorError), "Paved width target", SASName)
                        Exit Sub
                    ElseIf dResultOffset = oPointInMem.Offset Then
                        dWidth = 0.0
                    Else
                        ' An origin at offset 5.0 and a target at 6.8 on side 0 give a width of
                        ' 1.8.
                        dWidth = Math.Abs(dResultOffset - oPointInMem.Offset)
                    End If
                Else
                    ' If the offset cannot be computed, the width keeps the input value and only a
                    ' warning is recorded.
                    RecordWarning(corridorState, CType(&H80040004, Autodesk.Civil.Runtime.CorridorError), "Paved Width", SASName)
                End If
            Catch
                'Parameter is Not specified
            End Try

            ' With no layer depth at all there is nothing to shape, so the station is left without
            ' geometry after a warning.
            If dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth = 0 Then
                RecordWarning(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Pave and gravel materials have no depth", SASName)
                Exit Sub
            End If

            Try
                ' The outer Try catches a missing target, and the inner Try catches a failed
                ' elevation read at the station. On success the absolute value is kept and
                ' bLetdownZero is set, which later scales the value by 0.001.
                Dim oElevationTargetLetdown As Autodesk.Civil.DatabaseServices.SlopeElevationTarget = oElevationTarget.Value("Curb Letdown")
                Try
                    dCurbLetdown = Math.Abs(oElevationTargetLetdown.GetElevation(objId, oPointInMem.Station, GetSide(lSide)))
                    bLetdownZero = True
                Catch
                    RecordWarning(corridorState, CType(&H80040010, Autodesk.Civil.Runtime.CorridorError), "Curb Letdown", SASName)
                End Try
            Catch
                'Parameter is Not specified
            End Try

            Try
                ' The target is kept both as an absolute elevation and as the rise above the
                ' origin; the rise overrides the crossfall below.
                Dim oElevationTargetElevation As Autodesk.Civil.DatabaseServices.SlopeElevationTarget = oElevationTarget.Value("Curb Elevation")
                Try
                    dCurbElevation = oElevationTargetElevation.GetElevation(objId, oPointInMem.Station, GetSide(lSide))
                    dCurbElevationCalculated = dCurbElevation - oPointInMem.Elevation
                    bCurbElevationGiven = True
                Catch
                    RecordWarning(corridorState, CType(&H80040010, Autodesk.Civil.Runtime.CorridorError), "Curb Elevation", SASName)
                End Try
            Catch
                'Parameter is Not specified
            End Try

            ' Superelevation is queried only when it is turned on and no Curb Elevation target
            ' supplied a rise; otherwise DefaultSlope stands.
            If lUseSuperelevation = 0 Or bCurbElevationGiven Then
                dShoulderCrossfall = dDefaultSlope
            Else 'Use actual crossfall if SE is being used and a target elevation is not given
                dShoulderCrossfall = dDefaultSlope
                Try
                    ' If the alignment cannot be opened or queried, the Catch keeps DefaultSlope.
                    ' lUseSuperelevation values outside 1 to 8 also keep it.
                    oAlignment = CType(oTransactionMgr.GetObject(objId, OpenMode.ForRead, False), Autodesk.Civil.DatabaseServices.Alignment)
                    Select Case lUseSuperelevation
                        Case 1
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(1, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 2
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(3, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 3
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(259, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 4
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(257, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 5
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(0, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 6
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(2, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 7
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(258, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                        Case 8
                            dShoulderCrossfall = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, CType(256, Autodesk.Civil.SuperelevationCrossSegmentType), True)
                    End Select
                Catch
                    'Alignment Missing?  Leave the crossfall as dDefaultSlope.
                End Try
            End If
            ' A curb elevation target fixes the crossfall as rise over width: a rise of 0.06 over
            ' 1.5 gives 0.04. With zero width the division is skipped and the earlier crossfall
            ' stands.
            If bCurbElevationGiven And dWidth > 0.0 Then
                dShoulderCrossfall = dCurbElevationCalculated / dWidth
                dShoulderCrossfall = dShoulderCrossfall * dFlipSlopeDir
            End If
            ' The subgrade crossfall is derived here from the shoulder crossfall and the subgrade
            ' inputs, before both crossfalls are flipped again below.
            dSubgradeDefaultSlope = GetSubgradeSuper(lSubgradeSuperelevation, lSubgradeUseSuperelevation, dShoulderCrossfall, dSubgradeDefaultSlope, dDefaultSlope, oAlignment, oPointInMem.Station, corridorState, oTransactionMgr, SASName)

            '  reset crossfalls to bldg L
            dShoulderCrossfall = dShoulderCrossfall * dFlipSlopeDir
            ' Both crossfalls are multiplied by dFlipSlopeDir again. On the curb elevation path
            ' this cancels the multiplication above, so a rise ratio of 0.04 ends as 0.04 whatever
            ' the slope direction.
            dSubgradeDefaultSlope = dSubgradeDefaultSlope * dFlipSlopeDir
            ' The value -999 means that no pavement segment has been chosen. The cases below
            ' replace it with a side-dependent segment value for the alignment query.
            Dim iSuperPavement As Integer = -999 'No 3D super in Tops OR Subgrades
            ' For n from 2 to 5, types n, n+5, n+20 and n+25 share a pavement segment and keep the
            ' 777 marker for the query below. Types 6, 11, 26 and 31 take the shoulder crossfall
            ' directly. Types with no case also keep 777, with iSuperPavement left at -999.
            Select Case lCurbInsertionType
                Case 3, 8, 23, 28
                    iSuperPavement = If(lSide = 1, 3, 259)
                Case 2, 7, 22, 27
                    iSuperPavement = If(lSide = 1, 1, 257)
                Case 5, 10, 25, 30
                    iSuperPavement = If(lSide = 1, 2, 258)
                Case 4, 9, 24, 29
                    iSuperPavement = If(lSide = 1, 0, 256)
                Case 6, 11, 26, 31
                    dLetdownElevation = dShoulderCrossfall
                Case 0, 20
                    dLetdownElevation = 999.0
                Case 1, 21
                    dLetdownElevation = -999.0
            End Select
            ' Only the 777 marker leads here. The alignment cross slope at the station is scaled
            ' by dFlipSlopeDir, and any failure falls back to the 999 sentinel, which
            ' GetCurbPoints treats as needing no curb slope adjustment.
            If dLetdownElevation = 777.0 Then ' Crossfall set by paved surface
                'Get the value of the elevation changes at the curb
                oAlignment = CType(oTransactionMgr.GetObject(objId, OpenMode.ForRead, False), Autodesk.Civil.DatabaseServices.Alignment)
                Try
                    dLetdownElevation = oAlignment.GetCrossSlopeAtStation(oPointInMem.Station, iSuperPavement, True) ' true for 3D application
                    dLetdownElevation = dLetdownElevation * dFlipSlopeDir
                Catch
                    dLetdownElevation = 999.0
                End Try
            End If

            Try
                ' A Subgrade Inside Elevation target fixes the total depth at the origin. The
                ' deepest layer with nonzero depth absorbs the difference, and the shallower
                ' layers keep their inputs.
                Dim oElevationTargetSubgradeElevation As Autodesk.Civil.DatabaseServices.SlopeElevationTarget = oElevationTarget.Value("Subgrade Inside Elevation")

                Try
                    Dim dSubgradeElevation As Double = oElevationTargetSubgradeElevation.GetElevation(objId, oPointInMem.Station, GetSide(lSide))
                    ' Example: an origin at 100.0 and a subgrade at 99.5 give 0.5. With the
                    ' default depths the layers above Gran3 take 0.4, so Gran3 becomes 0.1. If the
                    ' layers above already exceed the total, a warning is recorded and the depths
                    ' stay as input.
                    dTotalGranDepth = (oPointInMem.Elevation - dSubgradeElevation)
                    If dGran3Depth > 0 Then
                        If dTotalGranDepth - (dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth) >= 0 Then
                            dGran3Depth = dTotalGranDepth - (dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth)
                        Else
                            RecordWarning(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Depth above subgrade - inside elevation target should be adjusted", SASName)
                        End If
                    ElseIf dGran2Depth > 0 Then
                        If dTotalGranDepth - (dPave1Depth + dPave2Depth + dGran1Depth) >= 0 Then
                            dGran2Depth = dTotalGranDepth - (dPave1Depth + dPave2Depth + dGran1Depth)
                        Else
                            RecordWarning(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Depth above subgrade - inside elevation target should be adjusted", SASName)
                        End If
                    ElseIf dGran1Depth > 0 Then
                        If dTotalGranDepth - (dPave1Depth + dPave2Depth) >= 0 Then
                            dGran1Depth = dTotalGranDepth - (dPave1Depth + dPave2Depth)
                        Else
                            RecordWarning(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Depth above subgrade - inside elevation target should be adjusted", SASName)
                        End If
                    ElseIf dPave2Depth > 0 Then
                        If dTotalGranDepth - dPave1Depth >= 0 Then
                            dPave2Depth = dTotalGranDepth - dPave1Depth
                        Else
                            RecordWarning(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Depth above subgrade - inside elevation target should be adjusted", SASName)
                        End If
                    Else
                        If dTotalGranDepth >= 0 Then
                            dPave1Depth = dTotalGranDepth
                        Else
                            RecordWarning(corridorState, CType(&H80040014, Autodesk.Civil.Runtime.CorridorError), "Depth above subgrade - inside elevation target should be adjusted", SASName)
                        End If
                    End If
                Catch
                    RecordWarning(corridorState, CType(&H80040004, Autodesk.Civil.Runtime.CorridorError), "Subgrade Inside Elevation", SASName)
                End Try
            Catch
                'Parameter is Not specified
            End Try

        End If

        'Calculate offsets and elevations for curb per values selected.
        Dim dCurbOffsets(6) As Double
        ' Index 0 of every array is left unused. The curb arrays hold vertices 1 to 6, and the
        ' layer arrays hold points 1 to 16 in the numbering of oCorridorAddedPoints.
        Dim dCurbElevations(6) As Double
        Dim dOffsets(26) As Double
        Dim dElevations(26) As Double

        Dim dLastDepth As Double = 0.0   'This value will be assigned to the parameter, oLastDepth
        ' Point 1 is the origin itself, and all offsets and elevations stay relative to it.
        dOffsets(1) = 0.0
        dElevations(1) = 0.0
        ' Default example on side 0: width 1.5 and crossfall -0.02 put point 2 at offset 1.5 and
        ' elevation -0.03, and curb vertex 1 starts there.
        dOffsets(2) = dOffsets(1) + (dFlip * dWidth)      'Curb Face
        dElevations(2) = dElevations(1) + (dWidth * dShoulderCrossfall)
        dCurbOffsets(1) = dOffsets(2)
        dCurbElevations(1) = dElevations(2)

        ' Curb Letdown
        'get letdown info
        If Not bLetdownZero Then
            ' The input letdown is already in drawing units. A target value is scaled by 0.001, so
            ' 25 becomes 0.025.
            dCurbLetdown = dLetdown
        Else 'convert to meters for function use
            dCurbLetdown = dCurbLetdown * 0.001
        End If

        ' Nothing has been added to the corridor yet, so on a false return the station stays empty
        ' and no parameters are written back.
        If Not GetCurbPoints(dFlip, lCurbType, dLetdownElevation, dCurbLetdown, sCustomCurbValues, dCurbOffsets, dCurbElevations) Then
            RecordWarning(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Invalid curb definition", SASName)
            Return ' Exit the subassembly
        End If

        'Reset Curb Face, Top B Curb
        dOffsets(3) = dOffsets(1)
        ' Odd points 3, 5, 7, 9 and 11 stack the layer bottoms vertically at the origin. The
        ' default depths place them at -0.1, -0.1, -0.25, -0.4 and -0.7.
        dElevations(3) = dElevations(1) - dPave1Depth

        'Define remaining pavement and material thicknesses
        dOffsets(5) = dOffsets(3)
        dElevations(5) = dElevations(3) - dPave2Depth
        dOffsets(7) = dOffsets(5)
        dElevations(7) = dElevations(5) - dGran1Depth
        dOffsets(9) = dOffsets(7)
        dElevations(9) = dElevations(7) - dGran2Depth
        dOffsets(11) = dOffsets(9)
        dElevations(11) = dElevations(9) - dGran3Depth

        'Recalculate layer depths if paved width is 0.0
        If dWidth = 0.0 Then
            ' With no paved width, the layer bottoms move to the offset of curb vertex 6. A bottom
            ' keeps its stacked elevation only when its cumulative depth reaches at least as deep
            ' as vertex 6 and curb gravels are on; otherwise it is clamped to the elevation of
            ' vertex 6.
            dOffsets(5) = dCurbOffsets(6)
            dOffsets(7) = dCurbOffsets(6)
            dOffsets(9) = dCurbOffsets(6)
            dOffsets(11) = dCurbOffsets(6)
            dElevations(5) = dCurbElevations(6)
            If dPave1Depth + dPave2Depth + dGran1Depth < Math.Abs(dCurbElevations(6)) Or lCurbGravels.Equals(0L) Then
                dElevations(7) = dCurbElevations(6)
            Else
                dElevations(7) = dElevations(1) - dPave1Depth - dPave2Depth - dGran1Depth
            End If
            If dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth < Math.Abs(dCurbElevations(6)) Or lCurbGravels.Equals(0L) Then
                dElevations(9) = dCurbElevations(6)
            Else
                dElevations(9) = dElevations(1) - dPave1Depth - dPave2Depth - dGran1Depth - dGran2Depth
            End If
            If dPave1Depth + dPave2Depth + dGran1Depth + dGran2Depth + dGran3Depth < Math.Abs(dCurbElevations(6)) Or lCurbGravels.Equals(0L) Then
                dElevations(11) = dCurbElevations(6)
            Else
                dElevations(11) = dElevations(1) - dPave1Depth - dPave2Depth - dGran1Depth - dGran2Depth - dGran3Depth
            End If

        End If

        'Move gutter arm points for full/partial/no curb bedding
        Dim dGutterArmInsideElevation As Double
        ' dGutterArmInsideElevation receives an offset. With curb gravels it is the outermost of
        ' curb vertices 4 and 5 in the build direction, which is 2.1 for the default curb;
        ' otherwise it is the offset of gutter vertex 6.
        If lCurbGravels.Equals(1L) Then
            If dFlip > 0.0 Then
                dGutterArmInsideElevation = Math.Max(dCurbOffsets(4), dCurbOffsets(5))
            Else
                dGutterArmInsideElevation = Math.Min(dCurbOffsets(4), dCurbOffsets(5))
            End If
        Else
            dGutterArmInsideElevation = dCurbOffsets(6)
        End If

        'Flags used in creating Outside: DH, I, K added the points, use adjacent point elevations
        Dim UseExistingElev(26) As Boolean
        ' UseExistingElev marks points whose position came from a cut against the curb line rather
        ' than from a free arm end. Curb slots 21 and 26 are always treated as existing.
        UseExistingElev(21) = True
        UseExistingElev(26) = True

        'Shoulder Arm Points (Gutter - Curb Face)
        Dim IntersectPoint As Integer = 4
        ' Extends each layer bottom from its origin point (odd index) out to the arm offset at the
        ' even indices 4 to 12. It then tries to cut that line at the curb line running from
        ' vertex 1 to vertex 6.
        Do While IntersectPoint < 13
            'Intersect and Update Point 
            Dim GranPaveThickness As Double
            Dim dCrossSlope As Double
            ' A line with no material beneath it is the subgrade, so it takes the subgrade
            ' crossfall. For point 4 with the defaults the thickness below is 0 + 0.15 + 0.15 +
            ' 0.3 = 0.6, so the shoulder crossfall applies; point 12 always has 0.
            GranPaveThickness = If(IntersectPoint < 6, dPave2Depth, 0.0) + If(IntersectPoint < 8, dGran1Depth, 0.0) + If(IntersectPoint < 10, dGran2Depth, 0.0) + If(IntersectPoint < 12, dGran3Depth, 0.0)
            dCrossSlope = If(GranPaveThickness = 0, dSubgradeDefaultSlope, dShoulderCrossfall)

            dOffsets(IntersectPoint) = dGutterArmInsideElevation
            ' Default example with crossfall -0.02: before the cut test, point 4 goes to offset
            ' 2.1 at elevation -0.1 + 2.1 * -0.02 = -0.142.
            dElevations(IntersectPoint) = dElevations(IntersectPoint - 1) + Math.Abs(dOffsets(IntersectPoint) - dOffsets(IntersectPoint - 1)) * dCrossSlope

            'Intersect arm line
            If Intersect(dCurbOffsets(1), dCurbElevations(1), dCurbOffsets(6), dCurbElevations(6), _
                         dOffsets(IntersectPoint - 1), dElevations(IntersectPoint - 1), dOffsets(IntersectPoint), dElevations(IntersectPoint), _
                         dOffsets(IntersectPoint), dElevations(IntersectPoint), ExtensionType.kSecond) Then
                ' On a hit, Intersect has already written the cut point into this slot, so the arm
                ' ends at the curb.
                UseExistingElev(IntersectPoint) = True
            Else
                ' On a miss, the arm end stays at the arm offset. For points 4 and 6, a vertical
                ' through gutter vertex 6 is also cut against the arm line and stored in slot 13
                ' or 14. Those slots serve as substitute arm ends when the layer rings are drawn.
                UseExistingElev(IntersectPoint) = False

                'Make sure point 6 is not below the projection of the top surface lines: DH, I and K.  Used in paved section modifications below.
                If IntersectPoint = 4 Or IntersectPoint = 6 Then Intersect(dCurbOffsets(6), dCurbElevations(6) + 10, dCurbOffsets(6), dCurbElevations(6), dOffsets(IntersectPoint - 1), dElevations(IntersectPoint - 1), dOffsets(IntersectPoint), dElevations(IntersectPoint), dOffsets(IntersectPoint / 2 + 11), dElevations(IntersectPoint / 2 + 11), ExtensionType.kBoth)
            End If

            'Increment to the next point
            IntersectPoint += 2
        Loop

        'To ensure minimum Bedding Depth
        'first compare distance in vertical direction fromCurvePoint to paveOffset
        'when compare paveOffset, ignore the GranX_Depth, cause intersect function will extend the curve to the line
        'if the distance is smaller than dBedDepth, then we need to modify surfaces (GranY_Depth) below curve
        'cause Intersect function will give you the Offset at new elevation
        'this is a bed, below Gran3Depth line, lower than Gran2Depth offset, lower than Gran1depth offset

        Dim GranPaveBedModify As Integer
        ' Working values for the bedding check: GranPaveBedModify is the even arm point to lower,
        ' NewOrigin is the depth shortfall, and CS/US receive a modified arm end.
        Dim NewOrigin As Double
        Dim IntersectPaveBed5 As Boolean
        Dim IntersectPaveBed4 As Boolean
        Dim CS As Double
        Dim US As Double

        ' The bedding check runs only with a positive bedding depth and either curb gravels turned
        ' on or a paved width present.
        If dBedDepth > 0.0 And (lCurbGravels.Equals(1L) Or dWidth > 0.0) Then
            ' Modify surfaces below top B curb for bedding
            GranPaveBedModify = 8
            ' Picks the first layer bottom whose arm still passes under the curb and whose layer
            ' has depth: Gran1 (8), otherwise Gran2 (10), otherwise Gran3 (12).
            If UseExistingElev(8) Or dGran1Depth.Equals(0.0) Then
                GranPaveBedModify = 10
                If UseExistingElev(10) Or dGran2Depth.Equals(0.0) Then
                    GranPaveBedModify = 12
                End If
            End If

            ' If the chosen Gran3 arm met the curb, no granular material lies under it, so the
            ' check ends with an info message.
            If Not UseExistingElev(GranPaveBedModify) Then

                ' Points 15 and 16 become the arm line directly beneath gutter vertex 6 and curb
                ' vertex 5. Both cuts must succeed for the depth check to run.
                IntersectPaveBed5 = Intersect(dCurbOffsets(6), dCurbElevations(6) + 10, dCurbOffsets(6), dCurbElevations(6), dOffsets(GranPaveBedModify - 1), dElevations(GranPaveBedModify - 1), dOffsets(GranPaveBedModify), dElevations(GranPaveBedModify), dOffsets(15), dElevations(15), ExtensionType.kBoth)
                IntersectPaveBed4 = Intersect(dCurbOffsets(5), dCurbElevations(5) + 10, dCurbOffsets(5), dCurbElevations(5), dOffsets(GranPaveBedModify - 1), dElevations(GranPaveBedModify - 1), dOffsets(GranPaveBedModify), dElevations(GranPaveBedModify), dOffsets(16), dElevations(16), ExtensionType.kBoth) ' 16 is DM

                If IntersectPaveBed5 And IntersectPaveBed4 Then

                    ' The clearance under each vertex is compared with BedDepth less a tolerance
                    ' of 0.005. Example: vertex 6 at -0.23 over an arm at -0.30 leaves 0.07, so
                    ' with BedDepth 0.1 the shortfall is 0.03. The larger of the two shortfalls
                    ' becomes NewOrigin.
                    If dCurbElevations(6) - dElevations(15) < dBedDepth - 0.005 Or dCurbElevations(5) - dElevations(16) < dBedDepth - 0.005 Then
                        'need to change dGran_Depth
                        NewOrigin = Math.Max(dBedDepth - (dCurbElevations(6) - dElevations(15)), dBedDepth - (dCurbElevations(5) - dElevations(16)))
                        ' When a granular layer with depth lies below the chosen line, it must be
                        ' at least as thick as the shortfall; otherwise the adjustment is dropped
                        ' with an info message.
                        If GranPaveBedModify < 10 And dGran2Depth > 0 Then ' gran2 is present below top gran1
                            If dGran2Depth < NewOrigin Then
                                RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth is not achieved, Gran2 material does not have the necessary depth.", SASName)
                                NewOrigin = 0.0
                            End If
                        ElseIf GranPaveBedModify < 12 And dGran3Depth > 0 Then 'gran3 is present below top gran2
                            If dGran3Depth < NewOrigin Then
                                RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth is not achieved, Gran3 material does not have the necessary depth.", SASName)
                                NewOrigin = 0.0
                            End If
                        End If
                        ' Points 15 and 16 become the arm line lowered by the shortfall, spanning
                        ' from the origin-side point to the arm end.
                        If NewOrigin > 0 Then
                            dOffsets(15) = dOffsets(GranPaveBedModify - 1)
                            dElevations(15) = dElevations(GranPaveBedModify - 1) - NewOrigin
                            dOffsets(16) = dOffsets(GranPaveBedModify)
                            dElevations(16) = dElevations(GranPaveBedModify) - NewOrigin
                            ' With a shoulder, point 15 moves to where the lowered line crosses a
                            ' vertical BedWidth behind curb vertex 1. A 45-degree line running
                            ' down and outward from there locates the new arm end CS, US on the
                            ' original arm line.
                            If dWidth > 0.0 Then ' Assume shoulder modification
                                'Find the surface modification point - the point on the line perpendicular to the arm that goes through the new bedding depth
                                If Intersect(dCurbOffsets(1) - dFlip * dBedWidth, dCurbElevations(1), dCurbOffsets(1) - dFlip * dBedWidth, dCurbElevations(1) - 10, dOffsets(15), dElevations(15), dOffsets(16), dElevations(16), dOffsets(15), dElevations(15), ExtensionType.kBoth) Then 'dOffsets(15), dElevations(15) = changing point, now perp point.

                                    ' Calculate the intersecting surface modification point
                                    If Intersect(dOffsets(15), dElevations(15), dOffsets(15) + dFlip * 10, dElevations(15) - 10, dOffsets(GranPaveBedModify - 1), dElevations(GranPaveBedModify - 1), dOffsets(GranPaveBedModify), dElevations(GranPaveBedModify), CS, US, ExtensionType.kBoth) Then
                                        ' The new end must not fall behind the origin in the build
                                        ' direction; otherwise the shoulder is too narrow and the
                                        ' adjustment is dropped.
                                        If CS * dFlip >= 0 Then
                                            dOffsets(GranPaveBedModify) = CS
                                            dElevations(GranPaveBedModify) = US
                                            ' Modify the crossfall line if necessary
                                            If GranPaveBedModify = 8 And dGran2Depth = 0.0 Then
                                                ' Zero-depth layers below share the modified arm end
                                                ' so that their lines stay coincident with it.
                                                dOffsets(10) = CS
                                                dElevations(10) = US
                                                If dGran3Depth = 0.0 Then
                                                    dOffsets(12) = CS
                                                    dElevations(12) = US
                                                End If
                                            ElseIf GranPaveBedModify = 10 And dGran3Depth = 0.0 Then
                                                dOffsets(12) = CS
                                                dElevations(12) = US
                                            End If
                                        Else
                                            RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth/width is not achieved, paved width is insufficient.", SASName)
                                            NewOrigin = 0.0
                                        End If
                                    Else
                                        RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth is not achieved, unable to calculate surface modification.", SASName)
                                        NewOrigin = 0.0
                                    End If
                                Else
                                    RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth is not achieved, unable to calculate surface modification.", SASName)
                                    NewOrigin = 0.0
                                End If

                            Else ' Assume gutter modification
                                ' Without a shoulder, the whole arm is replaced by the lowered
                                ' line.
                                dOffsets(GranPaveBedModify - 1) = dOffsets(15)
                                dElevations(GranPaveBedModify - 1) = dElevations(15)
                                dOffsets(GranPaveBedModify) = dOffsets(16)
                                dElevations(GranPaveBedModify) = dElevations(16)
                            End If
                        End If
                    End If
                Else
                    ' If either vertical fails to cut the arm line, the depth cannot be checked
                    ' and nothing is changed.
                    RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth may not be achieved, unable to check depth.", SASName)
                    NewOrigin = 0.0
                End If
            Else
                RecordInfo(corridorState, CType(0, Autodesk.Civil.Runtime.CorridorError), "Minimum bedding depth is not achieved, Gran1/2/3 material does not extend below the curb.", SASName)
                NewOrigin = 0.0
            End If
        Else
            NewOrigin = 0.0
        End If

        'Flipping the entire alignment if lInsertion is for reverse slope
        If lCurbInsertionType >= 20 Then
            ' Mirrors every point about curb vertex 4 and shifts elevations so that vertex 4 lands
            ' at 0, 0. Default example: origin point 1 at 0, 0, with vertex 4 at 2.1, 0.095, moves
            ' to 2.1, -0.095.
            Dim loopX As Integer
            For loopX = 1 To CInt(dOffsets.GetUpperBound(0))
                dOffsets(loopX) = -1.0 * dOffsets(loopX)
                dOffsets(loopX) += dCurbOffsets(4)
                dElevations(loopX) -= dCurbElevations(4)
            Next loopX
            For loopX = 1 To CInt(dCurbOffsets.GetUpperBound(0))
                ' Vertex 4 is the pivot, so it is skipped while the other vertices move and is
                ' zeroed afterwards.
                If loopX <> 4 Then
                    dCurbOffsets(loopX) = -1.0 * dCurbOffsets(loopX)
                    dCurbOffsets(loopX) += dCurbOffsets(4)
                    dCurbElevations(loopX) -= dCurbElevations(4)
                End If
            Next loopX
            dCurbOffsets(4) = 0.0
            dCurbElevations(4) = 0.0
        End If

        'Set the output parameters.
        oParamsDoubleCollection = corridorState.ParamsDouble
        ' Outputs are written after any mirroring, so they describe the final geometry. Paved
        ' Width is the horizontal span from point 5 to point 6.
        ParamUpdate_Double(oParamsDoubleCollection, "Paved Width", Math.Abs(dOffsets(6) - dOffsets(5)), 100)
        ParamUpdate_Double(oParamsDoubleCollection, "Gravels Crossfall", dShoulderCrossfall, 101)
        ParamUpdate_Double(oParamsDoubleCollection, "Last Depth", dLastDepth, 102)
        ParamUpdate_Double(oParamsDoubleCollection, "Subgrade Crossfall", dSubgradeDefaultSlope, 103)

        'Create new points
        oCorridorPoints = corridorState.Points
        ' From here on, the geometry is added to the corridor using the slot numbering computed
        ' above.
        oCorridorLinks = corridorState.Links
        oCorridorShapes = corridorState.Shapes

        'Save certain curb and top gravel points for adding of subgrade and gutter arm points later.
        CurbGravelsPosition(lSide).Offset1 = dCurbOffsets(4)
        ' Curb vertices 4 and 5 are saved per side before the layers are drawn. Elevation3 to
        ' Elevation5 are filled later from the granular bottoms.
        CurbGravelsPosition(lSide).Elevation1 = dCurbElevations(4)
        CurbGravelsPosition(lSide).Offset2 = dCurbOffsets(5)
        CurbGravelsPosition(lSide).Elevation2 = dCurbElevations(5)

        Dim PointCodeTC As String
        ' Adds curb vertices 1 to 6 into slots 21 to 26. Only vertices 1 to 4 can carry a label,
        ' each chosen from its own toggle.
        For IntersectPoint = 1 To 6
            PointCodeTC = If(IntersectPoint = 4, CurbBackTC, If(IntersectPoint = 3, BeddingDepthTC, If(IntersectPoint = 2, CurbFaceTC, If(IntersectPoint = 1, OuterPavedEdgeTC, ""))))
            oCorridorAddedPoints(20 + IntersectPoint) = oCorridorPoints.Add(dCurbOffsets(IntersectPoint), dCurbElevations(IntersectPoint), PointCodeTC)
        Next IntersectPoint

        'Add Gutter Arm Links
        Dim PointNumber(1) As Autodesk.Civil.DatabaseServices.Point
        Dim Link(5) As Autodesk.Civil.DatabaseServices.Link
        ' Walks slots 22, 23, 24, 25 and 26, then 21, linking each to the last point kept, and
        ' stops on returning to 22. This closes the curb outline with at most six links.
        Dim LastGutterPoint As Integer = 21
        Dim PointCodeTL As String
        Dim ThisGutterPoint As Integer = GutterPointCodeDefault
        Dim LinkNumber As Integer = 0
        Do
            PointNumber(0) = oCorridorAddedPoints(LastGutterPoint)
            ' A vertex within 0.001 of the last kept point is skipped and the next link starts
            ' from the last kept point, so coincident vertices never produce zero-length links.
            If DistanceBetween(oCorridorAddedPoints(LastGutterPoint).Offset, oCorridorAddedPoints(LastGutterPoint).Elevation, oCorridorAddedPoints(ThisGutterPoint).Offset, oCorridorAddedPoints(ThisGutterPoint).Elevation) < 0.001 Then
            Else
                PointNumber(1) = oCorridorAddedPoints(ThisGutterPoint)
                PointCodeTL = ""
                ' Links ending at slots 22, 23 and 24 form the visible curb top and get both the
                ' top code and the curb code.
                If ThisGutterPoint > 21 And ThisGutterPoint < BeddingDepthPointCodeDefault Then PointCodeTL = TopCodeTC
                ' The link into vertex 6 is coded as datum under the gutter when curb gravels are
                ' off, when the Gran3 arm met the curb, or when there is no granular depth.
                If ThisGutterPoint = 26 Then
                    If lCurbGravels.Equals(0L) Then
                        PointCodeTL = DatumCodeTC
                    ElseIf UseExistingElev(12) Or (dGran1Depth + dGran2Depth + dGran3Depth = 0.0) Then
                        PointCodeTL = DatumCodeTC
                    End If
                End If
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, PointCodeTL)
                If PointCodeTL = TopCodeTC Then Link(LinkNumber).Codes.Add(CurbCodeTC)
                If PointCodeTL = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
                LinkNumber += 1
                LastGutterPoint = ThisGutterPoint
            End If
            If ThisGutterPoint < 26 Then ThisGutterPoint += 1 Else ThisGutterPoint = 21 'clean up after making links for points 21-26 - set to back to 21
        Loop While ThisGutterPoint <> GutterPointCodeDefault
        ' Trims the array to the links actually made before the curb shape is added; the shape
        ' takes its links in the order they were built.
        ReDim Preserve Link(LinkNumber - 1)
        oCorridorShapes.Add(Link, CurbMaterialTC)

        'Add shoulder lane and closure links (Gutter - Paved Edge - Curb Face)
        Dim LaneMaterial As String = ""
        Dim LaneCode As String = ""
        Dim LaneCodeClosure As String = ""
        Dim LastPaveLayerPoint As Integer = 0
        Dim ThisPaveLayerPoint As Integer = 0
        Dim NextPaveLayerPoint As Integer
        ReDim Link(3)
        ' The Pave1 shape is drawn only with both a paved width and a Pave1 depth. Its ring runs
        ' from origin point 1 to curb vertex 1, optionally through gutter vertex 6, then to arm
        ' end 4 or 13 and to origin bottom 3.
        If dWidth > 0.0 And dPave1Depth > 0.0 Then
            LaneMaterial = Pave1MaterialTC
            LaneCode = Pave1CodeTC
            ' A layer's closure code is the surface code of the next layer that has depth, or the
            ' datum code when none remains.
            LaneCodeClosure = If(dPave2Depth > 0.0, Pave2CodeTC, If(dGran1Depth > 0.0, Gran1CodeTC, If(dGran2Depth > 0.0, Gran2CodeTC, If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC))))
            Dim BottomArrayDepth As Integer
            BottomArrayDepth = 0
            Dim GutterDepth As Integer
            GutterDepth = 1
            ' When Pave2 is absent, the point order within every link and the slot order in the
            ' ring are both reversed, so the ring runs the other way.
            If dPave2Depth = 0 Then SwapInteger(BottomArrayDepth, GutterDepth)

            oCorridorAddedPoints(1) = oCorridorPoints.Add(dOffsets(1), dElevations(1), GutterTC)
            oCorridorAddedPoints(3) = oCorridorPoints.Add(dOffsets(3), dElevations(3), "")
            ' Uses arm point 4 when it met the curb; otherwise it uses point 13, the cut at gutter
            ' vertex 6's offset.
            oCorridorAddedPoints(4) = oCorridorPoints.Add(dOffsets(If(UseExistingElev(4), 4, 13)), dElevations(If(UseExistingElev(4), 4, 13)), "") 'add point 13 if it exists, - "DJ"-, otherwise add a4

            PointNumber(BottomArrayDepth) = oCorridorAddedPoints(1)
            PointNumber(GutterDepth) = oCorridorAddedPoints(21)
            Link(0) = oCorridorLinks.Add(PointNumber, TopCodeTC)
            Link(0).Codes.Add(LaneCode)

            ' When the Pave1 bottom met the curb, the ring goes straight from vertex 1 to that
            ' point. Otherwise a link from vertex 1 to gutter vertex 6 is inserted, which makes
            ' five links.
            If UseExistingElev(4) Then 'if the pavement link points "I and K" and "Gutter Arm and Datum" points are the same
                LinkNumber = 0
                LastPaveLayerPoint = 21
            Else                       'if there are three points (21, 26, a4)
                ReDim Preserve Link(4) 'three point need 4 links
                'Add Gutter Arm Points - top slope portion of link
                PointNumber(BottomArrayDepth) = oCorridorAddedPoints(21)
                PointNumber(GutterDepth) = oCorridorAddedPoints(26)
                Link(If(BottomArrayDepth = 0, 1, 4)) = oCorridorLinks.Add(PointNumber, "")
                LinkNumber = 1
                LastPaveLayerPoint = 26
            End If

            PointNumber(BottomArrayDepth) = oCorridorAddedPoints(LastPaveLayerPoint)
            PointNumber(GutterDepth) = oCorridorAddedPoints(4)
            ' This link runs from vertex 6 or vertex 1 to the arm end. It is a datum and subgrade
            ' link only on the five-link path, and only when no granular layer follows or curb
            ' gravels are off.
            Link(If(BottomArrayDepth = 0, 1 + LinkNumber, 3)) = oCorridorLinks.Add(PointNumber, If(LinkNumber = 1 And (LaneCodeClosure.Equals(DatumCodeTC) Or lCurbGravels.Equals(0)), DatumCodeTC, "")) 'Add Extend I to J code check
            If LinkNumber = 1 And (LaneCodeClosure.Equals(DatumCodeTC) Or lCurbGravels.Equals(0)) Then Link(If(BottomArrayDepth = 0, 1 + LinkNumber, 3)).Codes.Add(SubgradeCodeTC) 'Add Extend I to J code check
            PointNumber(BottomArrayDepth) = oCorridorAddedPoints(4)
            PointNumber(GutterDepth) = oCorridorAddedPoints(3)
            ' The Pave1 bottom, coded with the closure code, plus the subgrade code when that
            ' closure is the datum.
            Link(If(BottomArrayDepth = 0, 2 + LinkNumber, 2)) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
            If LaneCodeClosure = DatumCodeTC Then Link(If(BottomArrayDepth = 0, 2 + LinkNumber, 2)).Codes.Add(SubgradeCodeTC)
            PointNumber(BottomArrayDepth) = oCorridorAddedPoints(3)
            PointNumber(GutterDepth) = oCorridorAddedPoints(1)
            ' The vertical edge at the origin is hidden.
            Link(If(BottomArrayDepth = 0, 3 + LinkNumber, 1)) = oCorridorLinks.Add(PointNumber, "HideLink")

            oCorridorShapes.Add(Link, LaneMaterial)

            ' The Pave1 bottom link is kept in Link(0) as the top of the next layer's shape.
            ' Last/This mark its two ends in the orientation that the next ring needs.
            Link(0) = Link(If(BottomArrayDepth = 0, 2 + LinkNumber, 2))

            LastPaveLayerPoint = If(BottomArrayDepth = 0, 4, 3)
            ThisPaveLayerPoint = If(BottomArrayDepth = 0, 3, 4)

        End If

        'if pave2Depth >0, for each pave or gran layer above gran1Depth, if its depth >0, then add pave/gran surface: code pave2/pave1/gran1Code/gran2/gran3/datum
        Do While dWidth > 0.0 And ((dPave2Depth > 0.0 And LastPaveLayerPoint < 5) Or (dGran1Depth > 0.0 And LastPaveLayerPoint < 7 And UseExistingElev(8)) Or (dGran2Depth > 0.0 And LastPaveLayerPoint < 9 And UseExistingElev(10)) Or (dGran3Depth > 0.0 And LastPaveLayerPoint < 11 And UseExistingElev(12)))

            ' Each pass draws one layer whose bottom arm met the curb, and Pave2 with depth is
            ' always drawn here. A layer whose arm passes under the curb is left for the block
            ' after the loop. This branch handles the case with no Pave1 ring: the topmost layer
            ' with depth starts a fresh ring, with its top running from curb vertex 1 to a new
            ' origin point two slots above its bottom.
            If LastPaveLayerPoint = 0 Then
                LaneMaterial = If(dPave2Depth > 0.0, Pave2MaterialTC, If(dGran1Depth > 0.0, Gran1MaterialTC, If(dGran2Depth > 0.0, Gran2MaterialTC, Gran3MaterialTC)))
                LaneCode = If(dPave2Depth > 0.0, Pave2CodeTC, If(dGran1Depth > 0.0, Gran1CodeTC, If(dGran2Depth > 0.0, Gran2CodeTC, Gran3CodeTC)))
                LaneCodeClosure = If(dGran1Depth > 0.0, Gran1CodeTC, If(dGran2Depth > 0.0, Gran2CodeTC, If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC)))
                NextPaveLayerPoint = If(LaneCode = Pave2CodeTC, 5, If(LaneCode = Gran1CodeTC, 7, If(LaneCode = Gran2CodeTC, 9, 11)))
                oCorridorAddedPoints(NextPaveLayerPoint - 2) = oCorridorPoints.Add(dOffsets(NextPaveLayerPoint - 2), dElevations(NextPaveLayerPoint - 2), GutterTC) 'add a2, b2, g12, h12, jgr
                PointNumber(0) = oCorridorAddedPoints(21)
                PointNumber(1) = oCorridorAddedPoints(NextPaveLayerPoint - 2)
                Link(0) = oCorridorLinks.Add(PointNumber, TopCodeTC) 'a, a2
                Link(0).Codes.Add(LaneCode)
                LastPaveLayerPoint = 21
                ThisPaveLayerPoint = NextPaveLayerPoint - 2
            ElseIf LastPaveLayerPoint = 4 Then
                LaneMaterial = Pave2MaterialTC
                LaneCode = Pave2CodeTC
                LaneCodeClosure = If(dGran1Depth > 0.0, Gran1CodeTC, If(dGran2Depth > 0.0, Gran2CodeTC, If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC)))
                NextPaveLayerPoint = 5 'start with b2
            ElseIf LastPaveLayerPoint <= 5 And dGran1Depth > 0.0 Then
                LaneMaterial = Gran1MaterialTC
                LaneCode = Gran1CodeTC
                LaneCodeClosure = If(dGran2Depth > 0.0, Gran2CodeTC, If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC)) 'gran2 bottom surface
                NextPaveLayerPoint = 7 'start with gran1
                SwapInteger(LastPaveLayerPoint, ThisPaveLayerPoint)
                PointNumber(0) = oCorridorAddedPoints(LastPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(ThisPaveLayerPoint)
                If Not (Link(0) Is Nothing) Then
                    If (Link(0).Codes.Contains(LaneCode)) Then
                        Link(0).Codes.Remove(LaneCode)
                    End If
                End If
                Link(0) = oCorridorLinks.Add(PointNumber, LaneCode)
            ElseIf LastPaveLayerPoint <= 7 And dGran2Depth > 0.0 Then
                LaneMaterial = Gran2MaterialTC
                LaneCode = Gran2CodeTC
                LaneCodeClosure = If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC) 'gran3 bottom surface
                NextPaveLayerPoint = 9
                SwapInteger(LastPaveLayerPoint, ThisPaveLayerPoint)
                PointNumber(0) = oCorridorAddedPoints(LastPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(ThisPaveLayerPoint)
                If Not (Link(0) Is Nothing) Then
                    If (Link(0).Codes.Contains(LaneCode)) Then
                        Link(0).Codes.Remove(LaneCode)
                    End If
                End If
                Link(0) = oCorridorLinks.Add(PointNumber, LaneCode)
            ElseIf LastPaveLayerPoint = 9 Then
                LaneMaterial = Gran3MaterialTC
                LaneCode = Gran3CodeTC
                LaneCodeClosure = DatumCodeTC
                NextPaveLayerPoint = 11
                SwapInteger(LastPaveLayerPoint, ThisPaveLayerPoint)
                PointNumber(0) = oCorridorAddedPoints(LastPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(ThisPaveLayerPoint)
                If Not (Link(0) Is Nothing) Then
                    If (Link(0).Codes.Contains(LaneCode)) Then
                        Link(0).Codes.Remove(LaneCode)
                    End If
                End If
                Link(0) = oCorridorLinks.Add(PointNumber, LaneCode)
            End If

            ' The ring has four links when this layer's bottom arm met the curb or when the Pave1
            ' bottom did not. It has five, including a link to gutter vertex 6, only when the
            ' Pave1 bottom met the curb but this layer's bottom does not.
            If UseExistingElev(NextPaveLayerPoint + 1) Then
                ReDim Preserve Link(3)
                LinkNumber = 0
            ElseIf UseExistingElev(4) Then
                ReDim Preserve Link(4)
                LinkNumber = 1 '(a4 not there)
            Else  'if a4 exists and is different from a (slope)
                ReDim Preserve Link(3)
                LinkNumber = 0
            End If

            oCorridorAddedPoints(NextPaveLayerPoint) = oCorridorPoints.Add(dOffsets(NextPaveLayerPoint), dElevations(NextPaveLayerPoint), "")
            ' The arm end is the cut point when the arm met the curb; otherwise it is fallback
            ' slot 14.
            oCorridorAddedPoints(NextPaveLayerPoint + 1) = oCorridorPoints.Add(dOffsets(If(UseExistingElev(NextPaveLayerPoint + 1), NextPaveLayerPoint + 1, 14)), dElevations(If(UseExistingElev(NextPaveLayerPoint + 1), NextPaveLayerPoint + 1, 14)), "") 'add point DO, DN, DP if exists, otherwise add point 14

            ' Add Gutter Arm Points - top slope portion of link
            PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
            PointNumber(1) = oCorridorAddedPoints(NextPaveLayerPoint)
            ' A hidden vertical at the origin, from the layer top down to its bottom.
            Link(1) = oCorridorLinks.Add(PointNumber, "HideLink")

            'Add paveLayer Links - upper surface to lower surface
            PointNumber(0) = oCorridorAddedPoints(NextPaveLayerPoint)
            PointNumber(1) = oCorridorAddedPoints(NextPaveLayerPoint + 1)
            ' The bottom surface, coded as the top of the next layer, or as datum plus subgrade
            ' when no layer follows.
            Link(2) = oCorridorLinks.Add(PointNumber, LaneCodeClosure) ' lower surf)
            If LaneCodeClosure = DatumCodeTC Then
                Link(2).Codes.Add(SubgradeCodeTC)
            End If

            ' In the five-link case, the bottom arm end is joined to gutter vertex 6 before the
            ' ring closes back to the top arm end.
            If LinkNumber = 1 Then  '4, n
                PointNumber(0) = oCorridorAddedPoints(NextPaveLayerPoint + 1)
                PointNumber(1) = oCorridorAddedPoints(26)
                Link(3) = oCorridorLinks.Add(PointNumber, If(LaneCodeClosure.Equals(DatumCodeTC) Or lCurbGravels.Equals(0), DatumCodeTC, "")) 'Add Extend I to J code check
                If LaneCodeClosure.Equals(DatumCodeTC) Or lCurbGravels.Equals(0) Then Link(3).Codes.Add(SubgradeCodeTC) 'Add Extend I to J code check
            End If

            'Add L3 and top slope portion of link
            PointNumber(0) = oCorridorAddedPoints(If(LinkNumber = 0, NextPaveLayerPoint + 1, 26))
            ' Closes the ring back to the top arm end. In the four-link case this link is coded
            ' datum and subgrade only for Pave2, when its arm end is the fallback point and curb
            ' gravels are off.
            PointNumber(1) = oCorridorAddedPoints(LastPaveLayerPoint)

            Link(3 + LinkNumber) = oCorridorLinks.Add(PointNumber, If(LinkNumber = 0 And LaneCode = Pave2CodeTC And UseExistingElev(NextPaveLayerPoint + 1).Equals(False) And lCurbGravels.Equals(0L), DatumCodeTC, ""))
            If LinkNumber = 0 And LaneCode = Pave2CodeTC And UseExistingElev(NextPaveLayerPoint + 1).Equals(False) And lCurbGravels.Equals(0L) Then Link(3 + LinkNumber).Codes.Add(SubgradeCodeTC)

            oCorridorShapes.Add(Link, LaneMaterial)

            ' The bottom link becomes the next ring's top. The loop repeats while a deeper layer
            ' with depth still meets the curb.
            LastPaveLayerPoint = NextPaveLayerPoint
            ThisPaveLayerPoint = NextPaveLayerPoint + 1
            Link(0) = Link(2)

        Loop 'as long as Pave2, Gran1, Gran2,Gran3 depths >0 keep adding surface gravel/pave lanes above gran3Depth

        ' Elevation3 to Elevation5 start at curb vertex 5's elevation; with curb gravels they are
        ' lowered below to the granular bottoms.
        CurbGravelsPosition(lSide).Elevation3 = CurbGravelsPosition(lSide).Elevation2
        CurbGravelsPosition(lSide).Elevation4 = CurbGravelsPosition(lSide).Elevation2
        CurbGravelsPosition(lSide).Elevation5 = CurbGravelsPosition(lSide).Elevation2

        'Add final Shoulder gran1, 2, 3 material segments
        If (dWidth > 0.0 Or lCurbGravels.Equals(1L)) And (dGran1Depth > 0.0 And LastPaveLayerPoint < 7 Or dGran2Depth > 0.0 And LastPaveLayerPoint < 9 Or dGran3Depth > 0.0 And LastPaveLayerPoint < 11) Then
            ' The material is the first undrawn granular layer with depth whose arm did not meet
            ' the curb, falling back to Gran3.
            LaneMaterial = If(dGran1Depth > 0.0 And LastPaveLayerPoint < 7 And UseExistingElev(8).Equals(False), Gran1MaterialTC, If(dGran2Depth > 0.0 And LastPaveLayerPoint < 9 And UseExistingElev(10).Equals(False), Gran2MaterialTC, Gran3MaterialTC))
            LaneCode = If(LaneMaterial = Gran1MaterialTC, Gran1CodeTC, If(LaneMaterial = Gran2MaterialTC, Gran2CodeTC, Gran3CodeTC))
            LaneCodeClosure = If(LaneCode = Gran1CodeTC, If(dGran2Depth > 0.0, Gran2CodeTC, If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC)), If(LaneCode = Gran2CodeTC, If(dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC), DatumCodeTC))

            Dim bIsCurb As Boolean
            ' bIsCurb is true when no pavement ring was drawn, so this layer needs a top of its
            ' own.
            bIsCurb = LastPaveLayerPoint = 0 'There is no Pave2 layer creating an endpoint for the gran layer
            Dim SavedLink0 As Integer
            Dim SavedLink1 As Integer
            Dim SavedLink2 As Integer
            Dim LastGravelDepthPoint As Integer
            SavedLink0 = 0
            SavedLink1 = 0
            SavedLink2 = 0

            ' With a shoulder but no pavement, the topmost granular layer gets a top link from its
            ' origin point to curb vertex 1, with the top code and the lane code.
            If bIsCurb And dWidth > 0 Then
                If dGran1Depth > 0 Then
                    LastPaveLayerPoint = 5
                    ThisPaveLayerPoint = 6
                End If
                If LastPaveLayerPoint.Equals(0) And dGran2Depth > 0 Then
                    LastPaveLayerPoint = 7
                    ThisPaveLayerPoint = 8
                End If
                If LastPaveLayerPoint.Equals(0) And dGran3Depth > 0 Then
                    LastPaveLayerPoint = 9
                    ThisPaveLayerPoint = 10
                End If
                'Draw gravel surface
                ThisPaveLayerPoint = 21
                oCorridorAddedPoints(LastPaveLayerPoint) = oCorridorPoints.Add(dOffsets(LastPaveLayerPoint), dElevations(LastPaveLayerPoint), GutterTC)
                PointNumber(0) = oCorridorAddedPoints(LastPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(ThisPaveLayerPoint)
                Link(0) = oCorridorLinks.Add(PointNumber, TopCodeTC)
                Link(0).Codes.Add(LaneCode)
            ElseIf bIsCurb Then
                'Draw Full or Partial curb bedding - if no Gran1_Depth
                LastPaveLayerPoint = 26
                ' Without a shoulder, the ring starts along the underside of the curb, from gutter
                ' vertex 6 to base vertex 5.
                ThisPaveLayerPoint = BeddingDepthPointCodeDefault

                PointNumber(0) = oCorridorAddedPoints(LastPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(ThisPaveLayerPoint)
                Link(0) = oCorridorLinks.Add(PointNumber, LaneCode)
            End If

            ' The origin-side bottom slot of this layer is 7, 9 or 11, and its arm end is the next
            ' slot.
            LastGravelDepthPoint = If(LaneCode = Gran1CodeTC, 7, If(LaneCode = Gran2CodeTC, 9, 11))

            'Draw shoulder computing paved corner
            oCorridorAddedPoints(LastGravelDepthPoint) = oCorridorPoints.Add(dOffsets(LastGravelDepthPoint), dElevations(LastGravelDepthPoint), "")
            ' Adds the layer's bottom corner at the origin and its arm end.
            oCorridorAddedPoints(LastGravelDepthPoint + 1) = oCorridorPoints.Add(dOffsets(LastGravelDepthPoint + 1), dElevations(LastGravelDepthPoint + 1), "")
            'Curb & gutter bldg
            If NewOrigin > 0 And dWidth > 0 Then
                ' The lowered bedding points are added only when a shoulder exists, and point 15
                ' carries the optional bedding label.
                oCorridorAddedPoints(15) = oCorridorPoints.Add(dOffsets(15), dElevations(15), CurbDepthTC)
                oCorridorAddedPoints(16) = oCorridorPoints.Add(dOffsets(16), dElevations(16), "")
            End If

            ' ZZ is measured from the array entry of the current slot to gutter vertex 6. It feeds
            ' the link count and the decision to step through vertex 6.
            Dim ZZ, YY As Double
            ZZ = DistanceBetween(dOffsets(ThisPaveLayerPoint), dElevations(ThisPaveLayerPoint), dCurbOffsets(6), dCurbElevations(6))

            Dim LinkCount As Integer
            'shoulder link and point count; first link and pt are full subnames, count from zero
            If lCurbGravels.Equals(1L) And dWidth.Equals(0.0) Then
                ' LinkCount is the upper bound given to Link in the redimension below, sized for
                ' the path chosen next.
                LinkCount = 3
            ElseIf lCurbGravels.Equals(1L) Then
                LinkCount = 4 + If(NewOrigin > 0, 2, 0) + If(ZZ > 0, 1, 0)
            Else
                If NewOrigin > 0 Then
                    LinkCount = If(dBedWidth > 0, 5, 4) + If(UseExistingElev(ThisPaveLayerPoint) And ZZ > 0, 1, 0)
                Else
                    LinkCount = If(UseExistingElev(ThisPaveLayerPoint) And ZZ > 0, 4, 3) ' extra link/point from closure points
                End If
            End If
            ' Preserve keeps Link(0), the top boundary shared with the layer above.
            ReDim Preserve Link(LinkCount)
            Dim StartCurbAndGutter As Boolean
            ' The ring steps to gutter vertex 6 first when there is a shoulder, the gap ZZ is
            ' positive, and either the current point met the curb or gravels run under it.
            StartCurbAndGutter = (UseExistingElev(ThisPaveLayerPoint) Or lCurbGravels.Equals(1L)) And ZZ > 0 And dWidth > 0
            LinkNumber = 1
            'Full bldg without Shoulder, With Shoulder
            If StartCurbAndGutter Then
                PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(26)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, If(lCurbGravels.Equals(1L), LaneCode, ""))
                LinkNumber = LinkNumber + 1
                ThisPaveLayerPoint = 26
            End If

            ' With curb gravels, the ring then follows the underside of the curb to base vertex 5,
            ' coded with the lane code.
            If lCurbGravels.Equals(1L) And Not ThisPaveLayerPoint = BeddingDepthPointCodeDefault Then
                'Full bldg With Shoulder (PointNumber=25)
                PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(BeddingDepthPointCodeDefault)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCode)
                LinkNumber = LinkNumber + 1
                ThisPaveLayerPoint = BeddingDepthPointCodeDefault
            End If

            ' YY becomes the layer's bottom elevation at its arm end, or point 16 when bedding
            ' lowered it. It feeds the saved gravel elevations.
            If LaneMaterial = Gran1MaterialTC Then
                YY = dElevations(8)
            ElseIf LaneMaterial = Gran2MaterialTC Then
                YY = dElevations(10)
            Else
                YY = dElevations(12)
            End If

            ' The ring now descends to the layer bottom by one of four routes: a hidden straight
            ' link (no shoulder, no pavement), via bedding points 16 and 15, via point 15 only, or
            ' a straight link without bedding. The bottom links are remembered in the SavedLink
            ' slots for the layer below.
            If bIsCurb And dWidth = 0 Then   'Curb & gutter bldg - no shoulder bldg
                PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(LastGravelDepthPoint + 1)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, "HideLink")
                LinkNumber = LinkNumber + 1
            ElseIf NewOrigin > 0 And (lCurbGravels.Equals(1L) Or dBedWidth > 0) Then 'full bldg or partial bldg
                YY = dElevations(16)
                'Full or Partial bldg With Shoulder (PointNumber=15)
                PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(16)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, If(lCurbGravels.Equals(0L), DatumCodeTC, "HideLink"))
                If lCurbGravels.Equals(0L) Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
                LinkNumber = LinkNumber + 1

                'Link(2) partial bldg
                PointNumber(0) = oCorridorAddedPoints(16)
                PointNumber(1) = oCorridorAddedPoints(15)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
                If LaneCodeClosure = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
                SavedLink0 = LinkNumber 'Store Link(1), partial bldg
                LinkNumber = LinkNumber + 1

                'Link(3) partial bldg
                PointNumber(0) = oCorridorAddedPoints(15)
                PointNumber(1) = oCorridorAddedPoints(LastGravelDepthPoint + 1)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
                If LaneCodeClosure = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)

                SavedLink1 = LinkNumber 'Store Link(2), partial bldg
                LinkNumber = LinkNumber + 1
            ElseIf NewOrigin > 0 Then
                'Full bldg without Shoulder(PointNumber=15)
                PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
                ' When the previous conditions fail but bedding was lowered, the ring passes
                ' through point 15 only.
                PointNumber(1) = oCorridorAddedPoints(15)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, If(lCurbGravels.Equals(0L), DatumCodeTC, "HideLink"))
                If lCurbGravels.Equals(0L) Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
                LinkNumber = LinkNumber + 1

                'Link(1), Point 16
                PointNumber(0) = oCorridorAddedPoints(15)
                PointNumber(1) = oCorridorAddedPoints(LastGravelDepthPoint + 1)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
                If LaneCodeClosure = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
                SavedLink0 = LinkNumber 'Store Link(1), full bldg
                LinkNumber = LinkNumber + 1
            Else
                ' No bedding change: a straight link from the current point to the arm end.
                PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
                PointNumber(1) = oCorridorAddedPoints(LastGravelDepthPoint + 1)
                Link(LinkNumber) = oCorridorLinks.Add(PointNumber, If(lCurbGravels.Equals(0L), DatumCodeTC, "HideLink"))
                If lCurbGravels.Equals(0L) Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
                LinkNumber = LinkNumber + 1

            End If

            'Add computing paved Link(3)
            PointNumber(0) = oCorridorAddedPoints(LastGravelDepthPoint + 1)
            ' The bottom surface back to the origin, coded for the next layer.
            PointNumber(1) = oCorridorAddedPoints(LastGravelDepthPoint)
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
            If LaneCodeClosure = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)

            ' The saved slots record the bottom links in ring order, so they can become the top
            ' boundary of the layer below.
            If SavedLink0 > 0 And SavedLink1 > 0 Then SavedLink2 = LinkNumber
            If SavedLink0 > 0 And SavedLink1 = 0 Then SavedLink1 = LinkNumber
            If SavedLink0 = 0 Then SavedLink0 = LinkNumber

            'Link(4) BottomLink
            LinkNumber = LinkNumber + 1
            ' A hidden vertical at the origin closes the ring at the layer top.
            PointNumber(0) = oCorridorAddedPoints(LastGravelDepthPoint)
            PointNumber(1) = oCorridorAddedPoints(LastPaveLayerPoint)
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, "HideLink")
            oCorridorShapes.Add(Link, LaneMaterial)

            LastPaveLayerPoint = LastGravelDepthPoint + 1
            ThisPaveLayerPoint = LastGravelDepthPoint
            ' Compacts the saved bottom links into slots 0 to 2 and trims Link to them.
            ' LastPaveLayerPoint is set to the first point of that saved chain (the arm end, 15 or
            ' 16), so the next ring closes there.
            Link(0) = Link(SavedLink0)

            If SavedLink1 > 0 Then
                Link(1) = Link(SavedLink1)
                ' set the second and third elements to match the links just drawn
                LastPaveLayerPoint = 15
            End If

            If SavedLink2 > 0 Then
                Link(2) = Link(SavedLink2)
                ReDim Preserve Link(2)
                LastPaveLayerPoint = 16
            End If

            If SavedLink1 > 0 And SavedLink2 = 0 Then
                ReDim Preserve Link(1)
            End If
            If SavedLink1 = 0 And SavedLink2 = 0 Then
                ReDim Preserve Link(0)
            End If

            'Record the datum elevation for subgrade superelevation
            If lCurbGravels.Equals(1L) Then
                ' With curb gravels, YY is saved for this layer's level and every deeper one.
                ' Elevation3, Elevation4 and Elevation5 follow the Gran1, Gran2 and Gran3 bottoms
                ' in that order.
                Select Case LaneMaterial
                    Case Gran1MaterialTC
                        CurbGravelsPosition(lSide).Elevation3 = YY
                        CurbGravelsPosition(lSide).Elevation4 = YY
                        CurbGravelsPosition(lSide).Elevation5 = YY
                    Case Gran2MaterialTC
                        CurbGravelsPosition(lSide).Elevation4 = YY
                        CurbGravelsPosition(lSide).Elevation5 = YY
                    Case Else
                        CurbGravelsPosition(lSide).Elevation5 = YY
                End Select
            End If

        End If

        ' Draws Gran2 or Gran3 beneath the ring just closed as a plain shoulder layer. Its ring is
        ' the saved chain on top, a hidden vertical at the origin, the bottom surface, and a
        ' return to the start of the chain.
        If LaneCodeClosure = Gran2CodeTC Or LaneCodeClosure = Gran3CodeTC Then
            LaneMaterial = If(LaneCodeClosure = Gran2CodeTC, Gran2MaterialTC, Gran3MaterialTC)
            LaneCode = LaneCodeClosure
            LaneCodeClosure = If(LaneCode = Gran2CodeTC And dGran3Depth > 0.0, Gran3CodeTC, DatumCodeTC) 'gran3 bottom surface
            NextPaveLayerPoint = If(LaneCode = Gran2CodeTC, 9, 11)
            oCorridorAddedPoints(NextPaveLayerPoint) = oCorridorPoints.Add(dOffsets(NextPaveLayerPoint), dElevations(NextPaveLayerPoint), "")
            oCorridorAddedPoints(NextPaveLayerPoint + 1) = oCorridorPoints.Add(dOffsets(NextPaveLayerPoint + 1), dElevations(NextPaveLayerPoint + 1), "")

            ' Appends three links after the chain kept in Link.
            LinkNumber = Link.GetUpperBound(0) + 1
            ReDim Preserve Link(LinkNumber + 2)

            'Add link from top of the layer above to dOffsets(NextPaveLayerPoint) to break 3D surface slope
            PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
            PointNumber(1) = oCorridorAddedPoints(NextPaveLayerPoint)
            ' A hidden link at the origin from the upper layer's bottom down to this layer's
            ' bottom.
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, "HideLink")

            LinkNumber = LinkNumber + 1
            'Add link from top of shoulder gran2 layer to top of shoulder gran3 layer (this is a change line for cross slope)
            PointNumber(0) = oCorridorAddedPoints(NextPaveLayerPoint)
            PointNumber(1) = oCorridorAddedPoints(NextPaveLayerPoint + 1)
            ' The bottom surface, coded for Gran3 or for datum and subgrade.
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
            If LaneCodeClosure = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)

            LinkNumber = LinkNumber + 1
            PointNumber(0) = oCorridorAddedPoints(NextPaveLayerPoint + 1)
            PointNumber(1) = oCorridorAddedPoints(LastPaveLayerPoint)
            ' The return link is datum and subgrade when curb gravels are off, and hidden
            ' otherwise.
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, If(lCurbGravels.Equals(0L), DatumCodeTC, "HideLink"))
            If lCurbGravels.Equals(0L) Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)

            oCorridorShapes.Add(Link, LaneMaterial)
            LastPaveLayerPoint = NextPaveLayerPoint
            ThisPaveLayerPoint = NextPaveLayerPoint + 1
            ' Only the bottom surface is carried on as the top of the next ring.
            Link(0) = Link(LinkNumber - 1) 'set new first link to previous 3rd link
            ReDim Preserve Link(0)  'This Redim Preserve need to be after every Link(n) = Link(n - x), last time it was Link(0) = Link(2)

            ' With curb gravels, the bottom elevation at the arm end updates the remaining saved
            ' gravel levels.
            If lCurbGravels.Equals(1L) Then
                If LaneMaterial = Gran2MaterialTC Then
                    CurbGravelsPosition(lSide).Elevation4 = dElevations(NextPaveLayerPoint + 1)
                    CurbGravelsPosition(lSide).Elevation5 = dElevations(NextPaveLayerPoint + 1)
                Else
                    CurbGravelsPosition(lSide).Elevation5 = dElevations(NextPaveLayerPoint + 1)
                End If
            End If

        End If

        ' Draws Gran3 last when it is still the closure layer, ending on the datum; its bottom arm
        ' end, slot 12, is the top subgrade point.
        If LaneCodeClosure = Gran3CodeTC Then
            LaneMaterial = Gran3MaterialTC
            LaneCode = LaneCodeClosure
            LaneCodeClosure = DatumCodeTC
            oCorridorAddedPoints(11) = oCorridorPoints.Add(dOffsets(11), dElevations(11), "")
            oCorridorAddedPoints(12) = oCorridorPoints.Add(dOffsets(12), dElevations(12), "")
            LinkNumber = Link.GetUpperBound(0) + 1
            ReDim Preserve Link(LinkNumber + 2)

            PointNumber(0) = oCorridorAddedPoints(ThisPaveLayerPoint)
            PointNumber(1) = oCorridorAddedPoints(12) 'top subgrade Point
            ' The ring runs from the upper bottom's arm end down to 12, along the bottom to 11,
            ' then hidden back up at the origin to the start of the chain.
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, If(lCurbGravels.Equals(0L), DatumCodeTC, "HideLink"))
            If lCurbGravels.Equals(0L) Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)
            LinkNumber = LinkNumber + 1

            'Add link from top subgrade point to the bottom of the gran3 layer (this is a change line for cross slope)
            PointNumber(0) = oCorridorAddedPoints(12) 'top subgrade Point
            PointNumber(1) = oCorridorAddedPoints(11)
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, LaneCodeClosure)
            If LaneCodeClosure = DatumCodeTC Then Link(LinkNumber).Codes.Add(SubgradeCodeTC)

            LinkNumber = LinkNumber + 1
            PointNumber(0) = oCorridorAddedPoints(11)
            PointNumber(1) = oCorridorAddedPoints(LastPaveLayerPoint)
            Link(LinkNumber) = oCorridorLinks.Add(PointNumber, "HideLink")

            oCorridorShapes.Add(Link, LaneMaterial)
            ' With curb gravels, the deepest saved level is the subgrade top at point 12.
            If lCurbGravels.Equals(1L) Then CurbGravelsPosition(lSide).Elevation5 = dElevations(12)

        End If

        'Start - Update Curb and Adjust Gravels Position
        'All gravel adjust to Curb Offset, except triangle shoulder Bedding Points - Done

        If corridorState.Mode = CType(1, Autodesk.Civil.Runtime.CorridorMode) Then
            'Adjust every points from Curb elevation
            CurbGravelsPosition(lSide).Offset2 -= CurbGravelsPosition(lSide).Offset1
            ' In base mode the saved values are made relative to curb vertex 4, and
            ' Offset1/Elevation1 are then overwritten with 9.99 to mark that mode.
            CurbGravelsPosition(lSide).Elevation2 -= CurbGravelsPosition(lSide).Elevation1
            CurbGravelsPosition(lSide).Elevation3 -= CurbGravelsPosition(lSide).Elevation1
            CurbGravelsPosition(lSide).Elevation4 -= CurbGravelsPosition(lSide).Elevation1
            CurbGravelsPosition(lSide).Elevation5 -= CurbGravelsPosition(lSide).Elevation1
            CurbGravelsPosition(lSide).Offset1 = 9.99  'Special Value for Base Calc Mode
            CurbGravelsPosition(lSide).Elevation1 = 9.99  'Special Value for Base Calc Mode
            CurbGravelsPosition(lSide).ShoulderCrossfall = dShoulderCrossfall
            CurbGravelsPosition(lSide).SubgradeCrossfall = dSubgradeDefaultSlope
        Else ' if not base mode
            'Adjust every points from Subgrade adjustment
            CurbGravelsPosition(lSide).Offset1 += oPointInMem.Offset
            ' In other modes the saved offsets and elevations are made absolute by adding the
            ' origin offset and elevation.
            CurbGravelsPosition(lSide).Offset2 += oPointInMem.Offset
            CurbGravelsPosition(lSide).Elevation1 += oPointInMem.Elevation
            CurbGravelsPosition(lSide).Elevation2 += oPointInMem.Elevation
            CurbGravelsPosition(lSide).Elevation3 += oPointInMem.Elevation
            CurbGravelsPosition(lSide).Elevation4 += oPointInMem.Elevation
            CurbGravelsPosition(lSide).Elevation5 += oPointInMem.Elevation
            CurbGravelsPosition(lSide).ShoulderCrossfall = dShoulderCrossfall
            CurbGravelsPosition(lSide).SubgradeCrossfall = dSubgradeDefaultSlope
        End If

        ' Reads the USERS1 system variable; any value containing TOP, in any letter case, makes
        ' MakeTopDatumLinksUnique run over this station's links.
        Dim PreferenceName As String = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("USERS1"))
        If PreferenceName.ToUpper.Contains("TOP") Then
            MakeTopDatumLinksUnique(oCorridorLinks)
        End If

        'Long Collection: SAName Properties
        With oParamsLongCollection
            ' The resolved inputs are written back under their own names. Width and depths carry
            ' any target, subgrade or negative-value adjustment made above.
            .Add("Side", lSide)
            .Add("CurbType", lCurbType)
            .Add("CurbInsertionType", lCurbInsertionType)
            .Add("CurbGravels", lCurbGravels)
        End With

        'Double Collection: SAName Properties
        With oParamsDoubleCollection
            'Subassembly Properties
            .Add("Width", dWidth)
            .Add("BedWidth", dBedWidth)
            .Add("BedDepth", dBedDepth)
            .Add("DefaultSlope", dDefaultSlope)
            .Add("Pave1Depth", dPave1Depth)
            .Add("Pave2Depth", dPave2Depth)
            .Add("Gran1Depth", dGran1Depth)
            .Add("Gran2Depth", dGran2Depth)
            .Add("Gran3Depth", dGran3Depth)
        End With

        'Long Collection: SAName Properties
        With oParamsLongCollection
            'Subassembly Properties
            .Add("UseSuperelevation", lUseSuperelevation)
            .Add("SlopeDirection", lSlopeDirection)
            .Add("InsidePointCode", lInsidePointCode)
            .Add("OutsidePaveEdgePointCode", lOutsidePaveEdgePointCode)
        End With

        'String Collection: SAName Properties
        With oParamsStringCollection
            ' The toggles are stored padded to at least six characters.
            .Add("CustomCurbValues", sCustomCurbValues)
            .Add("PointLabelToggles", sPointLabelToggles)
        End With

        'Double Collection: SAName Properties
        With oParamsDoubleCollection
            'Subassembly Properties
            .Add("SubgradeDefaultSlope", CDbl(GetParameter(oParamsDoubleCollection, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)))
        End With

        'Long Collection: SAName Properties
        With oParamsLongCollection
            'Subassembly Properties
            .Add("SubgradeSuperelevation", lSubgradeSuperelevation)
            ' SubgradeDefaultSlope, written just above, is re-read from the inputs, so the value
            ' stored is the input and not the derived subgrade crossfall.
            .Add("SubgradeUseSuperelevation", lSubgradeUseSuperelevation)
        End With

    End Sub

    ''' <summary>
    ''' Turns a ten-value curb string, in thousandths of a drawing unit, into vertices 2 to 6 placed
    ''' from vertex 1, which the caller sets. dCurbSlope carries the 999 or -999 sentinel or an
    ''' actual crossfall, and dLetdown is in drawing units. Returns False, with the arrays
    ''' untouched, if the string does not split into ten values or its width or height sums fall
    ''' below 10.
    ''' </summary>
    Private Function GetCurbPoints(ByVal dFlip As Double, ByVal vCurbType As Long, ByVal dCurbSlope As Double, ByVal dLetdown As Double, _
                                    ByVal vCustomCurbValues As String, ByRef dcOffsets() As Double, ByRef dcElevations As Double()) As Boolean

        ' Set default values here in case of error.  If custom values, check the String length before proceeding - don't want to error if trying to split with invalid values
        Dim sCurbValues As String
        Dim dCurbHeight As Double = 0.0
        Dim dCurbFaceMaterialHeight As Double = 0.0
        Dim dCurbBackMaterialHeight As Double = 0.0

        GetCurbPoints = False ' Return value.  The function will set to TRUE if the necessary values can be calculated, False if not.

        ' Curb type 9 takes the caller's string. Types without a preset, including 0 and values
        ' above 9, use CustomCurbDefault.
        Select Case vCurbType
            Case 1 : sCurbValues = CustomCurbDefault
            Case 2 : sCurbValues = "0,375,225,0,0,0,75,-25,200,0"
            Case 3 : sCurbValues = "0,375,225,75,0,0,100,-25,200,0"
            ' In type 5 the ninth value contains F, which sends the slope adjustments into the
            ' curb height instead of the back material depth.
            Case 5 : sCurbValues = "0,610,225,75,0,0,100,-100,150f,150"
            Case 4 : sCurbValues = "0,400,100,100,0,0,50,-7,182,0"
            Case 6 : sCurbValues = "25,300,15,135,25,10,145,-15,160,0"
            Case 7 : sCurbValues = "25,400,15,135,25,10,145,-15,200,0"
            Case 8 : sCurbValues = "25,285,120,45,25,0,60,-15,200,0"
            Case 9 : sCurbValues = vCustomCurbValues
            Case Else : sCurbValues = CustomCurbDefault
        End Select

        'Split the input curb values, values need to sum up to at least 10 to act as a curb.
        Dim sSplit() As String
        Try
            sSplit = sCurbValues.Split(","c)
            ' Exactly ten values are required; nine or eleven return False.
            If Not sSplit.GetUpperBound(0) = 9 Then Exit Function
            ' The default string's five widths sum to 0 + 400 + 50 + 150 + 0 = 600, above the
            ' minimum of 10.
            If Not (CDbl(Val(sSplit(0)) + Val(sSplit(1)) + Val(sSplit(2)) + Val(sSplit(3)) + Val(sSplit(4))) >= 10.0) Then Exit Function
            ' The heights, less the letdown in thousandths, must also reach 10. The default gives
            ' 0 + 150 - 0 - 25 + 200 + 0 = 325, so a letdown above 0.315 rejects it.
            If Not (CDbl(Val(sSplit(5)) + Val(sSplit(6)) - (dLetdown * 1000) + Val(sSplit(7)) + Val(sSplit(8)) + Val(sSplit(9))) >= 10.0) Then Exit Function
        Catch
            Exit Function
        End Try

        ' Face material height, back material depth and curb height, in thousandths. The branches
        ' below adjust them for the curb slope before any vertex is placed.
        dCurbFaceMaterialHeight = Val(sSplit(7))
        dCurbBackMaterialHeight = Val(sSplit(8))
        dCurbHeight = Val(sSplit(9))

        ' With 999 the curb keeps the string's heights unchanged.
        If dCurbSlope = 999.0 Then
            'do nothing, shoulder slope and Curb height are the same
        ElseIf dCurbSlope = -999.0 Then 'slope away from slope direction at Letdown
            'need to extend gutter elevation from Letdown to gutter
            If sSplit(8).ToUpper.Contains("F") Then
                ' With -999, twice the face material height is added to the curb height (F) or to
                ' the back depth, and the face height is negated. Default: back depth 200 - 25 -
                ' 25 = 150 and face height 25.
                dCurbHeight = dCurbHeight + dCurbFaceMaterialHeight + dCurbFaceMaterialHeight
            Else
                dCurbBackMaterialHeight = dCurbBackMaterialHeight + dCurbFaceMaterialHeight + dCurbFaceMaterialHeight
            End If
            'reset base elevation of curb material
            dCurbFaceMaterialHeight = -dCurbFaceMaterialHeight
        Else ' curb slope is calculated from the curb face width
            ' An actual crossfall is applied across the face width: -0.02 over 400 gives -8. The
            ' default back depth then becomes 200 - 25 + 8 = 183, and vertex 2 sits 0.008 below
            ' vertex 1.
            Dim dCurbCrossFall As Double = (Val(sSplit(1)) * dCurbSlope)
            If sSplit(8).ToUpper.Contains("F") Then ' add the full change in elevation between the curb face and curb back
                dCurbHeight = dCurbHeight + dCurbFaceMaterialHeight - dCurbCrossFall
            Else
                dCurbBackMaterialHeight = dCurbBackMaterialHeight + dCurbFaceMaterialHeight - dCurbCrossFall
            End If
            dCurbFaceMaterialHeight = dCurbCrossFall
        End If

        ' Default curb on side 0, with vertex 1 at 1.5, -0.03 and the 999 sentinel: vertex 2 at
        ' 1.9, -0.055; vertex 3 at 1.95, 0.095; vertex 4 at 2.1, 0.095; vertex 5 at 2.1, -0.23;
        ' vertex 6 at 1.5, -0.23.
        dcOffsets(2) = dcOffsets(1) + (dFlip * Val(sSplit(1)) * 0.001)  'Curb Face
        dcElevations(2) = dcElevations(1) + (dCurbFaceMaterialHeight * 0.001)
        dcOffsets(3) = dcOffsets(2) + (dFlip * Val(sSplit(2)) * 0.001)  'Curb Top
        ' The letdown lowers the curb top and, through vertex 4, the outer top by the same amount.
        dcElevations(3) = dcElevations(2) + Val(sSplit(6)) * 0.001 - dLetdown
        dcOffsets(4) = dcOffsets(3) + (dFlip * Val(sSplit(3)) * 0.001)  'Outside Curb Top
        dcElevations(4) = dcElevations(3) + (Val(sSplit(5)) * 0.001)
        dcOffsets(5) = dcOffsets(4) + (dFlip * Val(sSplit(4)) * 0.001)  'Base of Curb
        ' The base hangs below vertex 1, not below the top, so its depth depends only on the back
        ' material depth and the curb height.
        dcElevations(5) = dcElevations(1) - (dCurbBackMaterialHeight * 0.001) - (dCurbHeight * 0.001) 'dcElevations(1) is always bottom of gutter
        ' Gutter vertex 6 lies behind vertex 1 by the first value, against the build direction, at
        ' vertex 1's elevation less the back material depth.
        dcOffsets(6) = dcOffsets(1) - (dFlip * Val(sSplit(0)) * 0.001)      'Gutter
        dcElevations(6) = dcElevations(1) - (dCurbBackMaterialHeight * 0.001)

        ' Reached only after all ten values have passed both checks.
        GetCurbPoints = True

    End Function

#End Region

End Class
