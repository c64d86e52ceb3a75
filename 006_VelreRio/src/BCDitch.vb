' Builds one side of a road subgrade cross-section for an Autodesk Civil corridor: granular
' side-slope layers through BCCommon, then a ditch (points 8 to 10), a back slope (points 11 and
' 12) and, for newer versions, a close point 13. The three Get*Implement overrides register
' targets, inputs and one output under fixed names, and DrawImplement reads the same names back
' through GetParameter and GetParameterVersion, falling back to the class constants. Geometry is
' solved first as offset/elevation pairs in dOS0/dOD0, relative to the assembly origin. In mode 2
' these are then adjusted to the existing and close surfaces, and finally added as points, codes
' and links. At the end DrawImplement writes its working values back into the parameter
' collections, including any depth, width and foreslope it re-derived from targets.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

''' <summary>
''' The three registration overrides each call their SATemplate base first and then add this class's
''' names, which DrawImplement reads back.
''' </summary>
Public Class BCDitch
    Inherits SATemplate

    ''' <summary>
    ''' Passed as the source name in every RecordError, RecordWarning and RecordInfo call in
    ''' DrawImplement.
    ''' </summary>
    Private Const SASName As String = "BCDitch"
    ''' <summary>
    ''' Side 0 gives dSideMult = 1 and side 1 gives -1, which mirrors every offset DrawImplement
    ''' computes; the target checks test these two values explicitly.
    ''' </summary>
    Private Const SideDefault As Integer = 0
    ''' <summary>
    ''' Only passed through to BCCommon.SideSlopeCalc.
    ''' </summary>
    Private Const Gran12SlopeDefault As Double = 1 / 4
    ''' <summary>
    ''' Passed to BCCommon.SideSlopeCalc and, negated, used as the search slope from point 7 when
    ''' DrawImplement looks for the existing surface between points 7 and 8.
    ''' </summary>
    Private Const Gran3SlopeDefault As Double = 1 / 4
    ''' <summary>
    ''' Foreslope as a drop per unit of offset outward: DrawImplement places point 0 100 units out
    ''' and 100 × slope lower, so 0.25 puts it 25 below point 7. That line is what the ditch bottom
    ''' is intersected against.
    ''' </summary>
    Private Const ForeSlopeDefault As Double = 1 / 4
    ''' <summary>
    ''' Depth of the ditch bottom below point 7 when targets do not set it; with the default 0.25
    ''' foreslope the bottom lands 0.3 / 0.25 = 1.2 units outside point 7.
    ''' </summary>
    Private Const DitchDepthDefault As Double = 0.3
    ''' <summary>
    ''' DrawImplement treats 1 and 4 as one ditch-bottom point, 2 and 5 as two, 3 and 6 as three,
    ''' and 7 as no ditch at all; the default gives a single bottom point.
    ''' </summary>
    Private Const DitchTypeDefault As Integer = 1
    ''' <summary>
    ''' Chooses how targets shape the ditch for types other than 1 and 4: 2 derives the bottom from
    ''' DitchDepth, and 1 lets an elevation target set point 8. It is read only when the version
    ''' parses above 1.11; otherwise this default applies.
    ''' </summary>
    Private Const DitchTargetDefault As Integer = 0
    ''' <summary>
    ''' IDW and ODW are horizontal runs: point 9 is IDW beyond point 8 and point 10 is ODW beyond
    ''' point 9. A negative entry is reported and replaced by its default.
    ''' </summary>
    Private Const IDWDefault As Double = 1.0
    Private Const ODWDefault As Double = 1.0
    ''' <summary>
    ''' IDS is applied as a fall going outward from point 8 to point 9 (1 × 1/20 = 0.05 lower at the
    ''' default width). ODS, on the next line, is applied as a rise from point 9 to point 10.
    ''' </summary>
    Private Const IDSDefault As Double = 1 / 20
    Private Const ODSDefault As Double = 0.333333333333333
    ''' <summary>
    ''' BMode 1 enables the back-slope surface search and the zig-zag links. BMode 2 forces every
    ''' ditch daylight search to run and withholds the "Cut" code from the ditch daylight link. The
    ''' default 0 enables neither the back-slope search nor the zig-zag.
    ''' </summary>
    Private Const DaylightDefault As Integer = 0
    ''' <summary>
    ''' Rise per unit of offset outward from the outer ditch point; also the slope of the run back
    ''' to shoulder height when point 7 is not lower than point 10.
    ''' </summary>
    Private Const BackSlopeDefault As Double = 0.333333333333333
    ''' <summary>
    ''' Slope of the short close extension to point 13 and of the close-surface search; read only
    ''' when the version parses above 1.01.
    ''' </summary>
    Private Const CloseSlopeDefault As Double = 0.333333333333333
    ''' <summary>
    ''' Cross slope passed to BCCommon.SideSlopeCalc when superelevation is off or cannot be read;
    ''' SlopeDirection 1 flips its sign.
    ''' </summary>
    Private Const DefaultSlopeDefault As Double = -0.02
    ''' <summary>
    ''' A negative depth is reported and reset to its default, and a total of zero skips drawing in
    ''' mode 1. Zeros in Gran2 and Gran3 decide whether point 3, 5 or 7 becomes the last base point.
    ''' </summary>
    Private Const Gran1DepthDefault As Double = 0.15
    Private Const Gran2DepthDefault As Double = 0.15
    Private Const Gran3DepthDefault As Double = 0.3
    ''' <summary>
    ''' 0 uses DefaultSlope; 1 to 8 each read the alignment cross slope for one segment type at the
    ''' station. Any other value, or a failed lookup, leaves DefaultSlope in place.
    ''' </summary>
    Private Const UseSuperelevationDefault As Integer = 0
    ''' <summary>
    ''' 1 sets dSlopeDirMult to -1, negating both the cross slope and the subgrade slope before they
    ''' reach BCCommon.SideSlopeCalc.
    ''' </summary>
    Private Const SlopeDirectionDefault As Integer = 0
    ''' <summary>
    ''' DrawImplement reads positions 7 to 13 as the PD1, PD2, PD3, PBC, PTC, PTO and PTS label
    ''' switches, which are all Y here; the whole string also goes to BCCommon.SideSlopeDraw.
    ''' </summary>
    Private Const PointLabelTogglesDefault As String = "NNYNYNYYYYYYYY" '14 chars
    ''' <summary>
    ''' Default subgrade slope; in mode 1 it becomes dOD7, times dSlopeDirMult, whenever
    ''' SubgradeSuperelevation is not 0.
    ''' </summary>
    Private Const SubgradeDefaultSlopeDefault As Double = -0.03
    ''' <summary>
    ''' In mode 1, 0 makes the subgrade follow the lane cross slope dOS1. Otherwise the value is
    ''' cast to BCCommon.bcSubgradeSuperType for GetSubgradeSuper, and the value as it stands after
    ''' that call is written back at the end.
    ''' </summary>
    Private Const SubgradeSuperelevationDefault As Integer = 3
    Private Const SubgradeUseSuperelevationDefault As Integer = 0

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Registers five named targets. DrawImplement looks four of them up by these same strings
    ''' (Ditch Offset, Ditch Elevation, Existing Surface, Close Surface), so the names must stay in
    ''' step.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        Dim ParamLong As ParamLong

        With corridorState.ParamsLong
            'Targets
            ParamLong = .Add("Ditch Offset", 4) : ParamLong.DisplayName = "Ditch Offset"
            ParamLong = .Add("Ditch Elevation", 5) : ParamLong.DisplayName = "Ditch Elevation"

            'Alignment for slope calculations
            ParamLong = .Add("Subgrade Alignment", 4) : ParamLong.DisplayName = "Subgrade Alignment"

            'Surfaces
            ParamLong = .Add("Existing Surface", 1) : ParamLong.DisplayName = "Existing Surface"
            ' Optional: DrawImplement reads this surface only in mode 2 when the version parses
            ' above 1.01, and falls back to ObjectId.Null if the lookup throws.
            ParamLong = .Add("Close Surface", 1)  'Optional close slope surface
            ParamLong.DisplayName = "Close Surface"
        End With
    End Sub

    ''' <summary>
    ''' Registers every input with its class default. The keys must match the strings DrawImplement
    ''' passes to GetParameter and reuses when writing values back at the end.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim ParamLong As ParamLong
        Dim ParamDoubleCollection As ParamDoubleCollection = corridorState.ParamsDouble
        Dim ParamLongCollection As ParamLongCollection = corridorState.ParamsLong
        Dim ParamStringCollection As ParamStringCollection = corridorState.ParamsString

        ParamLongCollection.Add("Side", SideDefault)

        'Gran12 slope
        ParamDoubleCollection.Add("Gran12S", Gran12SlopeDefault)

        'Gran3 slope
        ParamDoubleCollection.Add("Gran3S", Gran3SlopeDefault)

        'Fore slope
        ParamDoubleCollection.Add("ForeSlope", ForeSlopeDefault)

        'Ditch depth
        ParamDoubleCollection.Add("DitchDepth", DitchDepthDefault)

        ' Ditch Type
        ParamLong = ParamLongCollection.Add("DitchType", DitchTypeDefault)

        ' Ditch Target Type
        ParamLong = ParamLongCollection.Add("DitchTarget", DitchTargetDefault)

        'Ditch width
        ParamDoubleCollection.Add("IDW", IDWDefault)
        ParamDoubleCollection.Add("ODW", ODWDefault)

        'Ditch slopes
        ParamDoubleCollection.Add("IDS", IDSDefault)
        ParamDoubleCollection.Add("ODS", ODSDefault)

        'Daylight mode
        ParamLongCollection.Add("BMode", DaylightDefault)

        'Back slope
        ParamDoubleCollection.Add("BKS", BackSlopeDefault)

        'Close slope
        ParamDoubleCollection.Add("CloseSlope", CloseSlopeDefault)

        'Default slope
        ParamDoubleCollection.Add("DefaultSlope", DefaultSlopeDefault)

        'Depths
        ParamDoubleCollection.Add("Gran1Depth", Gran1DepthDefault)
        ParamDoubleCollection.Add("Gran2Depth", Gran2DepthDefault)
        ParamDoubleCollection.Add("Gran3Depth", Gran3DepthDefault)

        'Superelevation
        ParamLongCollection.Add("UseSuperelevation", UseSuperelevationDefault)

        'Slope direction
        ParamLongCollection.Add("SlopeDirection", SlopeDirectionDefault)

        'Point Label Toggles
        ParamStringCollection.Add("PointLabelToggles", PointLabelTogglesDefault)

        'Subgrade super - default slope
        ParamDoubleCollection.Add("SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)

        'Subgrade super
        ParamLongCollection.Add("SubgradeSuperelevation", SubgradeSuperelevationDefault)

        'Subgrade super - use superelevation
        ParamLongCollection.Add("SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)
    End Sub

    ''' <summary>
    ''' Declares the oCloseSlope output through ParamUpdate_Double with the default slope and
    ''' display order 100; DrawImplement calls the same helper again with the slope actually read.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        'This sub "selects" which output parameters should be shown on the assembly's Properties dialog
        ParamUpdate_Double(corridorState.ParamsDouble, "Close Slope", CloseSlopeDefault, 100)
    End Sub

    ''' <summary>
    ''' Adds a double parameter named "o" plus Name with spaces removed, so "Close Slope" becomes
    ''' "oCloseSlope", then sets its display name, access and type info. Type info is chosen by
    ''' substring, with "Crossfall" tested before "Slope", so a name holding both takes the first
    ''' branch. If Add returns Nothing, nothing else is set.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        Dim Param As ParamDouble = Nothing
        Param = oParamsDouble.Add("o" & Name.Replace(" ", ""), Value)
        If Not (Param Is Nothing) Then
            Param.DisplayName = Name
            Param.Access = CType(2, ParamAccessType)
            If Name.Contains("Crossfall") Then
                Param.TypeInfo = CType(9, TypeInfoDouble)
            ElseIf Name.Contains("Slope") Then
                Param.TypeInfo = CType(10, TypeInfoDouble)
            Else
                Param.TypeInfo = CType(0, TypeInfoDouble)
            End If
            Param.DisplayOrder = DisplayOrder
        End If
    End Sub

    ''' <summary>
    ''' Late-bound read of a named value from any parameter collection. Any exception, such as a
    ''' missing key, yields vDefault, so a missing or unreadable entry falls back silently instead
    ''' of raising.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object) As Object
        'Return the value of the parameter "sParamID" if it exists
        'Otherwise, return vDefault
        GetParameter = vDefault
        Try
            GetParameter = oParams.Value(sParamID)
        Catch
            GetParameter = vDefault
        End Try
    End Function
    ''' <summary>
    ''' Like GetParameter, but reads only when the version string parses to a number above
    ''' dVersionTest. Val stops at the first non-numeric character, so "1.10" gives 1.1, and against
    ''' a test of 1.11 the default is returned without touching the collection.
    ''' </summary>
    Private Function GetParameterVersion(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object, ByVal sVersion As String, ByVal dVersionTest As Double) As Object
        'Return the value of the parameter "sParamID" if it exists
        'Otherwise, return vDefault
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
    ''' Reads the parameters, then finds the origin, slopes and targets, and lets BCCommon lay the
    ''' side-slope layers. Next it solves points 8 to 13 as offset/elevation pairs and, in mode 2,
    ''' moves them onto the surfaces. Finally it adds points, codes and links. Every Exit Sub after
    ''' a recorded error happens before any of points 8 to 13 are added.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Dim bElevationTargetFound As Boolean, bOffsetTargetFound As Boolean
        Dim dElevTarget As Double, dOffTarget As Double
        Dim SubgradeAlignmentID As ObjectId, ExistingSurfaceID As ObjectId, CloseSurfaceID As ObjectId
        ' Scratch coordinates for BCCommon.Intersect: (dOS4, dOD4)–(dOS5, dOD5) is the second
        ' line, and the crossing comes back in dOS6/dOD6.
        Dim dOS4 As Double, dOD4 As Double, dOS5 As Double, dOD5 As Double, dOS6 As Double, dOD6 As Double
        Dim dOffTargetOffset As Double, dOffTargetX As Double, dOffTargetY As Double
        Dim dCloseOffset As Double, dCloseElev As Double
        Dim bCut7 As Boolean, bCut8 As Boolean, bCut9 As Boolean, bCut10 As Boolean
        Dim bSurfFound7 As Boolean, bSurfFound8 As Boolean, bSurfFound9 As Boolean, bSurfFound10 As Boolean
        Dim bSR1 As Boolean
        Dim Links() As Link, Points() As Autodesk.Civil.DatabaseServices.Point, Shapes() As Autodesk.Civil.DatabaseServices.Shape
        Dim bTwoPoints() As Autodesk.Civil.DatabaseServices.Point
        ' Tracks where the section meets ground. It is 1, 2 or 3 when the existing surface is
        ' found on the segment ending at point 8, 9 or 10, and 4 when none was found. It becomes 5
        ' when the back-slope search from point 10 hits the existing or close surface.
        Dim iDsgnPtToFix As Integer
        Dim tmDB As Database
        Dim dElev7 As Double, dElev8 As Double, dElev9 As Double, dElev10 As Double
        Dim dSurf7 As Double, dSurf8 As Double, dSurf9 As Double, dSurf10 As Double
        ' Offset/elevation pairs relative to the origin point tmPoint, indexed by point number.
        ' Index 0 is a far foreslope point used only for intersections, and 3, 5 and 7 are read as
        ' base points after BCCommon.SideSlopeCalc has filled the arrays. Indices 8 to 10 are
        ' ditch points and 11 and 12 are back-slope points; point 13 lives in dOS13/dOD13.
        Dim dOS0() As Double, dOD0() As Double
        Dim dSideMult As Double, dSlopeDirMult As Double
        Dim dOS1 As Double, dOD7 As Double, dZigZagY As Double
        Dim dOS13 As Double, dOD13 As Double
        Dim iSuccessorPt As Integer
        Dim bInvertedSlope As Boolean, bSlopeInverted As Boolean
        Dim iLastSideslopePoint As Integer, iDNMax As Integer, iLastBasePoint As Integer
        Dim theAlignment As Autodesk.Civil.DatabaseServices.Alignment
        Dim Links2 As LinkCollection, Points2 As PointCollection, Shapes2 As ShapeCollection
        Dim tmPoint As PointInMem, tmSearchPoint As PointInMem
        Dim bTrimBasePoints As Boolean, bIntersectingPoints As Boolean
        Dim bDisplayPD1 As Boolean, bDisplayPD2 As Boolean, bDisplayPD3 As Boolean, bDisplayPBC As Boolean
        Dim bDisplayPTC As Boolean, bDisplayPTO As Boolean, bDisplayPTS As Boolean
        Dim sSurfaceType As String
        Dim TransactionMan As Autodesk.AutoCAD.DatabaseServices.TransactionManager
        Dim OffsetTarget As WidthOffsetTarget, SlopeElevation As SlopeElevationTarget
        Dim IntersectionPoint As IPoint, IntersectionPoint2 As IPoint, IntersectionPoint3 As IPoint
        Dim bUseCloseSurface As Boolean
        Dim SubgradeSuperType As BCCommon.bcSubgradeSuperType

        'Input parameters
        Dim SlopeElevationTargets As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim OffsetTargets As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oSurfaces As ParamSurfaceCollection = corridorState.ParamsSurface
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString
        Points2 = corridorState.Points
        Links2 = corridorState.Links
        Shapes2 = corridorState.Shapes

        tmDB = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase

        TransactionMan = tmDB.TransactionManager

        ' Compared numerically with Val to decide whether DitchTarget, CloseSlope, point 13 and
        ' the close surface are used.
        Dim sVersion As String = Utilities.GetVersion(corridorState)
        Dim nSW As Long = GetParameter(oParamsLong, "Side", SideDefault)
        Dim dGran12S As Double = GetParameter(oParamsDouble, "Gran12S", Gran12SlopeDefault)
        Dim dGran3S As Double = GetParameter(oParamsDouble, "Gran3S", Gran3SlopeDefault)
        Dim dFS As Double = GetParameter(oParamsDouble, "ForeSlope", ForeSlopeDefault)
        Dim dDD1 As Double = GetParameter(oParamsDouble, "DitchDepth", DitchDepthDefault)
        Dim nDT As Long = GetParameter(oParamsLong, "DitchType", DitchTypeDefault)
        Dim nDTarget As Long = GetParameterVersion(oParamsLong, "DitchTarget", DitchTargetDefault, sVersion, "1.11")
        Dim dDitchWidth As Double = GetParameter(oParamsDouble, "IDW", IDWDefault)
        Dim dDitchWidth2 As Double = GetParameter(oParamsDouble, "ODW", ODWDefault)
        Dim dDitchSlope As Double = GetParameter(oParamsDouble, "IDS", IDSDefault)
        Dim dDitchSlope2 As Double = GetParameter(oParamsDouble, "ODS", ODSDefault)
        Dim nDM As Long = GetParameter(oParamsLong, "BMode", DaylightDefault)
        Dim dBackSlope As Double = GetParameter(oParamsDouble, "BKS", BackSlopeDefault)
        Dim dCloseSlope As Double = GetParameterVersion(oParamsDouble, "CloseSlope", CloseSlopeDefault, sVersion, "1.01")
        Dim dDefaultSlopeDef As Double = GetParameter(oParamsDouble, "DefaultSlope", DefaultSlopeDefault)
        Dim dGran1Depth As Double = GetParameter(oParamsDouble, "Gran1Depth", Gran1DepthDefault)
        Dim dGran2Depth As Double = GetParameter(oParamsDouble, "Gran2Depth", Gran2DepthDefault)
        Dim dGran3Depth As Double = GetParameter(oParamsDouble, "Gran3Depth", Gran3DepthDefault)
        Dim nUseSuperelevation As Long = GetParameter(oParamsLong, "UseSuperelevation", UseSuperelevationDefault)
        Dim nSD As Long = GetParameter(oParamsLong, "SlopeDirection", SlopeDirectionDefault)
        Dim sPointLabelToggles As String = GetParameter(oParamsString, "PointLabelToggles", PointLabelTogglesDefault)
        Dim dSubgradeDefaultSlope As Double = GetParameter(oParamsDouble, "SubgradeDefaultSlope", SubgradeDefaultSlopeDefault)
        Dim nSubgradeSuperelevation As Long = GetParameter(oParamsLong, "SubgradeSuperelevation", SubgradeSuperelevationDefault)
        Dim nSubgradeUseSuperelevation As Long = GetParameter(oParamsLong, "SubgradeUseSuperelevation", SubgradeUseSuperelevationDefault)

        ' Reset the new lane codes based on the lane surface target
        BCCommon.SetBCLaneCodes()

        'If there is an error report it, reset value, and move on
        If dGran1Depth < 0 Then Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Gran1Depth", SASName) : dGran1Depth = Gran1DepthDefault
        If dGran2Depth < 0 Then Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Gran2Depth", SASName) : dGran2Depth = Gran2DepthDefault
        If dGran3Depth < 0 Then Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "Gran3Depth", SASName) : dGran3Depth = Gran3DepthDefault
        If dDD1 < 0 Then Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "DitchDepth", SASName) : dDD1 = DitchDepthDefault
        If dDitchWidth < 0 Then Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "IDW", SASName) : dDitchWidth = IDWDefault
        If dDitchWidth2 < 0 Then Utilities.RecordError(corridorState, CType(-2147221484, CorridorError), "ODW", SASName) : dDitchWidth2 = ODWDefault

        ' dSideMult turns each outward distance into a signed offset: with side 1, a 1.0 ditch
        ' width gives point 9 an offset 1.0 lower than point 8.
        dSideMult = 1.0
        If nSW = 1 Then dSideMult = -1.0

        dSlopeDirMult = 1.0
        If nSD.Equals(1) Then dSlopeDirMult = -1.0

        theAlignment = Nothing
        tmPoint = New PointInMem 'Station and offset from the alignment for the baseline

        ' Fills SubgradeAlignmentID and tmPoint. Every dOS0/dOD0 value below is relative to
        ' tmPoint's offset and elevation, and the surface queries add them back.
        Utilities.GetAlignmentAndOrigin(corridorState, SubgradeAlignmentID, tmPoint)

        'Default slope for subgrade 
        dOD7 = SubgradeDefaultSlopeDefault

        ' Mode 1 builds the section from parameters only: no targets, alignment superelevation or
        ' surfaces are read. bOffsetTargetFound and bElevationTargetFound therefore stay False,
        ' and the no-target ditch branch is always taken.
        If corridorState.Mode.Equals(CType(1, CorridorMode)) Then

            ' With all three depths zero, mode 1 records a warning and returns before
            ' SideSlopeDraw, so no points at all are added.
            If dGran1Depth + dGran2Depth + dGran3Depth = 0 Then
                Utilities.RecordWarning(corridorState, CorridorError.NoError, "Side slope materials have no depth", SASName)
                Exit Sub 'No need to draw it here
            End If

            dOS1 = dDefaultSlopeDef * dSlopeDirMult

            ' SubgradeSuperelevation 0 makes the subgrade slope equal to the lane slope; any other
            ' value uses SubgradeDefaultSlope. Both have the slope direction applied.
            If nSubgradeSuperelevation = 0 Then
                dOD7 = dOS1
            Else
                dOD7 = dSubgradeDefaultSlope * dSlopeDirMult
            End If

        Else

            ' An exception from the target lookup or the offset calculation is swallowed and
            ' leaves bOffsetTargetFound False, so the section is drawn as if no offset target
            ' existed.
            Try
                OffsetTarget = Nothing
                OffsetTarget = OffsetTargets.Value("Ditch Offset")
                bOffsetTargetFound = Utilities.CalcAlignmentOffsetToThisAlignment(SubgradeAlignmentID, tmPoint.Station, OffsetTarget, Utilities.GetSide(CInt(nSW)), dOffTargetOffset, dOffTargetX, dOffTargetY)

                If bOffsetTargetFound Then
                    ' The target must lie on the subassembly's own side of the origin: for side 1
                    ' its offset may not exceed the origin offset, and for side 0 it may not be
                    ' less. Otherwise an error is recorded and nothing is drawn.
                    If (dOffTargetOffset > tmPoint.Offset And nSW = 1) Or (dOffTargetOffset < tmPoint.Offset And nSW = 0) Then
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch offset target", SASName)
                        Exit Sub
                    Else
                        ' Converts the absolute offset to a signed distance from the origin:
                        ' origin 5 and target 12 on side 0 give 7, while origin 5 and target -3 on
                        ' side 1 give -8.
                        dOffTarget = Math.Abs(dOffTargetOffset - tmPoint.Offset) * dSideMult
                        bOffsetTargetFound = True
                    End If
                Else
                    Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Ditch Offset", SASName)
                End If
            Catch
            End Try

            ' dOS1 starts as DefaultSlope in both branches, so a failed alignment read or a value
            ' outside 1 to 8 still leaves a cross slope to use.
            If (nUseSuperelevation = 0) Then
                dOS1 = dDefaultSlopeDef
            Else
                dOS1 = dDefaultSlopeDef
                Try
                    theAlignment = TransactionMan.GetObject(SubgradeAlignmentID, OpenMode.ForRead, False)
                    ' Each case reads the alignment's cross slope at the origin station for a
                    ' different segment type; the numeric casts are passed straight to
                    ' GetCrossSlopeAtStation.
                    Select Case nUseSuperelevation
                        Case 1
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(1, SuperelevationCrossSegmentType), True)
                        Case 2
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(3, SuperelevationCrossSegmentType), True)
                        Case 3
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(259, SuperelevationCrossSegmentType), True)
                        Case 4
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(257, SuperelevationCrossSegmentType), True)
                        Case 5
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(0, SuperelevationCrossSegmentType), True)
                        Case 6
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(2, SuperelevationCrossSegmentType), True)
                        Case 7
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(258, SuperelevationCrossSegmentType), True)
                        Case 8
                            dOS1 = theAlignment.GetCrossSlopeAtStation(tmPoint.Station, CType(256, SuperelevationCrossSegmentType), True)
                    End Select
                Catch
                End Try
            End If

            ' The Long setting is cast to the enum for GetSubgradeSuper and copied back
            ' afterwards, so the value written out at the end is the enum as it stands after that
            ' call.
            SubgradeSuperType = nSubgradeSuperelevation

            dOD7 = BCCommon.GetSubgradeSuper(SubgradeSuperType, nSubgradeUseSuperelevation, dOS1, dSubgradeDefaultSlope, dDefaultSlopeDef, theAlignment, tmPoint.Station, corridorState, TransactionMan, SASName)

            nSubgradeSuperelevation = SubgradeSuperType

            ' Slope direction is applied only after both slopes are final, so a superelevation
            ' value read from the alignment is also negated when SlopeDirection is 1.
            dOS1 = dOS1 * dSlopeDirMult
            dOD7 = dOD7 * dSlopeDirMult

            'Get targets, if present
            Try
                ' An exception from the lookup itself is ignored by the outer Try, while one from
                ' GetElevation records a warning; either way bElevationTargetFound stays False.
                SlopeElevation = SlopeElevationTargets.Value("Ditch Elevation")
                Try
                    ' Stored relative to the origin elevation, like every dOD0 value, so a target
                    ' at 98.5 with the origin at 100 gives -1.5.
                    dElevTarget = SlopeElevation.GetElevation(SubgradeAlignmentID, tmPoint.Station, Utilities.GetSide(CInt(nSW))) - tmPoint.Elevation
                    bElevationTargetFound = True
                Catch
                    Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Ditch Elevation", SASName)
                End Try
            Catch
            End Try
        End If

        oParamsDouble = corridorState.ParamsDouble
        ' Publishes the close slope actually read, or its default when the version is 1.01 or
        ' lower, to the oCloseSlope output.
        ParamUpdate_Double(oParamsDouble, "Close Slope", dCloseSlope, 100)

        'Total number of coordinate geometry points also accounting for optional new points
        iDNMax = 12
        ' Point 13 exists only for versions above 1.01. iDNMax bounds the Points array and the
        ' later loops that place hidden points.
        If Val(sVersion) > 1.01 Then
            iDNMax = 13
        End If

        ReDim Points(0 To iDNMax)
        ReDim Links(0 To 15)
        ReDim Shapes(0 To 3)
        ReDim bTwoPoints(0 To 1)

        ReDim dOS0(0 To 12)
        ReDim dOD0(0 To 12)

        bSR1 = False
        ' Pads a short toggle string with N so the Substring reads at positions 7 to 13 cannot run
        ' past its end; "NNY" gains 11 N and every ditch label is off. Longer strings are left as
        ' they are.
        If sPointLabelToggles.Length < 14 Then sPointLabelToggles = sPointLabelToggles & StrDup(14 - sPointLabelToggles.Length, "N"c)

        ' SideSlopeCalc receives the coordinate arrays, the layer depths and slopes, the signed
        ' cross slope dOS1 and the subgrade slope dOD7. The base points read next come from these
        ' arrays, and SideSlopeDraw then adds the side-slope geometry to the corridor collections.
        Call BCCommon.SideSlopeCalc(dOS0, dOD0, dGran1Depth, dGran2Depth, dGran3Depth, 0.0, dSideMult, dOS1, dGran12S, dGran3S, dOD7, nSD.Equals(1))
        Call BCCommon.SideSlopeDraw(Points2, Links2, Shapes2, Points, Links, Shapes, dOS0, dOD0, dGran1Depth, dGran2Depth, dGran3Depth, False, 0.0, sPointLabelToggles)

        'Check for gravel-free subgrade
        dOS0(7) = dOS0(If(dGran3Depth + dGran2Depth = 0, 3, If(dGran3Depth = 0, 5, 7)))
        ' Together with the line above, copies the lowest existing base point into slot 7 so the
        ' ditch always starts there. That is point 3 when Gran2 and Gran3 are both zero, point 5
        ' when only Gran3 is zero, and otherwise point 7 itself.
        dOD0(7) = dOD0(If(dGran3Depth + dGran2Depth = 0, 3, If(dGran3Depth = 0, 5, 7)))

        ' Ditch type 7 draws no ditch: points 8 to iDNMax are added hidden on top of point 7, the
        ' parameters are written back, and drawing stops before any link or label is made.
        If nDT = 7 Then

            For i As Integer = 8 To iDNMax
                Points(i) = Points2.Add(dOS0(7), dOD0(7), "")
                Points(i).IsHidden = True
            Next

            'Reload root collections again
            oParamsLong.Add("Side", CInt(nSW))
            ' These Add calls write the working values back under their input names, so depths and
            ' widths replaced by defaults after validation are stored in their corrected form.
            oParamsDouble.Add("Gran12S", dGran12S)
            oParamsDouble.Add("Gran3S", dGran3S)
            oParamsDouble.Add("ForeSlope", dFS)
            oParamsDouble.Add("DitchDepth", dDD1)
            oParamsLong.Add("DitchType", CInt(nDT))
            oParamsLong.Add("DitchTarget", CInt(nDTarget))
            oParamsDouble.Add("IDW", dDitchWidth)
            oParamsDouble.Add("ODW", dDitchWidth2)
            oParamsDouble.Add("IDS", dDitchSlope)
            oParamsDouble.Add("ODS", dDitchSlope2)
            oParamsDouble.Add("DefaultSlope", dDefaultSlopeDef)
            oParamsDouble.Add("Gran1Depth", dGran1Depth)
            oParamsDouble.Add("Gran2Depth", dGran2Depth)
            oParamsDouble.Add("Gran3Depth", dGran3Depth)
            oParamsLong.Add("UseSuperelevation", CInt(nUseSuperelevation))
            oParamsLong.Add("SlopeDirection", CInt(nSD))
            oParamsDouble.Add("SubgradeDefaultSlope", dSubgradeDefaultSlope)
            oParamsLong.Add("SubgradeSuperelevation", CInt(nSubgradeSuperelevation))
            oParamsLong.Add("SubgradeUseSuperelevation", CInt(nSubgradeUseSuperelevation))

            Exit Sub

        End If

        ' Index of the base point where link 10, the first ditch link, starts; it is chosen by the
        ' same zero-depth rule as above.
        iLastBasePoint = If(dGran3Depth + dGran2Depth = 0, 3, If(dGran3Depth = 0, 5, 7))

        'Foreslope end point used for intersections
        dOS0(0) = dOS0(7) + dSideMult * 100
        ' With the offset above, this places point 0 100 units outward and 100 × ForeSlope lower.
        ' That far point turns the foreslope from point 7 into a line for BCCommon.Intersect with
        ' both extensions.
        dOD0(0) = dOD0(7) - 100 * dFS

        ' For types 1 and 4 the targets set the single bottom point 8. With DitchTarget 2, point 8
        ' comes from DitchDepth and the targets set point 9. Otherwise DitchTarget 1 with an
        ' elevation target sets point 8 from that elevation, and the remaining cases solve points
        ' 8 and 9 from the targets with the widths and slopes.
        If bOffsetTargetFound Or bElevationTargetFound Then

            If (nDT = 1) Or (nDT = 4) Then

                If bOffsetTargetFound And bElevationTargetFound Then

                    ' An offset target must be at or beyond point 7 on the subassembly's side, and
                    ' an elevation target strictly below point 7. A target that fails either check
                    ' records an error and stops before points 8 onward are added.
                    If (nSW = 1 And dOffTarget <= dOS0(7)) Or (nSW = 0 And dOffTarget >= dOS0(7)) Then

                        If dElevTarget < dOD0(7) Then
                            dOS0(8) = dOffTarget
                            dOD0(8) = dElevTarget
                        Else
                            Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                            Exit Sub
                        End If

                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is inside subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                ElseIf bOffsetTargetFound Then

                    If (nSW = 1 And dOffTarget <= dOS0(7)) Or (nSW = 0 And dOffTarget >= dOS0(7)) Then

                        ' A vertical line through the target offset, from elevation 100 down to 0.
                        ' With both extensions, BCCommon.Intersect finds where the foreslope
                        ' crosses it, so the bottom takes the target offset and the foreslope
                        ' elevation there.
                        dOS4 = dOffTarget
                        dOD4 = 100
                        dOS5 = dOS4
                        dOD5 = 0.0

                        Call BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS4, dOD4, dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth)

                        dOS0(8) = dOS6
                        dOD0(8) = dOD6

                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is inside subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                Else

                    If dElevTarget < dOD0(7) Then

                        ' A horizontal line at the target elevation; its crossing with the
                        ' foreslope gives the bottom point at that elevation.
                        dOS4 = 0.0
                        dOD4 = dElevTarget
                        dOS5 = 100.0
                        dOD5 = dOD4

                        Call BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS4, dOD4, dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth)

                        dOS0(8) = dOS6
                        dOD0(8) = dOD6

                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                        Exit Sub
                    End If

                End If

                ' Points 9 and 10 are still computed from the widths and slopes here, but for
                ' types 1 and 4 they are collapsed onto point 8 after the target branches.
                dOS0(9) = dOS0(8) + dSideMult * dDitchWidth
                dOD0(9) = dOD0(8) - dDitchWidth * dDitchSlope

                dOS0(10) = dOS0(9) + dSideMult * dDitchWidth2
                dOD0(10) = dOD0(9) + dDitchWidth2 * dDitchSlope2

            ElseIf nDTarget.Equals(2) Then 'Ditch bottom target is based on a ditch depth rather than an actual offset/elevation

                ' Point 8 is where the foreslope crosses a horizontal line DitchDepth below point
                ' 7. With point 7 at -0.5, depth 0.3 and foreslope 0.25, it lands at elevation
                ' -0.8, 1.2 units outward.
                dOS4 = 0.0
                dOD4 = dOD0(7) - dDD1
                dOS5 = 100
                dOD5 = dOD4

                Call BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS4, dOD4, dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth)

                dOS0(8) = dOS6
                dOD0(8) = dOD6

                If bOffsetTargetFound And bElevationTargetFound Then

                    ' With both targets, point 9 is placed exactly on them after checking that the
                    ' offset is not inside point 8.
                    If (nSW = 1 And dOffTarget <= dOS0(8)) Or (nSW = 0 And dOffTarget >= dOS0(8)) Then
                        dOS0(9) = dOffTarget
                        dOD0(9) = dElevTarget
                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                ElseIf bOffsetTargetFound Then

                    If (nSW = 1 And dOffTarget <= dOS0(8)) Or (nSW = 0 And dOffTarget >= dOS0(8)) Then
                        dOS0(9) = dOffTarget
                        ' Only the offset is given, so point 9 falls from point 8 at the inside
                        ' slope: 2 units of width at 0.05 put it 0.1 lower.
                        dOD0(9) = dOD0(8) - Math.Abs(dOS0(9) - dOS0(8)) * dDitchSlope
                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                Else

                    ' Only the elevation is given, so the inside slope fixes the run: falling 0.1
                    ' at 0.05 puts point 9 2 units beyond point 8 on the subassembly's side.
                    dOD0(9) = dElevTarget
                    dOS0(9) = dOS0(8) + dSideMult * Math.Abs((dOD0(8) - dOD0(9)) / dDitchSlope)

                End If

                dOS0(10) = dOS0(9) + dSideMult * dDitchWidth2
                dOD0(10) = dOD0(9) + dDitchWidth2 * dDitchSlope2

            Else

                ' DitchTarget 1 with an elevation target: the elevation sets point 8 on the
                ' foreslope, and an offset target, if any, sets point 9.
                If nDTarget.Equals(1) And bElevationTargetFound Then

                    If bOffsetTargetFound Then

                        If (nSW = 1 And dOffTarget <= dOS0(7)) Or (nSW = 0 And dOffTarget >= dOS0(7)) Then
                            If dElevTarget < dOD0(7) Then
                                dOS4 = 0.0
                                dOD4 = dElevTarget
                                dOS5 = 100.0
                                dOD5 = dOD4
                                Call BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS4, dOD4, dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth)
                            Else
                                Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                                Exit Sub
                            End If

                            ' Point 9 takes the target offset and falls from point 8 at the inside
                            ' slope; a target inside point 8 cannot be met and stops the draw.
                            If (nSW = 1 AndAlso dOffTarget <= dOS6) OrElse (nSW = 0 AndAlso dOffTarget >= dOS6) Then
                                dOS0(8) = dOS6
                                dOD0(8) = dOD6
                                dOS0(9) = dOffTarget
                                dOD0(9) = dOD6 - Math.Abs(dOffTarget - dOS6) * dDitchSlope
                            Else
                                Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is unsolvable - inside ditch point(PD1) " & _
                                 "offset is inside the ditch center point(PDC) offset", SASName)
                                Exit Sub
                            End If

                        Else
                            Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                            Exit Sub
                        End If

                    Else

                        If dElevTarget < dOD0(7) Then
                            dOS4 = 0.0
                            dOD4 = dElevTarget
                            dOS5 = 100.0
                            dOD5 = dOD4
                            Call BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS4, dOD4, dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth)
                        Else
                            Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target elevation is at or above the subgrade shoulder(PSS) elevation", SASName)
                            Exit Sub
                        End If

                        ' Without an offset target, point 9 is IDW further out and IDW × IDS
                        ' lower.
                        dOS0(8) = dOS6
                        dOD0(8) = dOD6
                        dOS0(9) = dOS6 + dSideMult * dDitchWidth
                        dOD0(9) = dOD6 - dDitchWidth * dDitchSlope

                    End If

                ElseIf bOffsetTargetFound And bElevationTargetFound Then

                    ' Both targets without DitchTarget 1: point 9 sits on the targets, and point 8
                    ' is where the inside-slope line through point 9, extended towards the road,
                    ' meets the foreslope.
                    If (nSW = 1 And dOffTarget <= dOS0(7)) Or (nSW = 0 And dOffTarget >= dOS0(7)) Then

                        dOS0(9) = dOffTarget
                        dOD0(9) = dElevTarget
                        dOS5 = dOS0(9) + dSideMult * 100
                        dOD5 = dOD0(9) - 100 * dDitchSlope

                        ' Here Intersect's Boolean result is used: if the two lines do not cross,
                        ' an error is recorded.
                        If BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS0(9), dOD0(9), dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth) Then

                            ' The crossing must fall between point 7 and point 9 on the
                            ' subassembly's side; otherwise the targets cannot be met and an error
                            ' is recorded.
                            If (nSW.Equals(1) AndAlso dOS6 <= dOS0(7) AndAlso dOS6 >= dOS0(9)) OrElse (nSW.Equals(0) AndAlso dOS6 >= dOS0(7) AndAlso dOS6 <= dOS0(9)) Then
                                dOS0(8) = dOS6
                                dOD0(8) = dOD6
                            Else
                                Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch offset / elevation targets are unsolvable - calculated inside ditch point(PD1) " & _
                                    "offset is not between the subgrade shoulder(PSS) offset and the second ditch point(PDC) offset", SASName)
                                Exit Sub
                            End If

                        Else
                            Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch offset / elevation targets are unsolvable - inside ditch slope cannot intersect with ditch foreslope", SASName)
                            Exit Sub
                        End If

                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is inside the subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                ElseIf bOffsetTargetFound Then

                    ' Only an offset target: it fixes point 9, point 8 is IDW back towards the
                    ' road on the foreslope, and point 9 falls IDW × IDS below point 8. With point
                    ' 7 at (3, -0.5), target 6, IDW 1, foreslope 0.25 and IDS 0.05 on side 0,
                    ' point 8 is (5, -1.0) and point 9 is (6, -1.05).
                    dOS4 = dOffTarget - dSideMult * dDitchWidth
                    ' Dividing the signed run by dSideMult gives the foreslope drop the same sign
                    ' on both sides.
                    dOD4 = dOD0(7) - (dOS4 - dOS0(7)) / dSideMult * dFS
                    dOS5 = dOffTarget
                    dOD5 = dOD4 - dDitchWidth * dDitchSlope

                    'Bail if ditch target is not pointing to the outside of the corridor
                    If (nSW = 1 And dOS4 <= dOS0(7)) Or (nSW = 0 And dOS4 >= dOS0(7)) Then

                        'Also bail if second ditch target is not also to the outside of the corridor
                        If (nSW = 1 And dOS5 <= dOS4) Or (nSW = 0 And dOS5 >= dOS4) Then
                            dOS0(8) = dOS4
                            dOD0(8) = dOD4
                            dOS0(9) = dOS5
                            dOD0(9) = dOD5
                        Else
                            Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is unsolvable - inside ditch point(PD1) " & _
                                "offset is outside the second ditch point(PDC) offset", SASName)
                            Exit Sub
                        End If

                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch target offset is unsolvable - inside ditch point(PD1) " & _
                            "offset is inside the subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                Else

                    ' Only an elevation target: it fixes point 9, point 8 sits IDW × IDS higher,
                    ' and point 8's offset is where the foreslope reaches that height. With point
                    ' 7 at (3, -0.5), target -1.05, IDW 1, IDS 0.05 and foreslope 0.25 on side 0,
                    ' point 8 is (5, -1.0) and point 9 is (6, -1.05).
                    dOD4 = dElevTarget + dDitchWidth * dDitchSlope
                    dOS4 = dOS0(7) + dSideMult * (dOD0(7) - dOD4) / dFS
                    dOS5 = dOS4 + dSideMult * dDitchWidth
                    dOD5 = dElevTarget

                    'Bail if ditch target is not pointing to the outside of the corridor
                    If (nSW = 1 And dOS4 <= dOS0(7)) Or (nSW = 0 And dOS4 >= dOS0(7)) Then

                        'Also bail if second ditch target is not also to the outside of the corridor
                        If (nSW = 1 And dOS5 <= dOS4) Or (nSW = 0 And dOS5 >= dOS4) Then
                            dOS0(8) = dOS4
                            dOD0(8) = dOD4
                            dOS0(9) = dOS5
                            dOD0(9) = dOD5
                        Else
                            Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch elevation target is unsolvable - inside ditch point(PD1) " & _
                                "offset is outside the second ditch point(PDC) offset", SASName)
                            Exit Sub
                        End If

                    Else
                        Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Ditch elevation target is unsolvable - inside ditch point(PD1) " & _
                            "offset is inside the subgrade shoulder(PSS) offset", SASName)
                        Exit Sub
                    End If

                End If

                ' Point 10 is ODW beyond point 9 and ODW × ODS higher.
                dOS0(10) = dOS0(9) + dSideMult * dDitchWidth2
                dOD0(10) = dOD0(9) + dDitchWidth2 * dDitchSlope2

            End If

            'Re-calculate ditch elevation, depth, slope, as they may have changed
            dDD1 = dOD0(7) - dOD0(8)
            ' With the depth line above, these re-derive depth, inside width and foreslope from
            ' the solved points, and the final write-back stores them over the entered values.
            ' Point 7 at (3, -0.5), 8 at (5, -1.0) and 9 at (6, -1.05) give depth 0.5, width 1 and
            ' foreslope 0.25.
            dDitchWidth = Math.Abs(dOS0(9) - dOS0(8))
            dFS = (dOD0(7) - dOD0(8)) / Math.Abs(dOS0(8) - dOS0(7))
        Else
            'No targets
            'Build a foreslope and move from PT1
            dOS4 = 0.0
            ' With no targets every ditch point comes from parameters. With the defaults and point
            ' 7 at (3, -0.5), point 8 is (4.2, -0.8), point 9 is (5.2, -0.85) and point 10 is
            ' (6.2, about -0.517).
            dOD4 = dOD0(7) - dDD1
            dOS5 = 100
            dOD5 = dOD4

            Call BCCommon.Intersect(dOS0(7), dOD0(7), dOS0(0), dOD0(0), dOS4, dOD4, dOS5, dOD5, dOS6, dOD6, BCCommon.ExtensionType.kBoth)

            dOS0(8) = dOS6
            dOD0(8) = dOD6

            dOS0(9) = dOS0(8) + dSideMult * dDitchWidth
            dOD0(9) = dOD0(8) - dDitchWidth * dDitchSlope

            dOS0(10) = dOS0(9) + dSideMult * dDitchWidth2
            dOD0(10) = dOD0(9) + dDitchWidth2 * dDitchSlope2

            'Limit the ditch slope rises in layout mode
            If corridorState.Mode.Equals(CType(1, CorridorMode)) Then
                ' Mode 1 caps the inside ditch fall at 0.25 by shortening the run to 0.25 / |IDS|:
                ' IDW 10 at IDS 0.05 would fall 0.5, so point 9 goes 5 units out and 0.25 down.
                ' The outside rise is capped at 0.5 the same way below.
                If Math.Abs(dDitchWidth * dDitchSlope) > (1 / 4) Then
                    dOS0(9) = dOS0(8) + dSideMult * If(dDitchWidth > 0, (1 / 4) / Math.Abs(dDitchSlope), -(1 / 4) / Math.Abs(dDitchSlope))
                    dOD0(9) = dOD0(8) - If(dDitchSlope > 0, (1 / 4), -(1 / 4))
                End If

                If Math.Abs(dDitchWidth2 * dDitchSlope2) > (1 / 2) Then
                    dOS0(10) = dOS0(9) + dSideMult * If(dDitchWidth2 > 0, (1 / 2) / Math.Abs(dDitchSlope2), -(1 / 2) / Math.Abs(dDitchSlope2))
                    dOD0(10) = dOD0(9) + If(dDitchSlope2 > 0, (1 / 2), -(1 / 2))
                End If
            End If

        End If

        ' Collapses the ditch to its drawn point count: types 1 and 4 move point 9 onto point 8,
        ' and types 1, 2, 4 and 5 move point 10 onto point 9. Types 1 and 4 thus end with one
        ' bottom point, and types 2 and 5 with two.
        If (nDT = 1) Or (nDT = 4) Then
            dOS0(9) = dOS0(8)
            dOD0(9) = dOD0(8)
        End If

        If (nDT = 2) Or (nDT = 1) Or (nDT = 5) Or (nDT = 4) Then
            dOS0(10) = dOS0(9)
            dOD0(10) = dOD0(9)
        End If

        'Extend from PT2 to match PT1 elevation or build zig-zag
        dZigZagY = dBackSlope
        ' Point 11 is where a slope from point 10 regains point 7's elevation. The back slope is
        ' used when point 10 is at or below point 7; the outside ditch slope is used when point 10
        ' is higher, which sends point 11 back towards the road. With point 10 at -0.5167, point 7
        ' at -0.5 and back slope 1/3, point 11 is 0.05 further out.
        If dOD0(7) < dOD0(10) Then dZigZagY = dDitchSlope2
        dOS0(11) = dOS0(10) + dSideMult * ((dOD0(7) - dOD0(10)) / dZigZagY)
        dOD0(11) = dOD0(7)

        bTrimBasePoints = False
        bIntersectingPoints = False
        bSlopeInverted = False
        ' For three-point ditches, points 10 and 11 within 0.005 in both offset and elevation are
        ' merged and flagged as trimmed, and point 11 falling inside point 10 is flagged as
        ' intersecting. Both flags steer the PBC labels and the zig-zag handling later.
        If nDT = 3 Or nDT = 6 Then
            If (Math.Abs(dOD0(10) - dOD0(11)) < 0.005) And (Math.Abs(dOS0(10) - dOS0(11)) < 0.005) Then
                dOS0(10) = dOS0(11)
                dOD0(10) = dOD0(11)
                bTrimBasePoints = True
            ElseIf (nSW = 1 And dOS0(11) > dOS0(10)) Or (nSW = 0 And dOS0(11) < dOS0(10)) Then
                bIntersectingPoints = True
            End If
        End If

        ' The higher of points 10 and 11 starts the back slope previewed below; a tie picks 11.
        iSuccessorPt = If(dOD0(10) > dOD0(11), 10, 11)

        'Close points
        If corridorState.Mode.Equals(CType(1, CorridorMode)) Then

            ' Mode 1 previews a back slope whose larger component is 1.5. Slopes steeper than 1
            ' rise 1.5 over 1.5 / slope, so slope 2 runs 0.75 out. Slopes below -1 fall 1.5 over
            ' 1.5 / |slope|. Gentler slopes run 1.5 out, so 1/3 rises 0.5.
            If dBackSlope > 1 Then
                dOS0(12) = dOS0(iSuccessorPt) + dSideMult * 1.5 / dBackSlope
                dOD0(12) = dOD0(iSuccessorPt) + 1.5
            ElseIf dBackSlope < -1 Then
                dOS0(12) = dOS0(iSuccessorPt) - dSideMult * 1.5 / dBackSlope
                dOD0(12) = dOD0(iSuccessorPt) - 1.5
            Else
                dOS0(12) = dOS0(iSuccessorPt) + dSideMult * 1.5
                dOD0(12) = dOD0(iSuccessorPt) + 1.5 * dBackSlope
            End If

            ' The close extension to point 13 follows the same rule with a 0.75 rise for slopes
            ' beyond ±5, and otherwise runs 0.15 out, so the default 1/3 gives 0.15 out and 0.05
            ' up.
            If dCloseSlope > 5 Then
                dOS13 = dOS0(12) + dSideMult * 0.75 / dCloseSlope
                dOD13 = dOD0(12) + 0.75
            ElseIf dCloseSlope < -5 Then
                dOS13 = dOS0(12) - dSideMult * 0.75 / dCloseSlope
                dOD13 = dOD0(12) - 0.75
            Else
                dOS13 = dOS0(12) + dSideMult * 0.15
                dOD13 = dOD0(12) + 0.15 * dCloseSlope
            End If

        Else
            ' Other modes start from a fixed 1.5 run for point 12 and 0.15 for point 13; in mode 2
            ' these are only fallbacks that the surface searches may replace.
            dOS0(12) = dOS0(iSuccessorPt) + dSideMult * 1.5
            dOD0(12) = dOD0(iSuccessorPt) + 1.5 * dBackSlope
            dOS13 = dOS0(12) + dSideMult * 0.15
            dOD13 = dOD0(12) + 0.15 * dCloseSlope
        End If

        ' Absolute elevations of points 7 to 10, for comparison with existing-ground elevations.
        dElev7 = tmPoint.Elevation + dOD0(7)
        dElev8 = tmPoint.Elevation + dOD0(8)
        dElev9 = tmPoint.Elevation + dOD0(9)
        dElev10 = tmPoint.Elevation + dOD0(10)

        ' Ground is assumed 1 above each point until a lookup succeeds, so a point whose lookup is
        ' skipped, including those after an exception, is treated as being in cut.
        dSurf7 = dElev7 + 1
        dSurf8 = dElev8 + 1
        dSurf9 = dElev9 + 1
        dSurf10 = dElev10 + 1

        bCut7 = True
        bCut8 = True
        bCut9 = True
        bCut10 = True
        bSurfFound7 = False
        bSurfFound8 = False
        bSurfFound9 = False
        bSurfFound10 = False

        'Point label toggles
        bDisplayPD1 = sPointLabelToggles.Substring(7, 1).ToUpper.Equals("Y")
        ' Positions 7 to 13 of the padded toggle string switch the PD1, PD2, PD3, PBC, PTC, PTO
        ' and PTS labels; a letter counts as on when it is Y in either case.
        bDisplayPD2 = sPointLabelToggles.Substring(8, 1).ToUpper.Equals("Y")
        bDisplayPD3 = sPointLabelToggles.Substring(9, 1).ToUpper.Equals("Y")
        bDisplayPBC = sPointLabelToggles.Substring(10, 1).ToUpper.Equals("Y")
        bDisplayPTC = sPointLabelToggles.Substring(11, 1).ToUpper.Equals("Y")
        bDisplayPTO = sPointLabelToggles.Substring(12, 1).ToUpper.Equals("Y")
        bDisplayPTS = sPointLabelToggles.Substring(13, 1).ToUpper.Equals("Y")

        ' Starts at 4, meaning no ground intersection yet; the searches below lower it to 3, 2 or
        ' 1, and the back-slope search raises it to 5.
        iDsgnPtToFix = 4

        CloseSurfaceID = ObjectId.Null
        ' Only mode 2 queries surfaces; every other mode keeps the parameter-only geometry and the
        ' preview points computed above.
        If corridorState.Mode = CType(2, CorridorMode) Then
            If Val(sVersion) > 1.01 Then
                Try
                    'Get the Close surface link
                    CloseSurfaceID = oSurfaces.Value("Close Surface")
                Catch
                    CloseSurfaceID = ObjectId.Null
                End Try
            End If
            Try

                'Get the Existing surface link
                ExistingSurfaceID = oSurfaces.Value("Existing Surface")

                'Calculate the elevations on the existing surface at the ditch points
                bSurfFound7 = Utilities.CalcElevationOnSurface(TransactionMan, ExistingSurfaceID, SubgradeAlignmentID, tmPoint.Station, tmPoint.Offset + dOS0(7), dSurf7)
                ' Ground elevations are sampled at points 7 and 8 for every ditch type, and at
                ' points 9 and 10 only where those points are distinct.
                bSurfFound8 = Utilities.CalcElevationOnSurface(TransactionMan, ExistingSurfaceID, SubgradeAlignmentID, tmPoint.Station, tmPoint.Offset + dOS0(8), dSurf8)

                If nDT.Equals(1) Or nDT.Equals(4) Then
                    dElev9 = dElev8
                    dElev10 = dElev8
                    dSurf9 = dSurf8
                    dSurf10 = dSurf8
                    ' For types 1 and 4 the bottom is one point, so points 9 and 10 inherit point
                    ' 8's elevation and ground instead of being sampled again.
                    GoTo RecalculateOffset5and6
                End If

                bSurfFound9 = Utilities.CalcElevationOnSurface(TransactionMan, ExistingSurfaceID, SubgradeAlignmentID, tmPoint.Station, tmPoint.Offset + dOS0(9), dSurf9)

                If nDT = 2 Or nDT = 5 Then
                    dElev10 = dElev9
                    dSurf10 = dSurf9
                    GoTo RecalculateOffset5and6
                End If

                bSurfFound10 = Utilities.CalcElevationOnSurface(TransactionMan, ExistingSurfaceID, SubgradeAlignmentID, tmPoint.Station, tmPoint.Offset + dOS0(10), dSurf10)
RecalculateOffset5and6:
            Catch
            Finally
                'Whether each point is below the existing surface
                bCut7 = dElev7 < dSurf7
                ' Runs in Finally, so the cut flags are set even when a lookup throws. A point is
                ' in cut when it lies below the ground elevation, including the +1 fallback.
                bCut8 = dElev8 < dSurf8
                bCut9 = dElev9 < dSurf9
                bCut10 = dElev10 < dSurf10

            End Try

            tmSearchPoint = New PointInMem
            bUseCloseSurface = False

            tmSearchPoint.Station = tmPoint.Station

            ' Daylight searches run from the outermost ditch segment inward. Each applies only
            ' where the earlier point is in cut and the next is not, or unconditionally when BMode
            ' is 2. Each applicable search except the last jumps to the back-slope step, so at
            ' most one of them runs.
            If (bCut9 And Not bCut10) OrElse nDM.Equals(2) Then

                If nDT.Equals(3) Then

                    tmSearchPoint.Offset = dOS0(9) + tmPoint.Offset
                    tmSearchPoint.Elevation = dOD0(9) + tmPoint.Elevation

                    Try
                        'Calculate Point 10 on the outside ditch slope
                        IntersectionPoint = corridorState.IntersectSurface(ExistingSurfaceID, SubgradeAlignmentID, tmSearchPoint, Not (nSW = 1), dDitchSlope2)

                        ' The search runs from point 9 along the outside slope. A hit becomes
                        ' point 10 and sets iDsgnPtToFix to 3; point 11 and the trim and intersect
                        ' flags are then recomputed from the new point 10, and point 12 is placed
                        ' 3 units out along the back slope.
                        If Not IntersectionPoint Is Nothing Then

                            dOS0(10) = IntersectionPoint.Offset - tmPoint.Offset
                            dOD0(10) = IntersectionPoint.Elevation - tmPoint.Elevation

                            iDsgnPtToFix = 3

                            dZigZagY = dBackSlope
                            If dOD0(7) < dOD0(10) Then
                                dZigZagY = dDitchSlope2
                            End If

                            'Extend from PT2 to match PT1 elevation or build zig-zag
                            dOS0(11) = dOS0(10) + dSideMult * ((dOD0(7) - dOD0(10)) / dZigZagY)
                            dOD0(11) = dOD0(7)
                            bTrimBasePoints = False
                            bIntersectingPoints = False

                            If (Math.Abs(dOD0(10) - dOD0(11)) < 0.005) And (Math.Abs(dOS0(10) - dOS0(11)) < 0.005) Then
                                dOS0(11) = dOS0(10)
                                dOD0(11) = dOD0(10)
                                bTrimBasePoints = True
                            ElseIf (nSW = 1 And dOS0(11) > dOS0(10)) Or (nSW = 0 And dOS0(11) < dOS0(10)) Then
                                bIntersectingPoints = True
                            End If

                            'Build extensions from any new Ditch point, not intersecting the close extension for now
                            dOS0(12) = dOS0(10) + dSideMult * 3.0
                            dOD0(12) = dOD0(10) + 3.0 * dBackSlope

                        End If

                    Catch
                    End Try

                    ' The jump is taken whether or not the surface was hit, so for type 3 the
                    ' inner searches are skipped once this segment qualifies.
                    GoTo FindBackSlopeSurfaceIntersection

                End If

            End If

            If (bCut8 AndAlso Not bCut9) OrElse nDM.Equals(2) Then

                ' Types 2 and 3 search down the inside slope from point 8, and for type 3 the hit
                ' also becomes point 10. Points 11 and 12 are then set 3 units out along the back
                ' slope from point 10.
                If nDT.Equals(2) Or nDT.Equals(3) Then

                    tmSearchPoint.Offset = dOS0(8) + tmPoint.Offset
                    tmSearchPoint.Elevation = dOD0(8) + tmPoint.Elevation

                    Try
                        'Calculate Point 9 on the inside ditch slope
                        IntersectionPoint = corridorState.IntersectSurface(ExistingSurfaceID, SubgradeAlignmentID, tmSearchPoint, Not (nSW = 1), -dDitchSlope)

                        If Not IntersectionPoint Is Nothing Then

                            dOS0(9) = IntersectionPoint.Offset - tmPoint.Offset
                            dOD0(9) = IntersectionPoint.Elevation - tmPoint.Elevation

                            If nDT = 3 Then
                                dOS0(10) = dOS0(9)
                                dOD0(10) = dOD0(9)
                            End If

                            iDsgnPtToFix = 2

                            'Build extensions from any new Ditch point, not intersecting the close extension for now
                            dOS0(12) = dOS0(10) + dSideMult * 3.0
                            dOD0(12) = dOD0(10) + 3.0 * dBackSlope

                            dOS0(11) = dOS0(10) + dSideMult * 3.0
                            dOD0(11) = dOD0(10) + 3.0 * dBackSlope

                        End If
                    Catch
                    End Try

                    GoTo FindBackSlopeSurfaceIntersection

                End If

            End If

            If (bCut7 AndAlso Not bCut8) OrElse nDM.Equals(2) Then

                ' Types 1, 2 and 3 search from point 7 downward at Gran3S. The hit becomes point
                ' 8, and for type 2 point 9 as well. For type 3, point 10 is moved onto point 9,
                ' which this search leaves in place.
                If nDT.Equals(1) OrElse nDT.Equals(2) OrElse nDT.Equals(3) Then

                    tmSearchPoint.Offset = dOS0(7) + tmPoint.Offset
                    tmSearchPoint.Elevation = dOD0(7) + tmPoint.Elevation

                    Try
                        'Calculate Point 8 on the foreslope
                        IntersectionPoint = corridorState.IntersectSurface(ExistingSurfaceID, SubgradeAlignmentID, tmSearchPoint, Not (nSW = 1), -dGran3S)

                        If Not IntersectionPoint Is Nothing Then

                            dOS0(8) = IntersectionPoint.Offset - tmPoint.Offset
                            dOD0(8) = IntersectionPoint.Elevation - tmPoint.Elevation

                            If nDT = 2 Or nDT = 5 Then
                                dOS0(9) = dOS0(8)
                                dOD0(9) = dOD0(8)
                            End If

                            If nDT = 3 Or nDT = 6 Then
                                dOS0(10) = dOS0(9)
                                dOD0(10) = dOD0(9)
                            End If

                            iDsgnPtToFix = 1

                            'Build extensions from any new Ditch point, not intersecting the close extension for now
                            dOS0(12) = dOS0(10) + dSideMult * 3.0
                            dOD0(12) = dOD0(10) + 3.0 * dBackSlope

                            dOS0(11) = dOS0(10) + dSideMult * 3.0
                            dOD0(11) = dOD0(10) + 3.0 * dBackSlope

                        End If
                    Catch
                    End Try

                End If

            End If

' Every later step uses the current point 10 as the base for the back-slope and close searches.
FindBackSlopeSurfaceIntersection:
            tmSearchPoint.Offset = dOS0(10) + tmPoint.Offset
            tmSearchPoint.Elevation = dOD0(10) + tmPoint.Elevation

            ' The back-slope search runs only when no ditch segment met the ground and BMode is 1.
            ' Both surfaces are searched at the back slope from point 10, each in its own Try, so
            ' one failure does not cancel the other.
            If iDsgnPtToFix = 4 And nDM = 1 Then

                Try
                    'Calculate the back slope point on the existing surface
                    Try
                        IntersectionPoint = corridorState.IntersectSurface(ExistingSurfaceID, SubgradeAlignmentID, tmSearchPoint, Not (nSW = 1), dBackSlope)
                    Catch
                        IntersectionPoint = Nothing
                    End Try

                    'Calculate the back slope point on the close surface
                    Try
                        ' With no close surface the close search is skipped rather than run
                        ' against ObjectId.Null.
                        If CloseSurfaceID.Equals(ObjectId.Null) Then
                            IntersectionPoint2 = Nothing
                        Else
                            IntersectionPoint2 = corridorState.IntersectSurface(CloseSurfaceID, SubgradeAlignmentID, tmSearchPoint, Not (nSW = 1), dBackSlope)
                        End If
                    Catch
                        IntersectionPoint2 = Nothing
                    End Try

                    ' A close-surface hit alone already sets iDsgnPtToFix to 5, leaving point 12
                    ' at the preview position computed earlier.
                    If Not IntersectionPoint2 Is Nothing Then

                        dCloseOffset = IntersectionPoint2.Offset - tmPoint.Offset
                        dCloseElev = IntersectionPoint2.Elevation - tmPoint.Elevation
                        iDsgnPtToFix = 5

                    End If

                    If Not IntersectionPoint Is Nothing Then

                        dOS0(12) = IntersectionPoint.Offset - tmPoint.Offset
                        dOD0(12) = IntersectionPoint.Elevation - tmPoint.Elevation

                        If Not IntersectionPoint2 Is Nothing Then

                            'If the Close surface intersects before the backslope => Use the close surface
                            If BCCommon.DistanceBetween(dOS0(10), dOD0(10), dCloseOffset, dCloseElev) < BCCommon.DistanceBetween(dOS0(10), dOD0(10), dOS0(12), dOD0(12)) Then
                                ' When both surfaces are hit, the one nearer to point 10 wins: a
                                ' close hit 2 away beats an existing hit 3 away.
                                dOS0(12) = dCloseOffset
                                dOD0(12) = dCloseElev
                                bUseCloseSurface = True
                            End If

                        End If

                        'If the Backslope still intersects below a potential Close surface, then match the close surface
                        If Not bUseCloseSurface AndAlso Not CloseSurfaceID.Equals(ObjectId.Null) Then

                            Try
                                ' Probes from the existing-ground hit with a slope of -100000000,
                                ' nearly vertical. If the close surface found this way lies below
                                ' that hit and a close back-slope hit exists, point 12 moves to
                                ' the close back-slope hit.
                                IntersectionPoint3 = corridorState.IntersectSurface(CloseSurfaceID, SubgradeAlignmentID, IntersectionPoint, Not (nSW = 1), -100000000.0) 'Force the Backslope point to be above the Close surface
                            Catch
                                IntersectionPoint3 = Nothing
                            End Try

                            If Not IntersectionPoint3 Is Nothing Then

                                If IntersectionPoint3.Elevation < IntersectionPoint.Elevation Then
                                    If Not IntersectionPoint2 Is Nothing Then
                                        dOS0(12) = dCloseOffset
                                        dOD0(12) = dCloseElev
                                        bUseCloseSurface = True
                                    End If
                                End If

                            End If

                        End If

                        ' Any existing-ground hit sets iDsgnPtToFix to 5, whichever surface point
                        ' 12 ends on.
                        iDsgnPtToFix = 5

                    End If
                Catch
                End Try

            End If

            'Set ditch point 12 to the outside ditch point
            If iDsgnPtToFix = 4 Then
                ' With no ground found at all, point 12 collapses onto point 10, so the back slope
                ' has no length.
                dOS0(12) = dOS0(10)
                dOD0(12) = dOD0(10)
            End If

            ' The close extension is searched when point 12 did not already land on the close
            ' surface, a close surface is set and point 13 exists. Either a ditch segment must
            ' also have met the ground, or BMode must be 1. And binds tighter than Or, so the
            ' middle test reads: not 4, or 4 with BMode 1.
            If (bUseCloseSurface.Equals(False) And (Not (iDsgnPtToFix = 4) Or iDsgnPtToFix = 4 And nDM = 1)) AndAlso (iDNMax > 12 And CloseSurfaceID <> ObjectId.Null) Then

                Try
                    'Start from the last design point
                    tmSearchPoint.Offset = dOS0(If(iDsgnPtToFix = 3, 10, If(iDsgnPtToFix = 2, 9, If(iDsgnPtToFix = 1, 8, 12)))) + tmPoint.Offset
                    ' Starts from the last design point: 10, 9 or 8 for a ditch daylight at 3, 2
                    ' or 1, and otherwise point 12.
                    tmSearchPoint.Elevation = dOD0(If(iDsgnPtToFix = 3, 10, If(iDsgnPtToFix = 2, 9, If(iDsgnPtToFix = 1, 8, 12)))) + tmPoint.Elevation

                    'Calculate the close point on the close surface
                    IntersectionPoint = corridorState.IntersectSurface(CloseSurfaceID, SubgradeAlignmentID, tmSearchPoint, Not (nSW = 1), dCloseSlope)

                    If Not IntersectionPoint Is Nothing Then
                        ' A hit within 0.0001 of the start counts as no extension, leaving bSR1
                        ' False, so point 13 is later put on point 12.
                        If BCCommon.DistanceBetween(tmSearchPoint.Offset, tmSearchPoint.Elevation, IntersectionPoint.Offset, IntersectionPoint.Elevation) > 0.0001 Then
                            dOS13 = IntersectionPoint.Offset - tmPoint.Offset
                            dOD13 = IntersectionPoint.Elevation - tmPoint.Elevation
                            bSR1 = True
                        End If
                    End If
                Catch
                End Try

            End If

        End If

        ' Points 8 to 12 are added hidden; the link sections below unhide only the points they
        ' join or label.
        iLastSideslopePoint = 8

        For i As Integer = 8 To 12
            Points(i) = Points2.Add(dOS0(i), dOD0(i), "")
            Points(i).IsHidden = True
        Next

        ' bSR1 can only be True when iDNMax exceeds 12, since both places that set it require
        ' that, so every later use of Points(13) under bSR1 stays within the array.
        If iDNMax > 12 Then

            ' Mode 1 always draws the close extension from the preview dOS13/dOD13. Other modes
            ' draw it only after a close-surface hit; otherwise point 13 is placed on point 12.
            If corridorState.Mode = CType(1, CorridorMode) Then
                bSR1 = True
            End If

            If bSR1.Equals(False) Then
                dOS13 = dOS0(12)
                dOD13 = dOD0(12)
            End If

            'Build close extension to close slope target
            Points(13) = Points2.Add(dOS13, dOD13, "")
            Points(13).IsHidden = True

        End If

        ' Link 10 joins the last base point to point 8 for every ditch type from 1 to 6. When
        ' point 8 is the ground point it carries the PTS/PTC/PTO labels. Otherwise it is labelled
        ' as a ditch point, with types 1 and 4 using the PD2 code under the PD1 switch.
        If nDT.Equals(1) Or nDT.Equals(2) Or nDT.Equals(3) Or nDT.Equals(4) Or nDT.Equals(5) Or nDT.Equals(6) Then

            If iDsgnPtToFix = 1 Then
                Points(8).IsHidden = False
                If bSR1 Then
                    Points(13).IsHidden = False
                    If bDisplayPTS Then
                        Points(8).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
                    End If
                    If bDisplayPTC Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                Else
                    If bDisplayPTC Then
                        Points(8).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(8).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                End If
            Else
                Points(8).IsHidden = False
                If nDT.Equals(1) Or nDT.Equals(4) Then
                    'Ditch bottom and point 2 are coincident 
                    If bDisplayPD1 Then
                        Points(8).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD2))
                    End If
                Else
                    'Ditch bottom and point 2 are different 
                    If bDisplayPD1 Then
                        Points(8).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD1))
                    End If
                End If
            End If
            ' bTwoPoints is reused for every link; each Add uses the two points set just before
            ' it.
            bTwoPoints(0) = Points(iLastBasePoint)
            bTwoPoints(1) = Points(8)
            Links(10) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
            Links(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))

            ' A ground hit at point 8 tags link 10 as Cut unless BMode is 2. Later link sections
            ' all require a higher iDsgnPtToFix, so the section ends here, with close link 15 to
            ' point 13 when bSR1 is set.
            If iDsgnPtToFix.Equals(1) AndAlso Not nDM.Equals(2) Then
                Links(10).Codes.Add("Cut")

                'Assign outer boundaries and close links to the surface
                If bSR1 Then
                    bTwoPoints(0) = Points(8)
                    bTwoPoints(1) = Points(13)
                    Links(15) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(If(nSW = 1, "StripCloseLeft", "StripCloseRight"))
                End If
            Else
                Links(10).Codes.Add("DitchIn")
            End If

            iLastSideslopePoint = 8
        End If

        ' The inside-slope link 11 from point 8 to point 9 exists for two- and three-point ditches
        ' unless the ground was met at point 8. A ground hit at point 9 turns it into the Cut
        ' link, followed by the close link.
        If (nDT = 2 Or nDT = 3 Or nDT = 5 Or nDT = 6) And (iDsgnPtToFix >= 2) Then

            If iDsgnPtToFix = 2 Then
                Points(9).IsHidden = False
                If bSR1 Then
                    Points(13).IsHidden = False
                    If bDisplayPTS Then
                        Points(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
                    End If
                    If bDisplayPTC Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                Else
                    If bDisplayPTC Then
                        Points(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                End If
            Else
                Points(9).IsHidden = False
                If bDisplayPD2 Then
                    Points(9).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD2))
                End If
            End If
            bTwoPoints(0) = Points(8)
            bTwoPoints(1) = Points(9)
            Links(11) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
            Links(11).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))

            If iDsgnPtToFix.Equals(2) AndAlso Not nDM.Equals(2) Then
                Links(11).Codes.Add("Cut")

                'Assign outer boundaries and close links to the surface
                If bSR1 Then
                    bTwoPoints(0) = Points(9)
                    bTwoPoints(1) = Points(13)
                    Links(15) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(If(nSW = 1, "StripCloseLeft", "StripCloseRight"))
                End If

            Else
                Links(11).Codes.Add("Ditch")
            End If
            iLastSideslopePoint = 9
        End If

        bInvertedSlope = False

        ' Link 12 from point 9 to point 10 is added only for three-point ditches that reach past
        ' point 9, with iDsgnPtToFix 3 or more. Point 11 is shown with PBC when it falls inside
        ' point 10.
        If (nDT = 3 Or nDT = 6) And (iDsgnPtToFix >= 3) Then

            If bIntersectingPoints Then

                Points(11).IsHidden = False

                If bDisplayPBC Then
                    Points(11).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                End If

                If bInvertedSlope Then
                    bTwoPoints(0) = Points(iLastSideslopePoint)
                    bTwoPoints(1) = Points(11)
                    Links(13) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    Links(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    Links(13).Codes.Add("DitchOut")
                End If

            End If

            ' A ground hit at point 10 carries the top labels; a trimmed point 10, which coincides
            ' with point 11, also carries PBC.
            If iDsgnPtToFix = 3 Then
                Points(10).IsHidden = False
                If bSR1 Then
                    Points(13).IsHidden = False
                    If bDisplayPTS Then
                        Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
                    End If
                    If bTrimBasePoints And bDisplayPBC Then
                        Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                    End If
                    If bDisplayPTC Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                Else
                    If bDisplayPTC Then
                        Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bTrimBasePoints And bDisplayPBC Then
                        Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                    End If
                    If bDisplayPTO Then
                        Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                End If
            Else
                Points(10).IsHidden = False
                If bDisplayPD3 Then
                    Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPD3))
                End If
                If bTrimBasePoints And bDisplayPBC Then
                    Points(10).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                End If
            End If

            If bIntersectingPoints And bInvertedSlope Then
                bTwoPoints(0) = Points(11)
            Else
                bTwoPoints(0) = Points(9)
            End If

            bTwoPoints(1) = Points(10)
            Links(12) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
            Links(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))

            ' Unless BMode is 2, a ground hit at point 10 makes link 12 the Cut link and adds the
            ' close link to point 13 when bSR1 is set.
            If iDsgnPtToFix.Equals(3) AndAlso Not nDM.Equals(2) Then
                Links(12).Codes.Add("Cut")
                'Assign outer boundaries and close links to the surface
                If bSR1 Then
                    bTwoPoints(0) = Points(10)
                    bTwoPoints(1) = Points(13)
                    Links(15) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(If(nSW = 1, "StripCloseLeft", "StripCloseRight"))
                End If
            Else
                Links(12).Codes.Add("DitchOut")
            End If
            iLastSideslopePoint = 10
        End If

        'Implement zig-zag back to back slopes

        If (iDsgnPtToFix >= 4) And (nDM = 1) Then

            ' Applies only when the three-point check set neither flag: points 11 and 12 within
            ' 0.005 are merged as trimmed, and point 11 inside point 12 is flagged as
            ' intersecting.
            If Not bTrimBasePoints And Not bIntersectingPoints Then

                If Math.Abs(dOD0(12) - dOD0(11)) < 0.005 And Math.Abs(dOS0(12) - dOS0(11)) < 0.005 Then
                    dOS0(11) = dOS0(12)
                    dOD0(11) = dOD0(12)
                    bTrimBasePoints = True
                ElseIf (nSW = 1 And dOS0(11) > dOS0(12)) Or (nSW = 0 And dOS0(11) < dOS0(12)) Then
                    bIntersectingPoints = True
                ElseIf dOD0(11) > dOD0(12) Then
                    bSlopeInverted = True
                End If

                'If the base points meet, link the back side slope
                If bIntersectingPoints And Not bTrimBasePoints Then

                    ' Point 11 is shown, and labelled PBC when enabled, where it falls inside
                    ' point 12.
                    Points(11).IsHidden = False

                    If bDisplayPBC Then
                        Points(11).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                    End If

                    If bInvertedSlope Then
                        bTwoPoints(0) = Points(iLastSideslopePoint)
                        bTwoPoints(1) = Points(11)
                        Links(14) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                        Links(14).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                        If iDsgnPtToFix = 5 Or corridorState.Mode = CType(1, CorridorMode) Then
                            Links(14).Codes.Add("Cut")
                        Else
                            Links(14).Codes.Add("Cut")
                        End If
                        iLastSideslopePoint = 11
                    End If

                End If

                ' The back-slope link 13 from the last drawn ditch point to point 12 is added when
                ' a surface was hit from point 10 (iDsgnPtToFix 5), or in mode 1, where point 12
                ' is the preview point. It is tagged Cut.
                If iDsgnPtToFix = 5 Or corridorState.Mode = CType(1, CorridorMode) Then
                    Points(12).IsHidden = False
                    If bSR1 Then
                        Points(13).IsHidden = False
                        If bDisplayPTS Then
                            Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
                        End If
                        If bTrimBasePoints And bDisplayPBC Then
                            Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                        End If
                        If bDisplayPTC Then
                            Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                        End If
                        If bDisplayPTO Then
                            Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                        End If
                    Else
                        If bDisplayPTC Then
                            Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                        End If
                        If bTrimBasePoints And bDisplayPBC Then
                            Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPBC))
                        End If
                        If bDisplayPTO Then
                            Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                        End If
                    End If
                    ' Starting from iLastSideslopePoint joins the back slope to whichever ditch
                    ' point was drawn last.
                    bTwoPoints(0) = Points(iLastSideslopePoint)
                    bTwoPoints(1) = Points(12)
                    Links(13) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    Links(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    Links(13).Codes.Add("Cut")
                    If bSR1 Then
                        bTwoPoints(0) = Points(12)
                        bTwoPoints(1) = Points(13)
                        Links(15) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                        Links(15).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                        Links(15).Codes.Add(If(nSW = 1, "StripCloseLeft", "StripCloseRight"))
                    End If
                    iLastSideslopePoint = 12
                End If

            ElseIf iDsgnPtToFix = 5 Or corridorState.Mode = CType(1, CorridorMode) Then
                ' The same back-slope link is built when the three-point check already trimmed or
                ' flagged point 11, without PBC on point 12.
                Points(12).IsHidden = False
                If bSR1 Then
                    Points(13).IsHidden = False
                    If bDisplayPTS Then
                        Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTS))
                    End If
                    If bDisplayPTC Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                Else
                    If bDisplayPTC Then
                        Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTC))
                    End If
                    If bDisplayPTO Then
                        Points(12).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kPTO))
                    End If
                End If
                bTwoPoints(0) = Points(iLastSideslopePoint)
                bTwoPoints(1) = Points(12)
                Links(13) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                Links(13).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                Links(13).Codes.Add("Cut")
                If bSR1 Then
                    bTwoPoints(0) = Points(12)
                    bTwoPoints(1) = Points(13)
                    Links(15) = Links2.Add(bTwoPoints, BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kTop, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(BCCommon.GetBCLaneCodes(BCCommon.bcSurfaceType.kDatum, BCCommon.bcCodesType.kSurface))
                    Links(15).Codes.Add(If(nSW = 1, "StripCloseLeft", "StripCloseRight"))
                End If
                iLastSideslopePoint = 12
            End If

        End If

        'Move hidden points onto the next visible point
        For i As Integer = 8 To iLastSideslopePoint - 1

            ' Each hidden point up to the last drawn one is moved onto the next visible point
            ' after it, so hidden points sit on the drawn profile instead of at their computed
            ' positions.
            If Points(i).IsHidden Then
                For n As Integer = i + 1 To iLastSideslopePoint
                    If Points(n).IsHidden.Equals(False) Then
                        Points(i).Offset = Points(n).Offset
                        Points(i).Elevation = Points(n).Elevation
                        Exit For
                    End If
                Next
            End If

        Next

        ' Hidden points beyond the last drawn one, including point 13 when it was not shown,
        ' collapse onto that point: a two-point ditch ending at point 9 puts points 10, 11 and 12
        ' on point 9.
        For i As Integer = iLastSideslopePoint + 1 To iDNMax

            If Points(i).IsHidden Then

                Points(i).Offset = Points(iLastSideslopePoint).Offset
                Points(i).Elevation = Points(iLastSideslopePoint).Elevation

            End If

        Next

        ' Measures the depth of point 8 below point 7. The 0.299999 threshold keeps a depth equal
        ' to 0.3 up to rounding from raising the message, while a depth of 0.25 reports "depth =
        ' 0.250".
        If dOD0(7) - dOD0(8) < 0.299999 Then
            Utilities.RecordInfo(corridorState, CorridorError.NoError, "Ditch depth below subgrade shoulder may be insufficient, depth = " & (dOD0(7) - dOD0(8)).ToString("0.000") & _
               ", standards requirement = 0.3m", SASName)
        End If

        ' Reads the AutoCAD USERS1 system variable; when it contains TOP in any letter case,
        ' BCCommon.MakeTopDatumLinksUnique runs over all links of this corridor state.
        sSurfaceType = CStr(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("USERS1"))

        If sSurfaceType.ToUpper.Contains("TOP") Then Call BCCommon.MakeTopDatumLinksUnique(Links2)

        'Reload root collections again
        oParamsLong.Add("Side", CInt(nSW))
        ' The final write-back stores ForeSlope, DitchDepth and IDW as they stand after any
        ' re-derivation from targets, along with the other working values.
        oParamsDouble.Add("Gran12S", dGran12S)
        oParamsDouble.Add("Gran3S", dGran3S)
        oParamsDouble.Add("ForeSlope", dFS)
        oParamsDouble.Add("DitchDepth", dDD1)
        oParamsLong.Add("DitchType", CInt(nDT))
        oParamsLong.Add("DitchTarget", CInt(nDTarget))
        oParamsDouble.Add("IDW", dDitchWidth)
        oParamsDouble.Add("ODW", dDitchWidth2)
        oParamsDouble.Add("IDS", dDitchSlope)
        oParamsDouble.Add("ODS", dDitchSlope2)
        oParamsDouble.Add("DefaultSlope", dDefaultSlopeDef)
        oParamsDouble.Add("Gran1Depth", dGran1Depth)
        oParamsDouble.Add("Gran2Depth", dGran2Depth)
        oParamsDouble.Add("Gran3Depth", dGran3Depth)
        oParamsLong.Add("UseSuperelevation", CInt(nUseSuperelevation))
        oParamsLong.Add("SlopeDirection", CInt(nSD))
        oParamsDouble.Add("SubgradeDefaultSlope", dSubgradeDefaultSlope)
        oParamsLong.Add("SubgradeSuperelevation", CInt(nSubgradeSuperelevation))
        oParamsLong.Add("SubgradeUseSuperelevation", CInt(nSubgradeUseSuperelevation))
    End Sub

End Class
