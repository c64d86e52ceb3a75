' Builds a corridor subassembly of up to three chain points that run from the attachment origin to
' a start point and then to an end point, placed on a target surface. The SATemplate hooks
' register three targets, the inputs and three outputs. DrawImplement reads the inputs through
' GetParameter with fallbacks and works out each point as an offset and elevation relative to the
' origin. The start point comes from an offset target, a marked point, a width or a slope
' intersection, and the end point is found the same way or by bench slope. DrawImplement then
' writes the outputs and adds the points, links and codes. In Preview mode it draws a fixed sketch
' instead of querying the surface, and GetMarkedPoint and TryAddLinkCode are helpers it calls.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices

Public Class BCFollowSurface
    Inherits SATemplate

    ' NOTE: Names must be less than or equal to 15 characters long
    Private Const SASName As String = "BCFollowSurface"

    ''' <summary>
    ''' DrawImplement treats only 1 as left (it flips lMult to -1); any other value draws to the
    ''' right.
    ''' </summary>
    Private Const SideDefault As Integer = 0 'RIGHT
    ''' <summary>
    ''' DrawImplement reads LinkToType 1 as WidthTo being an absolute alignment offset, 2 as WidthTo
    ''' measured from the origin, and 3 as a slope intersection with the surface. Any other value
    ''' leaves the start point at the origin unless an offset target or marked point overrides it.
    ''' </summary>
    Private Const ToSurfaceDefault As Integer = 0 'False
    Private Const Width1Default As Double = 0.0
    Private Const SlopeDefault As Double = 0.25
    ''' <summary>
    ''' In DrawImplement, 1, 4 and 6 take WidthAlong as an absolute offset; other values add it to
    ''' the start point. 6 and 7 set the end elevation by BenchSlope, and 4 and 5 walk the surface
    ''' between start and end to add intermediate points.
    ''' </summary>
    Private Const AlongSurfaceDefault As Integer = 4 'USE LAST SLOPE
    Private Const Width2Default As Double = 1.0
    Private Const BenchSlopeDefault As Double = 0.02
    ''' <summary>
    ''' 0 draws both links, 1 draws only the start-to-end link and 2 draws only the origin-to-start
    ''' link.
    ''' </summary>
    Private Const OmitLinksDefault As Integer = 0 'INCLUDE BOTH 
    Private Const PointCodesDefault As String = "None"
    Private Const LinkCodesDefault As String = "Top,Datum"
    Private Const MarkedPointDefault As String = "None"


    ''' <summary>
    ''' DrawImplement reassigns these from the corridor state on every call, before it adds any
    ''' point or link.
    ''' </summary>
    Private oCorridorPoints As PointCollection
    Private oCorridorLinks As LinkCollection
    Private oCorridorShapes As ShapeCollection

    Private oCorridorAddedPoints(26) As Point
    Private oCorridorAddedLinks(26) As Link

    '---------------------------------------------------------------------------
    ' Required by SATemplate
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        ' The base class registers its own names first; the three targets below are then read by
        ' these exact names in DrawImplement.
        MyBase.GetLogicalNamesImplement(corridorState)
        Dim oNewParamLong As Autodesk.Civil.Runtime.ParamLong
        With corridorState.ParamsLong
            ' The surface supplies every elevation lookup, and a resolved offset target replaces
            ' WidthTo (Starting Offset) or WidthAlong (Ending Offset).
            oNewParamLong = .Add("Target Surface", 1)
            oNewParamLong.DisplayName = "Target Surface"

            oNewParamLong = .Add("Starting Offset", 4)
            oNewParamLong.DisplayName = "Starting Offset"

            oNewParamLong = .Add("Ending Offset", 4)
            oNewParamLong.DisplayName = "Ending Offset"
        End With
    End Sub

    '---------------------------------------------------------------------------
    ' Required by SATemplate
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        Dim oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsLong As Autodesk.Civil.Runtime.ParamLongCollection = corridorState.ParamsLong
        Dim oParamsString As Autodesk.Civil.Runtime.ParamStringCollection = corridorState.ParamsString
        ' These names must match the GetParameter calls in DrawImplement; a value missing there
        ' falls back to the same default constant.
        oParamsLong.Add("Side", SideDefault)
        oParamsLong.Add("LinkToType", ToSurfaceDefault)
        oParamsDouble.Add("WidthTo", Width1Default)
        oParamsDouble.Add("Slope", SlopeDefault)
        oParamsLong.Add("AlongSurfaceType", AlongSurfaceDefault)
        oParamsDouble.Add("WidthAlong", Width2Default)
        oParamsDouble.Add("BenchSlope", BenchSlopeDefault)
        ' DrawImplement reads the marked point names only when the subassembly version is above
        ' 1.01.
        oParamsString.Add("MPNameA", "None")
        oParamsString.Add("MPNameB", "None")
        oParamsLong.Add("OmitLinks", OmitLinksDefault)
        oParamsString.Add("PointCodes", PointCodesDefault)
        oParamsString.Add("LinkCodes", LinkCodesDefault)
    End Sub

    '---------------------------------------------------------------------------
    ' Required by SATemplate
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        Dim oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection = corridorState.ParamsDouble
        ' Registered with placeholder values of 0; DrawImplement later calls the same helper with
        ' the same names to publish the computed end offset, end elevation and slope.
        ParamUpdate_Double(oParamsDouble, "End Offset", 0, 100)
        ParamUpdate_Double(oParamsDouble, "End Elevation", 0, 101)
        ParamUpdate_Double(oParamsDouble, "Slope", 0, 102)
    End Sub

    '---------------------------------------------------------------------------
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        Dim oParam As Autodesk.Civil.Runtime.ParamDouble = Nothing
        ' Strips spaces and prefixes "o", so "End Offset" becomes "oEndOffset" and "Slope" becomes
        ' "oSlope". The output therefore does not collide with the input named "Slope".
        Dim sInternalName As String = "o" & Name.Replace(" ", "")

        oParam = oParamsDouble.Add(sInternalName, Value)
        If oParam IsNot Nothing Then
            oParam.DisplayName = Name
            oParam.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
            ' Crossfall is tested before Slope, so a name containing both gets CROSSFALL. Of the
            ' three outputs here, only "Slope" gets SLOPE and the other two get NONE.
            If Name.Contains("Crossfall") Then
                oParam.TypeInfo = Autodesk.Civil.Runtime.TypeInfoDouble.CROSSFALL
            ElseIf Name.Contains("Slope") Then
                oParam.TypeInfo = Autodesk.Civil.Runtime.TypeInfoDouble.SLOPE
            Else
                oParam.TypeInfo = Autodesk.Civil.Runtime.TypeInfoDouble.NONE
            End If
            oParam.DisplayOrder = DisplayOrder
        End If
    End Sub

    ''' <summary>
    ''' Looks up the value by late binding on Object. Any exception, such as a missing name, returns
    ''' vDefault, so callers always get a value.
    ''' </summary>
    Private Function GetParameter(oParams As Object, sParamID As String, vDefault As Object) As Object
        ' Returns the parameter value, or the default if it can't be found
        Dim oOutputParams As Object

        oOutputParams = vDefault
        Try
            oOutputParams = oParams.Value(sParamID)
        Catch
            oOutputParams = vDefault
        End Try

        Return oOutputParams
    End Function

    '---------------------------------------------------------------------------
    ' Required by Subassembly
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        ' The working database's transaction manager is passed to GetMarkedPoint and the Utilities
        ' surface and alignment routines so they can open objects for reading.
        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = _
            Autodesk.AutoCAD.DatabaseServices.HostApplicationServices. _
            WorkingDatabase.TransactionManager
        Dim oParamsElevationTarget As Autodesk.Civil.Runtime.ParamElevationTargetCollection
        Dim oParamsOffsetTarget As Autodesk.Civil.Runtime.ParamOffsetTargetCollection
        Dim oParamsSurface As Autodesk.Civil.Runtime.ParamSurfaceCollection
        Dim oParamsLong As Autodesk.Civil.Runtime.ParamLongCollection
        Dim oParamsDouble As Autodesk.Civil.Runtime.ParamDoubleCollection
        Dim oParamsPoint As Autodesk.Civil.Runtime.ParamPointCollection
        Dim oParamsString As Autodesk.Civil.Runtime.ParamStringCollection

        oParamsElevationTarget = corridorState.ParamsElevationTarget
        oParamsOffsetTarget = corridorState.ParamsOffsetTarget
        oParamsSurface = corridorState.ParamsSurface
        oParamsLong = corridorState.ParamsLong
        oParamsDouble = corridorState.ParamsDouble
        oParamsString = corridorState.ParamsString

        Dim lSide As Long = GetParameter(oParamsLong, "Side", SideDefault)
        Dim lLinkToType As Long = GetParameter(oParamsLong, "LinkToType", ToSurfaceDefault)
        Dim dWidth1 As Double = GetParameter(oParamsDouble, "WidthTo", Width1Default)
        Dim dSlope As Double = GetParameter(oParamsDouble, "Slope", SlopeDefault)
        Dim lAlongSurfaceType As Long = GetParameter(oParamsLong, "AlongSurfaceType", AlongSurfaceDefault)
        Dim dWidth2 As Double = GetParameter(oParamsDouble, "WidthAlong", Width2Default)
        Dim dBenchSlope As Double = GetParameter(oParamsDouble, "BenchSlope", BenchSlopeDefault)

        Dim lOmitLinks As Long = GetParameter(oParamsLong, "OmitLinks", OmitLinksDefault)
        Dim sPointCodes As String = GetParameter(oParamsString, "PointCodes", PointCodesDefault)
        Dim sLinkCodes As String = GetParameter(oParamsString, "LinkCodes", LinkCodesDefault)

        ' Val reads the leading number of the version string, so "1.02" enables the marked point
        ' inputs while "1.01" forces "None". GetMarkedPoint then returns at once.
        Dim sVersion As String = Utilities.GetVersion(corridorState)
        Dim sMPNameA As String
        Dim sMPNameB As String
        If Val(sVersion) > 1.01 Then
            sMPNameA = GetParameter(oParamsString, "MPNameA", "None")
            sMPNameB = GetParameter(oParamsString, "MPNameB", "None")
        Else
            sMPNameA = "None"
            sMPNameB = "None"
        End If

        ' Codes are positional after splitting on commas: point code 0 goes to the origin, 1 to
        ' the start point and 2 to the end point. Every link code goes on every link; the default
        ' "Top,Datum" yields two link codes.
        Dim vaPointCodes As Object = Split(sPointCodes, ",")
        Dim vaLinkCodes As Object = Split(sLinkCodes, ",")

        ' GetMarkedPoint compares these against "NONE", so " none " and "None" both count as no
        ' marked point.
        sMPNameA = sMPNameA.Trim.ToUpper
        sMPNameB = sMPNameB.Trim.ToUpper

        ' lMult mirrors horizontal distances that are measured from the origin or start point.
        ' Absolute offsets from targets, marked points or widths in modes 1, 4 and 6 are not
        ' multiplied.
        Dim lMult As Double = 1
        If lSide = 1 Then
            lMult = -1 'left
        End If

        ' On first call of sub set station and offset
        Dim oCorridorStationOffset As Autodesk.Civil.DatabaseServices.PointInMem = New Autodesk.Civil.DatabaseServices.PointInMem

        Dim oAlignmentId As ObjectId
        Dim oCorridorChainPt(2) As Point 'XY
        Dim oCorridorLinkPts(1) As Point 'XY

        Dim oCorridorLinkDisplays(1) As Link

        ' Index 0 is the origin, 1 the start point and 2 the end point, all stored as offset and
        ' elevation differences from the origin. After the surface walk, the build step also draws
        ' any entries from index 4 up to the next-to-last.
        Dim ddX(2) As Double 'XX
        Dim ddY(2) As Double

        '     Define alignment and set corridor offset
        Utilities.GetAlignmentAndOrigin(corridorState, _
                                    oAlignmentId, oCorridorStationOffset)

        '     Set Collections for Points/Links/Shapes
        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links

        Dim oCorridorChainPt1 As Point
        Dim oCorridorChainPt2 As Point

        'set links as invisible by default
        oCorridorLinkDisplays(0) = Nothing
        oCorridorLinkDisplays(1) = Nothing

        Dim lIndex As Integer
        Dim bMPSet1 As Boolean
        Dim bMPSet2 As Boolean
        ' The preview places the start point 1.5 units along the slope and the end point 1.5 units
        ' further out horizontally. With Slope 0.25, Atan gives about 0.245 rad, so the start is
        ' at about (1.455 times lMult, 0.364).
        If corridorState.Mode = Autodesk.Civil.Runtime.CorridorMode.Preview Then
            ddX(0) = 0
            ddY(0) = 0

            If lLinkToType = 0 Then
                ddX(1) = ddX(0)
                ddY(1) = ddY(0)
            Else
                ddX(1) = (ddX(0) + 1.5 * Math.Cos(Math.Atan(dSlope))) * lMult
                ddY(1) = ddY(0) + 1.5 * Math.Sin(Math.Atan(dSlope))
            End If

            If lAlongSurfaceType = 0 Then
                ddX(2) = ddX(1)
                ddY(2) = ddY(1)
            ElseIf (lAlongSurfaceType = 5 Or lAlongSurfaceType = 2) And dWidth2 = 0 Then
                ddX(2) = ddX(1)
                ddY(2) = ddY(1)
            Else
                ddX(2) = ddX(1) + 1.5 * lMult
                ddY(2) = ddY(1)
            End If

            ' The flags decide which segments exist. Point 0 is hidden without a first segment,
            ' point 1 only when neither segment exists, and point 2 when only the first exists
            ' because it then sits on point 1. If both flags are false, only point 2 shows, at the
            ' origin.
            bMPSet1 = ddX(1) <> ddX(0) Or ddY(1) <> ddX(0)
            bMPSet2 = ddX(2) <> ddX(1) Or ddY(2) <> ddY(1)


            oCorridorChainPt(0) = _
             oCorridorPoints.Add(ddX(0), ddY(0), "")
            oCorridorChainPt(0).IsHidden = _
             (bMPSet1).Equals(False)

            oCorridorChainPt(1) = _
             oCorridorPoints.Add(ddX(1), ddY(1), "")
            oCorridorChainPt(1).IsHidden = _
             ((bMPSet1).Equals(False)) And ((bMPSet2).Equals(False))

            oCorridorChainPt(2) = _
             oCorridorPoints.Add(ddX(2), ddY(2), "")
            oCorridorChainPt(2).IsHidden = _
             ((bMPSet1).Equals(True)) And ((bMPSet2).Equals(False))


            ' A missing code entry, "None" or a hidden point all result in no code. The default
            ' "None" therefore codes no points, while "A,B" codes only the origin and the start
            ' point.
            For lIndex = 0 To 2
                Dim sCode As String
                If UBound(vaPointCodes) >= lIndex Then
                    sCode = Trim(vaPointCodes(lIndex))
                Else
                    sCode = "NONE"
                End If


                If sCode.ToUpper = "NONE" Or _
                    (oCorridorChainPt(lIndex).IsHidden) Then
                    sCode = ""
                End If

                If sCode.Length > 0 Then
                    oCorridorChainPt(lIndex).Codes.Add(sCode)
                End If
            Next lIndex

            ' Drawn only when the first segment has length and OmitLinks is 0 or 2.
            If ((bMPSet1) AndAlso ((lOmitLinks).Equals(0) Or (lOmitLinks).Equals(2))) Then
                oCorridorChainPt1 = oCorridorChainPt(0)
                oCorridorChainPt2 = oCorridorChainPt(1)

                oCorridorLinkPts(0) = oCorridorChainPt1
                oCorridorLinkPts(1) = oCorridorChainPt2

                oCorridorLinkDisplays(0) = _
                 oCorridorLinks.Add(oCorridorLinkPts, "", Autodesk.Civil.DatabaseServices.CorridorLinkDisplay.Lines2d)


                ' If the first link code is "None", all link codes are skipped. Otherwise each
                ' entry goes through TryAddLinkCode, which drops empty entries and duplicates.
                If Not (Trim(UCase(vaLinkCodes(0))) = "NONE") Then
                    For lIndex = LBound(vaLinkCodes) To UBound(vaLinkCodes)
                        TryAddLinkCode(oCorridorLinkDisplays(0), Trim(vaLinkCodes(lIndex)))
                    Next lIndex
                End If
            End If

            If bMPSet2 Then
                If ((lOmitLinks).Equals(0) Or (lOmitLinks).Equals(1)) Then
                    oCorridorChainPt1 = oCorridorChainPt(1)
                    oCorridorChainPt2 = oCorridorChainPt(2)

                    oCorridorLinkPts(0) = oCorridorChainPt1
                    oCorridorLinkPts(1) = oCorridorChainPt2

                    oCorridorLinkDisplays(1) = _
                     oCorridorLinks.Add(oCorridorLinkPts, "", Autodesk.Civil.DatabaseServices.CorridorLinkDisplay.Lines2d)

                    If Not (Trim(UCase(vaLinkCodes(0))) = "NONE") Then
                        For lIndex = LBound(vaLinkCodes) To UBound(vaLinkCodes)
                            TryAddLinkCode(oCorridorLinkDisplays(1), Trim(vaLinkCodes(lIndex)))
                        Next lIndex
                    End If
                End If
                Exit Sub
            End If
        Else
            Dim oTargetSurfaceId As ObjectId
            Dim dZOut As Double
            Dim dxout As Double
            Dim dOffset As Double
            Dim dOffsetOut As Double
            Dim dOverallHeight As Double
            Dim bMP1Offset As Boolean
            Dim bMP2Offset As Boolean


            ' Without a target surface, a warning is recorded and nothing is drawn for this
            ' station.
            Try
                oTargetSurfaceId = oParamsSurface.Value("Target Surface")
            Catch
                Utilities.RecordWarning(corridorState, _
                                        Autodesk.Civil.Runtime.CorridorError.SurfaceCantBeFound, _
                                        "Target Surface", _
                                        SASName)
                Exit Sub
            End Try

            ' These become True only when an offset target resolves. They then take priority over
            ' marked points and the width rules.
            bMP1Offset = False
            bMP2Offset = False

            ddX(0) = 0
            ddY(0) = 0

            'Get the marked points, if any were given
            oParamsPoint = corridorState.ParamsPoint
            Dim bMP1Found As Boolean
            Dim bMP2Found As Boolean
            Dim dzMPA As Double
            Dim dzMPB As Double
            Dim dOffsetMPA As Double
            Dim dOffsetMPB As Double


            ' GetMarkedPoint returns False only when a name was given but could not be resolved.
            ' That stops the whole draw rather than silently ignoring the point.
            If Not GetMarkedPoint(sMPNameA, oParamsPoint, tm, corridorState, oAlignmentId, bMP1Found, dOffsetMPA, dzMPA) Then
                Exit Sub
            End If

            If Not GetMarkedPoint(sMPNameB, oParamsPoint, tm, corridorState, oAlignmentId, bMP2Found, dOffsetMPB, dzMPB) Then
                Exit Sub
            End If

            'GALDALIA Start point is a Specific Offset
            Dim oOffsetTarget As Autodesk.Civil.DatabaseServices.WidthOffsetTarget

            ' Value throws when no Starting Offset target is assigned, and the Catch keeps
            ' WidthTo. A target that is assigned but cannot be computed records a warning and ends
            ' the draw.
            Try
                oOffsetTarget = Nothing
                oOffsetTarget = oParamsOffsetTarget.Value("Starting Offset")

                If (Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, _
                                                   oCorridorStationOffset.Station, _
                                                   oOffsetTarget, _
                                                   Utilities.GetSide(lSide), _
                                                   dOffset, dOverallHeight, dOffsetOut) = True) Then
                    ' The target's offset replaces WidthTo and is then used as an absolute
                    ' alignment offset.
                    dWidth1 = dOffset
                    bMP1Offset = True
                Else
                    Utilities.RecordWarning(corridorState, _
                                             Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                             "Unable to calculate offset of Starting Offset point", _
                                             SASName)
                    Exit Sub
                End If

            Catch
                dOffset = dWidth1
            End Try

            ' The start offset is chosen by priority: the offset target first, then marked point
            ' A, then LinkToType.
            If bMP1Offset = True Then
                dOffset = dWidth1

                'Marked point
            ElseIf bMP1Found Then
                dOffset = dOffsetMPA
            ElseIf lLinkToType = 1 Then 'Width Target
                dOffset = dWidth1
            ElseIf lLinkToType = 2 Then 'Surface Target - Elevation
                ' Measured from the origin offset: with the origin at 5, WidthTo 3 and the left
                ' side, this gives 5 - 3 = 2.
                dOffset = (oCorridorStationOffset.Offset + (lMult * dWidth1))

            ElseIf lLinkToType = 3 Then 'Surface Target - Slope
                Dim oNewPoint As New Autodesk.Civil.DatabaseServices.PointInMem
                Dim oRtnPoint As Autodesk.Civil.DatabaseServices.IPoint

                ' The intersection search starts at the origin and runs at dSlope toward the right
                ' unless Side is 1. The hit is stored relative to the origin, and type 3 skips the
                ' later elevation lookup.
                oNewPoint.Offset = ddX(0) + oCorridorStationOffset.Offset
                oNewPoint.Elevation = ddY(0) + oCorridorStationOffset.Elevation
                oNewPoint.Station = oCorridorStationOffset.Station

                Try
                    oRtnPoint = corridorState.IntersectSurface(oTargetSurfaceId, _
                                                               oAlignmentId, _
                                                               oNewPoint, Not (lSide = 1), _
                                                               dSlope)
                    If oRtnPoint IsNot Nothing Then
                        ddX(1) = oRtnPoint.Offset - oCorridorStationOffset.Offset
                        ddY(1) = oRtnPoint.Elevation - oCorridorStationOffset.Elevation
                    Else
                        Utilities.RecordWarning(corridorState, _
                                                 Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                                 "Unable to calculate slope to target surface point", _
                                                 SASName)
                        Exit Sub
                    End If
                Catch
                    Utilities.RecordWarning(corridorState, _
                                           Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                           "Unable to calculate slope to target surface point", _
                                           SASName)
                    Exit Sub
                End Try
            Else

                'MP 2 is start of widthfrom surface
                ddX(1) = 0
                ' With no target, no marked point and no width type, the start stays at the
                ' origin, so the first segment has zero length and its link is not drawn.
                ddY(1) = 0
            End If


            'Get elevation of chainage point 1 (2+4 or 1+3)
            If lLinkToType = 1 Or lLinkToType = 2 Or bMP1Offset Or bMP1Found Then
                ' A marked point keeps its own elevation, and any other start takes the surface
                ' elevation at dOffset. For example, with dOffset 8, the origin at 5 and elevation
                ' 100, and surface Z 98.5, the start point is (3, -1.5).
                If bMP1Found And Not bMP1Offset Then
                    ddX(1) = dOffset - oCorridorStationOffset.Offset
                    ddY(1) = dzMPA - oCorridorStationOffset.Elevation
                ElseIf Utilities.CalcElevationOnSurface(tm, _
                                                    oTargetSurfaceId, _
                                                    oAlignmentId, _
                                                    oCorridorStationOffset.Station, _
                                                    dOffset, _
                                                    dZOut) Then
                    ddX(1) = dOffset - oCorridorStationOffset.Offset
                    ddY(1) = dZOut - oCorridorStationOffset.Elevation
                Else
                    Utilities.RecordWarning(corridorState, _
                                            Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                            "Unable to calculate elevation of Starting Offset point", _
                                            SASName)
                    Exit Sub
                End If
            End If

            'GALDALIA End point is a Specific Offset
            Dim oOffsetTarget2 As Autodesk.Civil.DatabaseServices.WidthOffsetTarget
            ' Cleared only when a zero width collapses the end point onto the start point, which
            ' skips every end elevation lookup.
            Dim bDropLine = True

            ' Mirrors the Starting Offset handling: no assigned target keeps WidthAlong, and a
            ' target that fails to compute ends the draw with a warning.
            Try
                oOffsetTarget2 = Nothing
                oOffsetTarget2 = oParamsOffsetTarget.Value("Ending Offset")

                If (Utilities.CalcAlignmentOffsetToThisAlignment(oAlignmentId, _
                                                   oCorridorStationOffset.Station, _
                                                   oOffsetTarget2, _
                                                   Utilities.GetSide(lSide), _
                                                   dOffset, dOverallHeight, dOffsetOut) = True) Then
                    dWidth2 = dOffset
                    bMP2Offset = True
                Else
                    Utilities.RecordWarning(corridorState, _
                                             Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                             "Unable to calculate offset of Ending Offset point", _
                                             SASName)
                    Exit Sub
                End If

            Catch
                dOffset = dWidth2
            End Try

            ' The end offset is chosen by priority: the Ending Offset target, then marked point B,
            ' then AlongSurfaceType.
            If bMP2Offset = True Then
                dOffset = dWidth2
                'Marked point
            ElseIf bMP2Found Then
                dOffset = dOffsetMPB
            ElseIf (lAlongSurfaceType = 4 Or lAlongSurfaceType = 1 Or lAlongSurfaceType = 6) Then  'USE SLOPE OF LAST; USE FIXED SLOPE; USE BENCH SLOPE
                ' For these types, WidthAlong is an absolute alignment offset and is not added to
                ' the start point.
                dOffset = dWidth2
            Else
                'MP 3
                'Test for 0 width and set it
                If dWidth2 = 0 Then
                    ' A zero width makes the end point coincide with the start point, so bMPSet2
                    ' later comes out False and the second link is not drawn.
                    ddX(2) = ddX(1)
                    ddY(2) = ddY(1)
                    bDropLine = False
                Else
                    ' Measured from the start point: with the origin offset at 5, the start at
                    ' ddX(1) = 2, WidthAlong 1.5 and the right side, this gives 8.5.
                    dOffset = ddX(1) + oCorridorStationOffset.Offset + (lMult * dWidth2)
                End If
            End If

            'Get elevation of chainage point 3 (4 or 3) if last MP3 is not found
            If bDropLine Then
                ' An end within 0.0001 horizontally of the start is snapped onto it, so a
                ' near-zero segment is never drawn or walked.
                If Math.Abs(dOffset - oCorridorStationOffset.Offset - ddX(1)) < 0.0001 Then
                    ddX(2) = ddX(1)
                    ddY(2) = ddY(1)
                ElseIf bMP2Found And Not bMP2Offset Then
                    ddX(2) = dOffset - oCorridorStationOffset.Offset
                    ddY(2) = dzMPB - oCorridorStationOffset.Elevation
                ElseIf (lAlongSurfaceType = 6 Or lAlongSurfaceType = 7) Then ' bench slope
                    ddX(2) = dOffset - oCorridorStationOffset.Offset
                    ' The rise is the horizontal distance times BenchSlope, taken as an absolute
                    ' value so it rises on either side. For example, a distance of 4 at 0.02
                    ' raises the end by 0.08.
                    ddY(2) = ddY(1) + (Math.Abs(ddX(2) - ddX(1)) * dBenchSlope)
                Else
                    ' If the surface has no elevation at dOffset, CalcLastPointOnSurface is given
                    ' the start and requested offsets and, on success, supplies the end offset and
                    ' elevation instead.
                    If Utilities.CalcElevationOnSurface(tm, _
                                                        oTargetSurfaceId, _
                                                        oAlignmentId, _
                                                        oCorridorStationOffset.Station, _
                                                        dOffset, _
                                                        dZOut) Then
                        ddX(2) = dOffset - oCorridorStationOffset.Offset
                        ddY(2) = dZOut - oCorridorStationOffset.Elevation
                    Else
                        'find the last MP by detecting the direction
                        If Utilities.CalcLastPointOnSurface(tm, _
                                                         oTargetSurfaceId, _
                                                         oAlignmentId, _
                                                         oCorridorStationOffset.Station, _
                                                         ddX(1) + oCorridorStationOffset.Offset, _
                                                         dOffset, _
                                                         dZOut, _
                                                         dxout) Then

                            ddX(2) = dxout - oCorridorStationOffset.Offset
                            ddY(2) = dZOut - oCorridorStationOffset.Elevation
                        Else

                            Utilities.RecordWarning(corridorState, _
                                                     Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                                     "Unable to calculate elevation of Ending Offset point", _
                                                     SASName)
                            Exit Sub

                        End If
                    End If
                End If
            End If

            'MP2 & MP3
            If ((ddX(2) <> ddX(1) Or ddY(2) <> ddY(1))) And _
                (lAlongSurfaceType = 4 Or lAlongSurfaceType = 5) Then
                'Get all points along surface to last point
                If Not Utilities.CalcPointsOnSurface(tm, oTargetSurfaceId, _
                                                        oAlignmentId, _
                                                        oCorridorStationOffset.Station, _
                                                        ddX(1), _
                                                        ddX(2), _
                                                        oCorridorStationOffset, _
                                                        ddX, _
                                                        ddY, _
                                                        0) Then
                    ' Reached when the surface walk for types 4 and 5 fails for a non-zero second
                    ' segment. No geometry is drawn in that case.
                    Utilities.RecordWarning(corridorState, _
                                        Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                        "Unable to calculate points along surface", _
                                        SASName)
                    Exit Sub
                End If
            End If

            Dim dSlopeOut As Double 'Return surface slope
            Try
                ' The run is absolute, so the sign shows rise or fall away from the start on
                ' either side. For example, from (1, 1.0) to (3, 0.5) the slope is -0.25, and a
                ' zero run giving NaN or a magnitude over 1000 is reported as 0.
                dSlopeOut = (ddY(2) - ddY(1)) / (Math.Abs(ddX(2) - ddX(1)))
                If Double.IsNaN(dSlopeOut) OrElse Math.Abs(dSlopeOut) > 1000 Then
                    dSlopeOut = 0
                End If
            Catch
                dSlopeOut = 0
            End Try


            oParamsDouble = corridorState.ParamsDouble
            ' These overwrite the outputs registered earlier under the same internal names, as
            ' values relative to the origin.
            ParamUpdate_Double(oParamsDouble, "End Offset", ddX(2), 100)
            ParamUpdate_Double(oParamsDouble, "End Elevation", ddY(2), 101)
            ParamUpdate_Double(oParamsDouble, "Slope", dSlopeOut, 102)

            '__________________________________________________________________________________________
            'BUILD POINTS AND LINKS

            bMPSet1 = ddX(1) <> ddX(0) Or ddY(1) <> ddX(0)
            bMPSet2 = ddX(2) <> ddX(1) Or ddY(2) <> ddY(1)

            ' Visibility and point codes follow the same rules as in the preview branch, now
            ' applied to the computed positions.
            oCorridorChainPt(0) = _
             oCorridorPoints.Add(ddX(0), ddY(0), "")
            oCorridorChainPt(0).IsHidden = _
             (bMPSet1).Equals(False)

            oCorridorChainPt(1) = _
             oCorridorPoints.Add(ddX(1), ddY(1), "")
            oCorridorChainPt(1).IsHidden = _
             ((bMPSet1).Equals(False)) And ((bMPSet2).Equals(False))

            oCorridorChainPt(2) = _
             oCorridorPoints.Add(ddX(2), ddY(2), "")
            oCorridorChainPt(2).IsHidden = _
             ((bMPSet1).Equals(True)) And ((bMPSet2).Equals(False))


            For lIndex = 0 To 2
                Dim sCode As String
                If UBound(vaPointCodes) >= lIndex Then
                    sCode = Trim(vaPointCodes(lIndex))
                Else
                    sCode = "NONE"
                End If


                If sCode.ToUpper = "NONE" Or _
                    (oCorridorChainPt(lIndex).IsHidden) Then
                    sCode = ""
                End If

                If sCode.Length > 0 Then
                    oCorridorChainPt(lIndex).Codes.Add(sCode)
                End If
            Next lIndex


            ' Unlike the preview, these links are added without a display argument.
            If ((bMPSet1 = True) AndAlso ((lOmitLinks).Equals(0) Or (lOmitLinks).Equals(2))) Then
                oCorridorChainPt1 = oCorridorChainPt(0)
                oCorridorChainPt2 = oCorridorChainPt(1)

                oCorridorLinkPts(0) = oCorridorChainPt1
                oCorridorLinkPts(1) = oCorridorChainPt2

                oCorridorLinkDisplays(0) = _
                 oCorridorLinks.Add(oCorridorLinkPts, "")

                If Not (Trim(UCase(vaLinkCodes(0))) = "NONE") Then
                    For lIndex = LBound(vaLinkCodes) To UBound(vaLinkCodes)
                        TryAddLinkCode(oCorridorLinkDisplays(0), Trim(vaLinkCodes(lIndex)))
                    Next lIndex
                End If
            End If

            If ((bMPSet2) AndAlso ((lOmitLinks).Equals(0) Or (lOmitLinks).Equals(1))) Then
                ' Entries from index 4 to the next-to-last are chained from the start point, each
                ' linked to the one before. The last one then replaces the start point so that the
                ' final link below ends at point 2.
                If ddX.GetUpperBound(0) > 2 Then
                    Dim oCorridorChainPtSegment(1) As Point
                    oCorridorChainPtSegment(0) = oCorridorChainPt(1)
                    For lIndex = 4 To ddX.GetUpperBound(0) - 1
                        oCorridorChainPtSegment(1) = oCorridorPoints.Add(ddX(lIndex), ddY(lIndex), "")
                        Dim oCorridorLinkSegmnent As Link
                        oCorridorLinkSegmnent = oCorridorLinks.Add(oCorridorChainPtSegment, "")

                        If Not (Trim(UCase(vaLinkCodes(0))) = "NONE") Then
                            For jIndex As Integer = LBound(vaLinkCodes) To UBound(vaLinkCodes)
                                TryAddLinkCode(oCorridorLinkSegmnent, Trim(vaLinkCodes(jIndex)))
                            Next
                        End If
                        oCorridorChainPtSegment(0) = oCorridorChainPtSegment(1)
                    Next lIndex
                    ' Only this local array changes, so the start point's visibility and code stay
                    ' as set above.
                    oCorridorChainPt(1) = oCorridorChainPtSegment(0)
                End If

                oCorridorChainPt1 = oCorridorChainPt(1)
                oCorridorChainPt2 = oCorridorChainPt(2)

                oCorridorLinkPts(0) = oCorridorChainPt1
                oCorridorLinkPts(1) = oCorridorChainPt2

                oCorridorLinkDisplays(1) = _
                 oCorridorLinks.Add(oCorridorLinkPts, "")

                If Not (Trim(UCase(vaLinkCodes(0))) = "NONE") Then
                    For lIndex = LBound(vaLinkCodes) To UBound(vaLinkCodes)
                        TryAddLinkCode(oCorridorLinkDisplays(1), Trim(vaLinkCodes(lIndex)))
                    Next lIndex
                End If
            End If


            ' When the USERS1 system variable contains "TOP" in any case, every link in the
            ' collection is passed to BCCommon.MakeTopDatumLinksUnique after both links are built.
            Dim sUsers1 As String = Application.GetSystemVariable("USERS1")
            If sUsers1.ToUpper.Contains("TOP") Then
                BCCommon.MakeTopDatumLinksUnique(oCorridorLinks)
            End If


            '__________________________________________________________________________________________
            '    Store input parameters so output parameters can be used as input on subsequent calls
            '__________________________________________________________________________________________
            'They are OK because were already validated so can add without checking.
            oParamsLong.Add("Side", CInt(lSide))
            ' WidthTo and WidthAlong are read back from the parameter collection and not from the
            ' locals, so widths replaced by offset targets are not stored.
            oParamsLong.Add("LinkToType", CInt(lLinkToType))
            oParamsDouble.Add("WidthTo", CDbl(GetParameter(oParamsDouble, "WidthTo", Width1Default)))
            oParamsLong.Add("AlongSurfaceType", CInt(lAlongSurfaceType))
            oParamsDouble.Add("WidthAlong", CDbl(GetParameter(oParamsDouble, "WidthAlong", Width2Default)))
            oParamsString.Add("PointCodes", sPointCodes)
            oParamsString.Add("LinkCodes", sLinkCodes)

        End If
    End Sub

    '_________________________________________________________________
    '  TryAddLinkCode Subroutine
    '_________________________________________________________________
    '
    Sub TryAddLinkCode(ByRef oLink As Link, ByRef sCode As String)

        ' Empty codes and codes already on the link are skipped, and any exception from Add is
        ' ignored, so a bad code never stops the draw.
        If Not String.IsNullOrEmpty(sCode) Then
            If oLink.Codes.Contains(sCode).Equals(False) Then
                Try
                    oLink.Codes.Add(sCode)
                Catch
                End Try
            End If
        End If

    End Sub

    '_________________________________________________________________
    '  GetMarkedPoint Function
    '_________________________________________________________________
    '
    Function GetMarkedPoint(ByRef MarkedPointName As String, ByRef oParamsPoints As Autodesk.Civil.Runtime.ParamPointCollection, ByRef tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager, ByRef corridorState As Autodesk.Civil.Runtime.CorridorState, ByRef oAlignmentId As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef FoundMP As Boolean, ByRef dOffsetOut As Double, ByRef dZOut As Double) As Boolean

        ' Returns True when no marked point is named or when one resolves; FoundMP tells which. It
        ' returns False when a name was given but the collection, the point or the offset could
        ' not be obtained.
        Dim bMP1ElevTarget As Boolean
        Dim oParamPoint As Autodesk.Civil.Runtime.ParamPoint
        FoundMP = False

        ' A name of "None" or a blank name returns True with FoundMP False, so the caller falls
        ' back to targets and widths.
        If MarkedPointName.Trim.ToUpper.Equals("None".Trim.ToUpper) Or _
            MarkedPointName.Trim.Equals("") Then
            bMP1ElevTarget = True
            Return True
        End If
        bMP1ElevTarget = False

        ' If there is no point collection, only a warning is recorded and the result is False,
        ' which ends the draw.
        If oParamsPoints Is Nothing Then
            Utilities.RecordWarning(corridorState, _
                                   Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                   "Unable to retrieve collection of marked points", _
                                   SASName)
        Else

            'Validate point input so can catch error to avoid output
            oParamPoint = Nothing
            Try
                ' An unknown name makes Item throw or return Nothing. Either way it is recorded as
                ' an error rather than a warning.
                oParamPoint = oParamsPoints.Item(MarkedPointName)
            Catch
                oParamPoint = Nothing
            End Try

            If oParamPoint Is Nothing Then
                Utilities.RecordError(corridorState, _
                                           Autodesk.Civil.Runtime.CorridorError.PointCantBeFound, _
                                           MarkedPointName, _
                                           SASName)

            Else
                Dim dStaOff As Double
                Try
                    Dim oAlignment As Alignment
                    ' The point's Station and Offset go to this alignment's StationOffset, whose
                    ' offset result becomes dOffsetOut. The elevation is taken from the marked
                    ' point as it is.
                    oAlignment = tm.GetObject(oAlignmentId, OpenMode.ForRead, False)
                    oAlignment.StationOffset(oParamPoint.Station, oParamPoint.Offset, dStaOff, dOffsetOut)
                    dZOut = oParamPoint.Elevation
                    FoundMP = True
                    bMP1ElevTarget = True  'use elevation of marked point
                Catch
                    Utilities.RecordWarning(corridorState, _
                                             Autodesk.Civil.Runtime.CorridorError.OffsetTargetCannotBeFound, _
                                             "Unable to calculate offset of marked point " & MarkedPointName, _
                                             SASName)
                End Try
            End If
        End If

        Return bMP1ElevTarget
    End Function

End Class
