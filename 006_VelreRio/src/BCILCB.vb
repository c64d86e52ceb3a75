' Draws a grid of concrete blocks into a corridor section, each block built from an outline given
' as relative offset and elevation steps. DrawImplement reads the inputs registered by
' GetLogicalNamesImplement and GetInputParametersImplement. In design mode it also resolves the
' targets and the superelevation slope, and ReadTable may then override the rows, columns and
' column direction from a station table. GetILCBPoints turns the outline into absolute points,
' with each bend cut into a short chamfer, using the geometry helpers below it. DrawImplement then
' repeats that outline per grid cell as points, links and one shape. Table rows are cached in a
' Shared dictionary keyed by table handle, so every instance sees the same cache.
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports System.Math
Imports VelreRio.Utilities
Imports Autodesk.AutoCAD.DatabaseServices

Public Class BCILCB
    Inherits SATemplate

    ''' <summary>
    ''' Assigned from corridorState in each DrawImplement call, only after the outline has been
    ''' validated, and used only while that call adds its points, links and shapes.
    ''' </summary>
    Dim oCorridorPoints As PointCollection
    Dim oCorridorLinks As LinkCollection
    Dim oCorridorShapes As ShapeCollection

    ''' <summary>
    ''' Used as the source name in every warning this class records.
    ''' </summary>
    Const SASName As String = "BCILCB"

    Const SideDefault As Integer = 0
    Const ILCBTypeDefault As Integer = 1
    Const ILCBInsertionTypeDefault As Integer = 4
    Const DefaultSlopeDefault As Double = -0.02
    Const UseSuperelevationDefault As Integer = 0
    Const SlopeDirectionDefault As Integer = 0
    Const PositionOffsetDefault As Double = 0.0
    ''' <summary>
    ''' Pairs of offset,elevation steps, each relative to the previous vertex. Traced, the offset
    ''' sum visits -750, 0 and 750 and the elevation sum 0 and 750, so this is a closed rectangle
    ''' 1500 by 750 before the 0.001 factor is applied.
    ''' </summary>
    Const CustomILCBValuesDefault As String = "-750,0,0,750,750,0,750,0,0,-750,-750,0"
    Const PointCodesDefault As String = "None"
    Const VisiblePointsDefault As String = "None"
    Const StationTableDefault As String = "None"
    Const HidePointsDefault As Integer = 0
    Const RowsDefault As Integer = 1
    Const ColumnsDefault As Integer = 1

    ''' <summary>
    ''' Cache of table rows per table handle: each key maps row keys (stations or "layout") to that
    ''' row's cells. It is Shared, so all instances and calls read and refill the same entries
    ''' through ReadTable.
    ''' </summary>
    Shared blockWallDict As New SortedList(Of String, SortedList(Of String, String()))

    ''' <summary>
    ''' Registers four target names whose strings must match what DrawImplement reads: "ILCB Offset"
    ''' from the offset targets, and the other three from the elevation targets. The rows and
    ''' columns counts are taken from the elevation value those targets report.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        With corridorState.ParamsLong
            Dim oParamLong As ParamLong
            oParamLong = .Add("ILCB Offset", 4) : oParamLong.DisplayName = "ILCB Offset"
            oParamLong = .Add("ILCB Elevation", 5) : oParamLong.DisplayName = "ILCB Elevation"
            oParamLong = .Add("ILCB Rows", 5) : oParamLong.DisplayName = "ILCB Rows"
            oParamLong = .Add("ILCB Columns", 5) : oParamLong.DisplayName = "ILCB Columns"
        End With
    End Sub

    ''' <summary>
    ''' DrawImplement reads each of these back by the same name through GetParameter, which falls
    ''' back to the same default when a name is absent, so a rename must be made in both places.
    ''' Scale has no named constant and defaults to 1.0.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        With corridorState.ParamsLong
            .Add("Side", SideDefault)
            .Add("ILCBType", ILCBTypeDefault)
            .Add("ILCBInsertionType", ILCBInsertionTypeDefault)
        End With
        With corridorState.ParamsDouble
            .Add("DefaultSlope", DefaultSlopeDefault)
        End With
        With corridorState.ParamsLong
            .Add("UseSuperelevation", UseSuperelevationDefault)
            .Add("SlopeDirection", SlopeDirectionDefault)
        End With
        With corridorState.ParamsDouble
            .Add("Scale", 1.0)
            .Add("PositionOffset", PositionOffsetDefault)
        End With
        With corridorState.ParamsString
            .Add("CustomILCBValues", CustomILCBValuesDefault)
            .Add("PointCodes", PointCodesDefault)
            .Add("VisiblePoints", VisiblePointsDefault)
        End With
        With corridorState.ParamsLong
            .Add("HidePoints", HidePointsDefault)
            .Add("Rows", RowsDefault)
            .Add("Columns", ColumnsDefault)
        End With
        With corridorState.ParamsString
            .Add("StationTable", StationTableDefault)
        End With
    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
    End Sub

    ''' <summary>
    ''' Adds an output double whose name is Name with spaces removed and an "o" prefix, e.g. "Top
    ''' Width" becomes "oTopWidth". The type is chosen by substring, tested in order, so a name
    ''' containing both "Crossfall" and "Slope" becomes a grade, and any other name a distance.
    ''' Nothing is set if Add returns Nothing.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection,
                                     ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)
        Dim oParam As ParamDouble = Nothing
        oParam = oParamsDouble.Add("o" & Name.Replace(" ", ""), Value)
        If Not oParam Is Nothing Then
            oParam.DisplayName = Name
            oParam.Access = ParamAccessType.Output
            If Name.Contains("Crossfall") Then
                oParam.TypeInfo = TypeInfoDouble.Grade
            ElseIf Name.Contains("Slope") Then
                oParam.TypeInfo = TypeInfoDouble.Slope
            Else
                oParam.TypeInfo = TypeInfoDouble.Distance
            End If
            oParam.DisplayOrder = CUShort(DisplayOrder)
        End If
    End Sub

    ''' <summary>
    ''' Late binding lets one helper serve the long, double and string collections. Any exception,
    ''' such as a name that is not present, yields vDefault, and the caller's declared type converts
    ''' the result implicitly.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, vDefault As Object) As Object
        Dim vValue As Object = vDefault
        Try
            vValue = oParams.Value(sParamID)
        Catch
            vValue = vDefault
        End Try
        Return vValue
    End Function

    ''' <summary>
    ''' Flip is -1 for Side 1 and 1 otherwise. Slope is the cross slope after mirroring, and Lateral
    ''' is the PositionOffset input. TargetOffset and TargetElevation are the distances from the
    ''' origin to the targets, and stay 0 when no target was resolved.
    ''' </summary>
    Structure ILCBInputDataType
        Dim Flip As Double
        Dim Slope As Double
        Dim Lateral As Double
        Dim Scale As Double
        Dim ILCBType As Integer
        Dim ILCBInsertionType As Integer
        Dim MultiType As String
        Dim Custom As String
        Dim TargetOffset As Double
        Dim TargetElevation As Double
    End Structure

    ''' <summary>
    ''' Offsets and Elevations hold one closed outline, with each bend expanded into three entries:
    ''' the corner, then the shortened points before and after it. The last entry coincides with the
    ''' first vertex. Width and Height are the unrotated extents times Scale, and DrawImplement uses
    ''' them as the grid spacing.
    ''' </summary>
    Structure ILCBOutputDataType
        Dim Offsets() As Double
        Dim Elevations() As Double
        ''' <summary>
        ''' Maps the 1-based number of a source vertex to the 1-based position of its corner entry.
        ''' DrawImplement looks vertices up by a trigger number that counts vertices the same way.
        ''' </summary>
        Dim Corners As Dictionary(Of Integer, Integer)
        Dim Width As Double
        Dim Height As Double
        ''' <summary>
        ''' For the default outline, 15 entries and 4 corners give CountRealLinks 15-4-1 = 10, which
        ''' is the number of links one drawn block makes. They also give CountRealPoints 10-4+1 = 7,
        ''' the number of source vertices including the closing one.
        ''' </summary>
        Dim CountRealLinks As Integer
        Dim CountRealPoints As Integer
        Dim CountOffsets As Integer
    End Structure

    ''' <summary>
    ''' Reads every input, then in design mode resolves the four targets and the superelevation
    ''' slope; in other modes these keep their defaults. ReadTable may replace the grid size and
    ''' column direction. GetILCBPoints builds a single block outline, and the nested loops place a
    ''' copy of it in each grid cell, each copy with its own points, links and shape.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        Dim oAlignmentId As ObjectId

        Dim tm As TransactionManager = HostApplicationServices.WorkingDatabase.TransactionManager
        '- Read All Parameters
        Dim oParamsSlopeTarget As ParamElevationTargetCollection = corridorState.ParamsElevationTarget
        Dim oParamsOffsetTarget As ParamOffsetTargetCollection = corridorState.ParamsOffsetTarget
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString

        ' Parameter 1 Side
        Dim iSide As Long = GetParameter(oParamsLong, "Side", SideDefault)

        ' Parameter 2 ILCB Type
        Dim iILCBType As Long = GetParameter(oParamsLong, "ILCBType", ILCBTypeDefault)

        ' Parameter 3 Insertion Type
        Dim iImportFromTable As Long = GetParameter(oParamsLong, "ILCBInsertionType", ILCBInsertionTypeDefault)

        ' Parameter 4 Default Slope
        Dim dDefaultSlope As Double = GetParameter(oParamsDouble, "DefaultSlope", DefaultSlopeDefault)

        ' Parameter 5 Use Superelevation
        Dim iUseSuperelevation As Long = GetParameter(oParamsLong, "UseSuperelevation", UseSuperelevationDefault)

        ' Parameter 6 Aligment Slope Direction
        Dim iAlignmentSlopeDirection As Long = GetParameter(oParamsLong, "SlopeDirection", SlopeDirectionDefault)

        ' Parameter 7 Scale
        Dim dScale As Double = GetParameter(oParamsDouble, "Scale", 1.0)

        ' Parameter 8 PositionOffset
        Dim dTargetOffset As Double = GetParameter(oParamsDouble, "PositionOffset", PositionOffsetDefault)

        ' Parameter 9 CustomILCBValues
        Dim sCustomILCBValues As String = GetParameter(oParamsString, "CustomILCBValues", CustomILCBValuesDefault)

        ' Parameter 10 PointCodes
        Dim sPointCodes As String = GetParameter(oParamsString, "PointCodes", PointCodesDefault)

        ' Parameter 11 VisiblePoints
        Dim sVisiblePoints As String = GetParameter(oParamsString, "VisiblePoints", VisiblePointsDefault)

        ' Parameter 12 HidePoints 
        Dim iHidePoints As Long = GetParameter(oParamsLong, "HidePoints", HidePointsDefault)

        ' Parameter 13 Rows 
        Dim iRows As Long = GetParameter(oParamsLong, "Rows", 1)

        ' Parameter 14 Columns 
        Dim iColumns As Long = GetParameter(oParamsLong, "Columns", ColumnsDefault)

        ' Parameter 15 copy from table  
        Dim sCopyFromTableID As String = GetParameter(oParamsString, "StationTable", "None")

        ' Version
        Dim sVersion As String = GetVersion(corridorState)

        ' Initialize Variables
        sPointCodes = sPointCodes.Replace(" ", "")
        ' Wrapping in commas lets every entry, including the first and last, be found as ",P<n>="
        ' and ended at the next comma. With the default "None" no search matches, so all points
        ' stay uncoded.
        sPointCodes = "," & sPointCodes & ","
        ' The result is later tested with RangeContains against each vertex number to keep listed
        ' points visible.
        sVisiblePoints = GetNumbers(sVisiblePoints)

        Dim dFlip As Double = 1.0
        Dim dFlipColumn As Double = 1.0
        ' dFlip mirrors the outline across the origin for Side 1 and also reverses the sense in
        ' which the slope tilts it.
        If iSide = 1 Then dFlip = -1.0
        Dim dMirror As Double = 1.0
        ' SlopeDirection 1 negates the slope after the superelevation value has been chosen; any
        ' other value leaves the slope unchanged.
        If iAlignmentSlopeDirection.Equals(1L) Then dMirror = -1.0
        Dim oAlignment As Alignment = Nothing
        Dim oPoint As New PointInMem
        Dim dTargetWallOffset As Double = 0.0
        Dim dTargetWallElevation As Double = 0.0
        Dim iPoint As Integer
        Dim iLink As Integer
        Dim dSuperelevationSlope As Double = 0.0
        Dim dWall As Double
        Dim dWallElevation As Double
        Dim dWidthCorrectionAngle As Double
        Dim sTableVar(0) As String
        ' Counts are taken by magnitude and capped at 20, e.g. Columns -3 gives 3 columns plus a
        ' reversed column direction. A count of 0 makes the drawing loops run zero times.
        Dim iNumRows As Integer = Max(Min(Math.Abs(iRows), 20), 0)
        Dim iNumCols As Integer = Max(Min(Math.Abs(iColumns), 20), 0)
        If iColumns < 0 Then
            dFlipColumn = -1.0
        End If

        ' Fills oAlignmentId and oPoint; the Station, Offset and Elevation of oPoint are the
        ' reference for the target distances below.
        GetAlignmentAndOrigin(corridorState, oAlignmentId, oPoint)
        Dim oTargetOffset As WidthOffsetTarget
        Dim oTargetElev As SlopeElevationTarget

        ' Stations
        Dim iRow As Integer
        Dim iCol As Integer
        ' Settings
        dSuperelevationSlope = dDefaultSlope

        ' Each target is read inside its own Try, so an unset or unreadable target keeps the value
        ' set above and does not stop the others. Only a false return or a failure inside the
        ' inner Try records a warning.
        If corridorState.Mode = CorridorMode.Design Then

            ' Offset Target
            Try
                oTargetOffset = Nothing
                oTargetOffset = oParamsOffsetTarget.Value("ILCB Offset")
                If CalcAlignmentOffsetToThisAlignment(oAlignmentId, oPoint.Station, oTargetOffset,
                                                         GetSide(iSide), dWall, dWallElevation, dWidthCorrectionAngle) Then
                    ' The block moves by the distance from the origin to the target, e.g. a target
                    ' at offset 5.0 with the origin at 3.2 gives 1.8. GetILCBPoints adds this
                    ' distance to every outline entry.
                    dTargetWallOffset = dWall - oPoint.Offset
                Else
                    RecordWarning(corridorState, CorridorError.UnknownError, "ILCB Offset", SASName)
                End If
            Catch

            End Try

            ' ELEVATION TARGET
            Try
                oTargetElev = oParamsSlopeTarget.Value("ILCB Elevation")
                Try
                    Dim dElevationAtStation As Double = oTargetElev.GetElevation(oAlignmentId, oPoint.Station, GetSide(iSide))
                    ' Same pattern as the offset: a target elevation of 102.5 with the origin at
                    ' 100.0 adds 2.5 to every outline elevation.
                    dTargetWallElevation = dElevationAtStation - oPoint.Elevation
                Catch
                    RecordWarning(corridorState, CorridorError.UnknownError, "ILCB Elevation", SASName)
                End Try
            Catch
            End Try

            ' Rows Target
            Try
                oTargetElev = oParamsSlopeTarget.Value("ILCB Rows")
                Try
                    Dim dElevationAtStation As Double = Math.Abs(oTargetElev.GetElevation(oAlignmentId, oPoint.Station, GetSide(iSide)))
                    ' The target's elevation value is used as a count, e.g. 4.4 gives 4 rows.
                    ' Values of 30 or more are ignored. Round uses round-half-to-even, so 2.5
                    ' gives 2.
                    If dElevationAtStation < 30.0 Then iNumRows = Min(Round(dElevationAtStation), 20)
                Catch
                    RecordWarning(corridorState, CorridorError.UnknownError, "ILCB Rows", SASName)
                End Try
            Catch
            End Try

            ' Columns Target
            Try
                oTargetElev = oParamsSlopeTarget.Value("ILCB Columns")
                Try
                    Dim dElevationAtStation As Double = oTargetElev.GetElevation(oAlignmentId, oPoint.Station, GetSide(iSide))
                    If Math.Abs(dElevationAtStation) <= 30.0 Then
                        iNumCols = Min(Round(Math.Abs(dElevationAtStation)), 20)
                        ' Unlike rows, the sign matters: a negative target value or a negative
                        ' Columns input reverses the columns. The 30 limit is inclusive here.
                        If (dElevationAtStation < 0) Or (iColumns < 0) Then dFlipColumn = -1.0
                    End If
                Catch
                    RecordWarning(corridorState, CorridorError.UnknownError, "ILCB Columns", SASName)
                End Try
            Catch
            End Try

            ' Values 1 to 8 select which lane or shoulder cross slope of the alignment is read at
            ' the current station. The value 0, values above 8, or a failed read all keep
            ' DefaultSlope.
            If iUseSuperelevation = 0 Then
                dSuperelevationSlope = dDefaultSlope
            Else
                dSuperelevationSlope = dDefaultSlope
                Try
                    oAlignment = tm.GetObject(oAlignmentId, OpenMode.ForRead, False)
                    Select Case iUseSuperelevation
                        Case 1
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.LeftOutLaneCrossSlope, True)
                        Case 2
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.RightOutLaneCrossSlope, True)
                        Case 3
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.RightInLaneCrossSlope, True)
                        Case 4
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.LeftInLaneCrossSlope, True)
                        Case 5
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.LeftOutShoulderCrossSlope, True)
                        Case 6
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.RightOutShoulderCrossSlope, True)
                        Case 7
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.RightInShoulderCrossSlope, True)
                        Case 8
                            dSuperelevationSlope = oAlignment.GetCrossSlopeAtStation(oPoint.Station, SuperelevationCrossSegmentType.LeftInShoulderCrossSlope, True)
                    End Select
                Catch

                    'Ignore Errors when reading alignment
                End Try
            End If
        End If

        ' Slope direction: mirror the slope when it is measured to the side
        dSuperelevationSlope = dSuperelevationSlope * dMirror

        ' Read Table
        ReadTable(corridorState, sCopyFromTableID, sTableVar, iNumRows, iNumCols, dFlipColumn)

        Dim ilcbParams As ILCBInputDataType
        Dim ilcb(0) As ILCBOutputDataType
        ilcbParams.Flip = dFlip
        ilcbParams.Slope = dSuperelevationSlope
        ilcbParams.Lateral = dTargetOffset
        ilcbParams.Scale = dScale
        ilcbParams.ILCBType = iILCBType
        ilcbParams.ILCBInsertionType = iImportFromTable
        ilcbParams.Custom = sCustomILCBValues
        ' Holds element 0 of the ReadTable split, meaning its distinct-character prefix, but only
        ' when a table cell starting with "r" set both counts to -1. Otherwise it is empty.
        ilcbParams.MultiType = If(sTableVar.Count > 1 And iNumRows = -1 And iNumCols = -1, sTableVar(0), "")
        ilcbParams.TargetOffset = dTargetWallOffset
        ilcbParams.TargetElevation = dTargetWallElevation

        ' Get ILCB Points
        If Not GetILCBPoints(ilcbParams, ilcb) Then
            ' A false result means the definition did not parse, did not close, or had an odd
            ' number of values.
            RecordWarning(corridorState, CorridorError.Warning, "Invalid concrete block definition", SASName)
            Exit Sub
        End If

        ' The corridor collections are captured only once the outline is known to be valid.
        oCorridorPoints = corridorState.Points
        oCorridorLinks = corridorState.Links
        oCorridorShapes = corridorState.Shapes

        Dim oPointsShape(1) As Point
        Dim oPoint1 As Point = Nothing
        Dim oPoint2 As Point = Nothing
        Dim oPointBottom1 As Point = Nothing
        Dim oPointBottom2 As Point = Nothing

        ' Loop through points, creating links 
        Dim oLineStringsLinks(ilcb(0).CountRealLinks - 1) As Link
        ' Sets the direction in which columns advance. It is negated for Side 1, again for
        ' insertion types 2 and 3, and again for a reversed column direction. So Side 1 with type
        ' 2 advances toward positive offsets.
        Dim dWidthFactor As Double = 1.0

        If iSide = 1 Then dWidthFactor *= -1.0
        If iImportFromTable.Equals(2) Or iImportFromTable.Equals(3) Then dWidthFactor *= -1.0
        dWidthFactor = dWidthFactor * dFlipColumn

        ' Row 1 is the top of the stack, and row iNumRows sits at the base elevation. Column 1
        ' sits at the base offset.
        For iRow = 1 To iNumRows
            For iCol = 1 To iNumCols

                ' Spacing is the block size divided by sqrt(1+s²), which is the horizontal run of
                ' a length measured along slope s. With width 1.5, s -0.02 and column 2, dWidth =
                ' 1.5/1.0002 ≈ 1.4997. With height 0.75 and 3 rows, row 1 gets about 1.4997 and
                ' row 3 gets 0.
                Dim dWidth As Double = Math.Sqrt((ilcb(0).Width * (iCol - 1)) ^ 2 / (1 + dSuperelevationSlope * dSuperelevationSlope))
                Dim dHeight As Double = Math.Sqrt((ilcb(0).Height * (iNumRows - iRow)) ^ 2 / (1 + dSuperelevationSlope * dSuperelevationSlope))

                ' The grid is sheared along the slope: columns rise by dWidth·s and rows shift
                ' across by -dHeight·s. With the numbers above, flip 1 and factor 1, column 2 of
                ' the bottom row moves 1.4997 across and 1.4997 × -0.02 ≈ -0.030 in elevation.
                Dim dOffsetFact As Double = dWidth * dWidthFactor - dHeight * dSuperelevationSlope * dFlip
                Dim dElevationFact As Double = dHeight + dWidth * dSuperelevationSlope * dFlip * dWidthFactor

                ' Holds the points made in the first pass, keyed by their outline index as text,
                ' so the second pass reuses them instead of adding them again.
                Dim pic As New Collection

                iPoint = 0

                Dim iTriggerPoint As Integer
                Dim iOffsetPoint As Integer = 0
                iTriggerPoint = 1
                ' Cleared for each block, so the block's first point starts a new chain and later
                ' closes it, instead of linking back to the previous block.
                oPoint1 = Nothing

                '- Loop first time offsets to get points
                '------------------------------------------------------------------------
                Do While iOffsetPoint <= ilcb(0).CountOffsets - 1
                    Dim sPointCodeID = ""
                    ' Looks up the code for the current vertex as ",P<n>=" and, failing that, as
                    ' ",<n>=", ignoring case; the code runs up to the next comma. For
                    ' "P2=Top,5=Edge", vertex 2 gets "Top" and vertex 5 gets "Edge".
                    Dim sSearch = ",P" & iTriggerPoint.ToString("0") & "="
                    Dim iTriggerPosition = sPointCodes.IndexOf(sSearch,
                         StringComparison.CurrentCultureIgnoreCase)
                    If iTriggerPosition < 0 Then
                        sSearch = sSearch.Replace("P", "")
                        iTriggerPosition = sPointCodes.IndexOf(sSearch,
                         StringComparison.CurrentCultureIgnoreCase)
                    End If
                    If iTriggerPosition >= 0 Then
                        sPointCodeID = sPointCodes.Substring(iTriggerPosition + Len(sSearch))
                        If sPointCodeID.Contains(",") Then sPointCodeID = sPointCodeID.Substring(0, sPointCodeID.IndexOf(","))
                    End If

                    ' The final outline entry coincides with the first vertex, so no point is ever
                    ' made for it.
                    If iOffsetPoint < ilcb(0).CountOffsets - 1 Then
                        ' Corners
                        If ilcb(0).Corners.ContainsKey(iTriggerPoint) Then
                            ' Whether a corner is made in this pass depends on how many corners
                            ' were already added here, on an outline with exactly five real
                            ' points, or on the vertex being one below CountRealPoints. Corners
                            ' skipped here are made by the second pass, so this pass only settles
                            ' which points enter the collection first.
                            If iPoint < 3 OrElse ilcb(0).CountRealPoints = 5 OrElse iTriggerPoint = ilcb(0).CountRealPoints - 1 Then
                                oPoint2 = oCorridorPoints.Add(ilcb(0).Offsets(iOffsetPoint) + dOffsetFact,
                                                              ilcb(0).Elevations(iOffsetPoint) + dElevationFact,
                                                              sPointCodeID)
                                pic.Add(oPoint2, iOffsetPoint.ToString("0"))
                                iPoint = iPoint + 1
                            End If
                            ' A corner takes three outline entries, so the index skips all three
                            ' while the vertex number advances by one.
                            iOffsetPoint = iOffsetPoint + 3
                        Else
                            'Elbows
                            If pic.Count = 0 OrElse ilcb(0).CountRealPoints = 5 OrElse
                           iTriggerPoint = ilcb(0).CountRealPoints - 1 Then
                                ' A straight vertex is made here only when it is the block's first
                                ' point, the outline has five real points, or it is the vertex one
                                ' below CountRealPoints; any other straight vertex waits for the
                                ' second pass.
                                oPoint2 = oCorridorPoints.Add(ilcb(0).Offsets(iOffsetPoint) + dOffsetFact, ilcb(0).Elevations(iOffsetPoint) +
                                                      dElevationFact, sPointCodeID)
                                pic.Add(oPoint2, iOffsetPoint.ToString("0"))
                            End If
                            iOffsetPoint = iOffsetPoint + 1
                        End If
                    Else
                        iOffsetPoint = iOffsetPoint + 1
                    End If

                    iTriggerPoint = iTriggerPoint + 1
                Loop

                '- Loop second time offsets to create links
                iOffsetPoint = 0
                ' The second pass walks the same entries in the same order, so vertex numbers and
                ' indices match the keys stored in pic.
                iTriggerPoint = 1
                iLink = 0

                Do While iOffsetPoint <= ilcb(0).CountOffsets - 1
                    Dim sPointCodeID = ""
                    Dim sSearch = ",P" & iTriggerPoint.ToString("0") & "="
                    Dim iTriggerPosition = sPointCodes.IndexOf(sSearch,
                         StringComparison.CurrentCultureIgnoreCase)
                    If iTriggerPosition < 0 Then
                        sSearch = sSearch.Replace("P", "")
                        iTriggerPosition = sPointCodes.IndexOf(sSearch,
                         StringComparison.CurrentCultureIgnoreCase)
                    End If
                    If iTriggerPosition >= 0 Then
                        sPointCodeID = sPointCodes.Substring(iTriggerPosition + Len(sSearch))
                        If sPointCodeID.Contains(",") Then sPointCodeID = sPointCodeID.Substring(0, sPointCodeID.IndexOf(","))
                    End If
                    If iOffsetPoint < ilcb(0).CountOffsets - 1 Then
                        If ilcb(0).Corners.ContainsKey(iTriggerPoint) Then
                            ' The corner point is made or reused and gets its code, but no link
                            ' touches it. The links run through the two shortened points beside it
                            ' instead, cutting the corner.
                            If pic.Contains(iOffsetPoint.ToString("0")) Then
                                oPoint2 = pic(iOffsetPoint.ToString("0"))
                            Else
                                oPoint2 = oCorridorPoints.Add(ilcb(0).Offsets(iOffsetPoint) + dOffsetFact, ilcb(0).Elevations(iOffsetPoint) + dElevationFact, sPointCodeID)
                            End If

                            ' These are the two entries after the corner: the shortened points
                            ' toward the previous and the next vertex. They always get an empty
                            ' code.
                            oPointBottom1 = oCorridorPoints.Add(ilcb(0).Offsets(iOffsetPoint + 1) + dOffsetFact, ilcb(0).Elevations(iOffsetPoint + 1) + dElevationFact, "")
                            oPointBottom2 = oCorridorPoints.Add(ilcb(0).Offsets(iOffsetPoint + 2) + dOffsetFact, ilcb(0).Elevations(iOffsetPoint + 2) + dElevationFact, "")

                            oPointsShape(1) = oPointBottom1
                            ' Links the previous point to the point before the corner. The link on
                            ' to the point after the corner is made by the shared code below,
                            ' since oPointsShape now holds that pair.
                            oLineStringsLinks(iLink) = oCorridorLinks.Add(oPointsShape, "")
                            iLink = iLink + 1

                            oPointsShape(0) = oPointBottom1
                            oPointsShape(1) = oPointBottom2

                            ' Change point visibility code
                            oPoint2.IsHidden = sPointCodeID.Length.Equals(0) AndAlso
                                iHidePoints.Equals(1) AndAlso
                                RangeContains(sVisiblePoints, iTriggerPoint).Equals(False)
                            ' A vertex point is hidden only when it has no code, HidePoints is 1,
                            ' and its number is not in VisiblePoints; the shortened points are
                            ' always hidden.
                            oPointBottom1.IsHidden = True
                            oPointBottom2.IsHidden = True
                            iOffsetPoint = iOffsetPoint + 3
                        Else
                            If pic.Contains(iOffsetPoint.ToString("0")) Then
                                oPointsShape(1) = pic(iOffsetPoint.ToString("0"))
                            Else
                                oPointsShape(1) = oCorridorPoints.Add(ilcb(0).Offsets(iOffsetPoint) + dOffsetFact, ilcb(0).Elevations(iOffsetPoint) + dElevationFact, sPointCodeID)
                            End If

                            ' Change point visibility code
                            oPointsShape(1).IsHidden = sPointCodeID.Length.Equals(0) AndAlso
                                iHidePoints.Equals(1) AndAlso
                                    RangeContains(sVisiblePoints, iTriggerPoint).Equals(False)

                            iOffsetPoint = iOffsetPoint + 1
                        End If
                    Else
                        ' Close the ILCB block
                        oPointsShape(1) = oPoint1
                        ' The closing step links the previous point back to the block's first
                        ' point, making a closed ring.
                        iOffsetPoint = iOffsetPoint + 1
                    End If

                    ' The first vertex only starts the chain; every later step adds one link from
                    ' the previous point.
                    If oPoint1 Is Nothing Then
                        oPoint1 = oPointsShape(1)
                    Else
                        oLineStringsLinks(iLink) = oCorridorLinks.Add(oPointsShape, "")
                        iLink = iLink + 1
                    End If
                    ' The current end becomes the start of the next link; after a corner, that end
                    ' is the shortened point after it.
                    oPointsShape(0) = oPointsShape(1)

                    ' The vertex number rises by one per step, even when the index rises by three,
                    ' which keeps it aligned with the Corners keys and the point-code numbers.
                    ' After the loop the block's links form one shape coded "ILCB".
                    ' oLineStringsLinks has CountRealLinks slots, exactly the links one block
                    ' makes, e.g. 10 for the default outline.
                    iTriggerPoint = iTriggerPoint + 1
                Loop

                ' Add shapes
                oCorridorShapes.Add(oLineStringsLinks, "ILCB")
            Next
        Next
    End Sub

    ''' <summary>
    ''' Parses and validates the chosen definition, then accumulates it into vertices from an
    ''' insertion-dependent start. Next it tilts and shifts the vertices by slope and lateral
    ''' offset, cuts each bend into a corner entry plus two shortened points, and adds the target
    ''' distances. Any failure before the end returns False.
    ''' </summary>
    Private Function GetILCBPoints(ByVal inData As ILCBInputDataType,
                                    ByRef outData() As ILCBOutputDataType) As Boolean

        Dim sCustomILCBValues As String
        Dim bOverride As Boolean = False
        Dim dStartingPoint As Double
        Dim bSourceBottom As Boolean
        Dim dDirection As Double
        Dim dVectorAngle As Double

        ' Get block definition
        ' ------------------------------------------------------------------------------------------------------
        Select Case inData.ILCBType
            ' Types 1 to 9 are fixed step lists, and type 10 uses the CustomILCBValues input. Type
            ' 0 and unknown values give an empty definition, which fails conversion or validation,
            ' so False is returned.
            Case 1
                sCustomILCBValues = CustomILCBValuesDefault
            Case 2
                sCustomILCBValues = "-375,0,0,750,375,0,375,0,0,-750,-375,0"
            Case 3
                sCustomILCBValues = "-375,0,0,750,250,0,0,-250,500,0,0,-500,-375,0"
            Case 4
                sCustomILCBValues = "-750,0,0,750,750,0,750,-750,-750,0"
            Case 5
                sCustomILCBValues = "-375,0,0,750,375,-375,375,-375,-375,0"
            Case 6
                sCustomILCBValues = "-750,0,0,750,750,-375,750,-375,-750,0"
            Case 7
                sCustomILCBValues = "-375,0,0,750,250,0,0,-250,250,0,0,-250,250,0,0,-250,-375,0"
            Case 8
                sCustomILCBValues = "-750,0,0,375,750,0,750,0,0,-375,-750,0"
            Case 9
                sCustomILCBValues = "-375,0,0,375,375,0,375,0,0,-375,-375,0"
            Case 0
                sCustomILCBValues = ""
            Case 10
                sCustomILCBValues = inData.Custom
            Case Else
                sCustomILCBValues = ""
        End Select

        Dim sArray() As String
        Dim dOffsets() As Double
        Dim dElevations() As Double
        Dim iCounter As Integer

        Dim dMinOffset As Double
        Dim dMaxOffset As Double
        Dim dMinElevation As Double
        Dim dMaxElevation As Double

        ' Converts definition values to output units, and inData.Scale is applied on top. The
        ' Width and Height formulas use the same 0.001 written out.
        Const dScale As Double = 0.001

        Try
            dMinOffset = 0.0
            dMaxOffset = 0.0
            dMinElevation = 0.0
            dMaxElevation = 0.0


            ' Even positions are offset steps and odd positions are elevation steps. A non-numeric
            ' value throws in the sum below and leads to the False exit.
            sArray = sCustomILCBValues.Split(",")

            Dim dOffsetCumul As Double = 0.0
            Dim dElevationCumul As Double = 0.0
            For iCounter = 0 To sArray.GetUpperBound(0)
                If (iCounter And 1).Equals(0) Then
                    dOffsetCumul = dOffsetCumul + sArray(iCounter)
                Else
                    dElevationCumul = dElevationCumul + sArray(iCounter)
                End If
                dMinOffset = Math.Min(dMinOffset, dOffsetCumul) : dMaxOffset = Math.Max(dMaxOffset, dOffsetCumul)
                dMinElevation = Math.Min(dMinElevation, dElevationCumul) : dMaxElevation = Math.Max(dMaxElevation, dElevationCumul)
            Next

            ' With the default outline, the extents 1500 and 750 give Width 1.5 and Height 0.75 at
            ' Scale 1.
            outData(0).Width = (dMaxOffset - dMinOffset) * 0.001 * inData.Scale
            outData(0).Height = (dMaxElevation - dMinElevation) * 0.001 * inData.Scale
            ' The sums must return to zero so the outline closes on its start, and the upper bound
            ' must be odd, meaning an even count of values. Dropping the last value of the default
            ' still leaves zero sums, but 11 values, so it fails.
            If Abs(dOffsetCumul) > 0.0001 OrElse Abs(dElevationCumul) > 0.0001 OrElse (sArray.GetUpperBound(0) And 1).Equals(0) Then GoTo ExitGetILCBPoints ' Have to be Zero and even
        Catch
            GoTo ExitGetILCBPoints
        End Try

        ' n values give n/2 steps plus the start vertex, e.g. 12 values give 7 vertices.
        ReDim dOffsets((sArray.GetUpperBound(0) + 1) \ 2)
        ReDim dElevations((sArray.GetUpperBound(0) + 1) \ 2)

        ' Insertion types 1, 3 and 5 run the offset steps the other way. dDirection is -1 when
        ' exactly one of this and a negative Flip holds, so Side 1 and these types cancel out.
        bSourceBottom = inData.ILCBInsertionType = 1 Or inData.ILCBInsertionType = 3 Or inData.ILCBInsertionType = 5
        dDirection = If((inData.Flip < 0.0) Xor bSourceBottom, -1.0, 1.0)

        ' Calculate Starting Offset
        If inData.ILCBInsertionType = 2 Then
            ' The start offset places the insertion point on the outline: type 2 uses the last
            ' offset step, 3 the first, 4 the negated first and 5 the negated last, each mirrored
            ' by Flip. Type 1 starts at 0.
            dStartingPoint = sArray(sArray.GetUpperBound(0) - 1) * dScale * inData.Flip * inData.Scale
        End If
        If inData.ILCBInsertionType = 3 Then
            dStartingPoint = sArray(0) * dScale * inData.Flip * inData.Scale
        End If
        If inData.ILCBInsertionType = 4 Then
            dStartingPoint = -sArray(0) * dScale * inData.Flip * inData.Scale
        End If
        If inData.ILCBInsertionType = 5 Then
            dStartingPoint = -sArray(sArray.GetUpperBound(0) - 1) * dScale * inData.Flip * inData.Scale
        End If
        ' With default type 4 and the default outline, the start is 0.75. The vertices then run
        ' 0.75, 0, 0, 0.75, 1.5, 1.5, 0.75 across and 0, 0, 0.75, 0.75, 0.75, 0, 0 up, so the
        ' block spans offsets 0 to 1.5.
        dOffsets(0) = dStartingPoint   ' Known offset 0
        dElevations(0) = 0.0   ' Known elevation 0

        ' Insert barrier input data
        iCounter = 0
        Do While iCounter <= sArray.GetUpperBound(0)


            ' Only the offset step is mirrored by dDirection; elevation steps are added as given.
            dOffsets(iCounter \ 2 + 1) = dOffsets(iCounter \ 2) +
                dDirection * sArray(iCounter) * dScale * inData.Scale


            dElevations(iCounter \ 2 + 1) = dElevations(iCounter \ 2) +
                sArray(iCounter + 1) * dScale * inData.Scale
            iCounter = iCounter + 2
        Loop

        ' Apply slope and lateral offset
        dVectorAngle = Math.Atan(inData.Slope * inData.Flip)
        ' Each vertex is rotated about the insertion point by atan(slope·Flip), which tilts the
        ' block to the cross slope. It is then moved out by Lateral and raised by
        ' Lateral·slope·Flip so it stays on that slope line, e.g. slope -0.02 with Lateral 2
        ' lowers it by 0.04.
        iCounter = 0
        Do While iCounter <= dOffsets.GetUpperBound(0)
            ' PointRotate takes its inputs by value, so passing the same array elements as input
            ' and output rotates them in place.
            PointRotate(dOffsets(iCounter), dElevations(iCounter),
                        0.0, 0.0, dVectorAngle, dOffsets(iCounter), dElevations(iCounter))
            dOffsets(iCounter) = dOffsets(iCounter) + inData.Lateral
            dElevations(iCounter) = dElevations(iCounter) + inData.Lateral * inData.Slope * inData.Flip
            iCounter = iCounter + 1
        Loop

        ' Add shape
        Dim iPoint As Integer = 1       'Counts real points on screen
        Dim iIndex1 As Integer = 0      'Counts the point array and ends with real points
        ' Sized for the case where every interior vertex is a corner, at three entries each; the
        ' arrays are trimmed after the loop.
        ReDim outData(0).Offsets(dOffsets.GetUpperBound(0) * 3)
        ReDim outData(0).Elevations(dOffsets.GetUpperBound(0) * 3)
        outData(0).Corners = New Dictionary(Of Integer, Integer)
        Dim iIndex2 As Integer
        Dim iA As Integer
        Dim iC As Integer

        outData(0).Offsets(iIndex1) = dOffsets(iIndex1)
        outData(0).Elevations(iIndex1) = dElevations(iIndex1)
        iIndex1 = iIndex1 + 1

        ' Only the interior vertices are tested for a bend, so the start vertex and the closing
        ' vertex are never corners and are copied as they are.
        Do While iPoint < dOffsets.GetUpperBound(0)
            iIndex2 = iPoint
            iA = iPoint - 1
            iC = iPoint + 1
            If IsBend(dOffsets, dElevations, iA, iIndex2, iC) Then
                outData(0).Offsets(iIndex1) = dOffsets(iPoint)
                outData(0).Elevations(iIndex1) = dElevations(iPoint)
                ' For the default outline, vertex index 1 is the first corner and is stored at
                ' entry 1, giving key 2 and value 2.
                outData(0).Corners.Add(iPoint + 1, iIndex1 + 1)
                iIndex1 = iIndex1 + 1

                ' Fills the two entries after the corner with points 0.05·Scale back toward the
                ' previous and the next vertex. With slope 0, the default corner at 0,0 gets
                ' 0.05,0 toward vertex 0.75,0 and 0,0.05 toward vertex 0,0.75.
                Shorten(dOffsets, dElevations, iA, iIndex2,
                        outData(0).Offsets, outData(0).Elevations, iIndex1, inData.Scale)
                iIndex1 = iIndex1 + 1

                Shorten(dOffsets, dElevations, iC, iIndex2,
                        outData(0).Offsets, outData(0).Elevations, iIndex1, inData.Scale)
                iIndex1 = iIndex1 + 1
            Else
                outData(0).Offsets(iIndex1) = dOffsets(iPoint)
                outData(0).Elevations(iIndex1) = dElevations(iPoint)
                iIndex1 = iIndex1 + 1
            End If
            iPoint = iPoint + 1
        Loop
        ' iPoint now equals the last index, so the closing vertex is copied last.
        outData(0).Offsets(iIndex1) = dOffsets(iPoint)
        outData(0).Elevations(iIndex1) = dElevations(iPoint)
        iIndex1 = iIndex1 + 1

        ' Trims the arrays to the entries written; the default outline gives 1 + 4×3 + 1 + 1 = 15.
        ReDim Preserve outData(0).Offsets(iIndex1 - 1)
        ReDim Preserve outData(0).Elevations(iIndex1 - 1)

        ' Corner entries take no link. The remaining entries, the last standing for the return to
        ' the first point, are joined in sequence, which gives entries minus corners minus one
        ' links.
        outData(0).CountRealLinks = outData(0).Offsets.Count - outData(0).Corners.Count - 1
        outData(0).CountRealPoints = outData(0).CountRealLinks - outData(0).Corners.Count + 1
        outData(0).CountOffsets = outData(0).Offsets.Count

        ' Set Target Offset
        For iIndex2 = 1 To outData(0).Offsets.Count
            ' The target distances are added after rotation, so they shift the block without
            ' tilting it.
            outData(0).Offsets(iIndex2 - 1) = outData(0).Offsets(iIndex2 - 1) + inData.TargetOffset
            outData(0).Elevations(iIndex2 - 1) = outData(0).Elevations(iIndex2 - 1) + inData.TargetElevation
        Next

        bOverride = True
ExitGetILCBPoints:

        ' bOverride becomes True only when every step above has completed; every jump to the label
        ' returns False.
        GetILCBPoints = bOverride

    End Function

    ''' <summary>
    ''' Writes a point into resOffsets and resElevations at index iC. The point lies on the line
    ''' from vertex iA toward vertex iB and stops 0.05·dScale short of iB.
    ''' </summary>
    Public Function Shorten(ByRef inOffsets() As Double, ByRef inElevations() As Double, iA As Integer, iB As Integer,
                            ByRef resOffsets() As Double, ByRef resElevations() As Double, iC As Integer, dScale As Double) As Boolean
        Dim dAngle As Double = GetAngleRad(inOffsets(iA), inElevations(iA), inOffsets(iB), inElevations(iB))
        Dim dDist As Double = GetDist(inOffsets(iA), inElevations(iA), inOffsets(iB), inElevations(iB))
        Call Polar(inOffsets(iA), inElevations(iA), dAngle, dDist - 0.05 * dScale, resOffsets(iC), resElevations(iC))
    End Function

    ''' <summary>
    ''' Returns the point at the given length and angle, in radians counter-clockwise from the
    ''' positive offset axis, measured from x1,y1.
    ''' </summary>
    Public Sub Polar(ByRef x1 As Double, ByRef y1 As Double, ByRef angle As Double, ByRef length As Double,
                     ByRef x2 As Double, ByRef y2 As Double)
        x2 = x1 + (length * Cos(angle))
        y2 = y1 + (length * Sin(angle))
    End Sub

    ''' <summary>
    ''' True when the outline turns at iB by more than about 20° either way; shallower kinks are
    ''' treated as straight and keep a single entry.
    ''' </summary>
    Public Function IsBend(ByRef dcOffsets() As Double, ByRef dcElevations() As Double, iA As Integer, iB As Integer, iC As Integer) As Boolean
        Dim anglePrevious As Double = GetAngleRad(dcOffsets(iA), dcElevations(iA), dcOffsets(iB), dcElevations(iB))
        Dim angleNext As Double = GetAngleRad(dcOffsets(iB), dcElevations(iB), dcOffsets(iC), dcElevations(iC))
        Dim angle As Double = Math.Abs(anglePrevious - angleNext)
        ' Both directions lie in 0..2π, so a small turn across the zero direction gives a
        ' difference near 2π; that is why values above 5.9 also count as straight. A right angle
        ' gives about 1.57.
        IsBend = (angle > 0.35) And (angle < 5.9)   ' - 20 and +20 degrees
    End Function

    ''' <summary>
    ''' Atan2 returns -π..π, and this is shifted to 0..2π so that IsBend can compare directions by
    ''' subtraction.
    ''' </summary>
    Public Function GetAngleRad(ByRef p1x As Double, ByRef p1y As Double, ByRef p2x As Double, ByRef p2y As Double) As Double
        Dim dy As Double = p2y - p1y
        Dim dx As Double = p2x - p1x
        Dim dAngle As Double = Math.Atan2(dy, dx)
        If (dAngle < 0.0) Then dAngle = dAngle + 2 * Math.PI
        Return dAngle
    End Function

    ''' <summary>
    ''' Straight-line distance between the two points, used by Shorten for the segment length.
    ''' </summary>
    Public Function GetDist(ByRef p1x As Double, ByRef p1y As Double, ByRef p2x As Double, ByRef p2y As Double) As Double
        Dim dy As Double = p2y - p1y
        Dim dx As Double = p2x - p1x
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function

    ''' <summary>
    ''' Rotates inX,inY counter-clockwise by angle about cX,cY.
    ''' </summary>
    Public Sub PointRotate(ByVal inX As Double, ByVal inY As Double, ByVal cX As Double, ByVal cY As Double, ByVal angle As Double,
                           ByRef outX As Double, ByRef outY As Double)
        Dim dCosAngle As Double = Math.Cos(angle)
        Dim dSinAngle As Double = Math.Sin(angle)
        inX = inX - cX
        inY = inY - cY
        outX = inX * dCosAngle - inY * dSinAngle + cX
        outY = inX * dSinAngle + inY * dCosAngle + cY
    End Sub

    ''' <summary>
    ''' sTableID is a table handle, optionally followed by a comma and a 1-based column number. A
    ''' cell of the form "rows,cols" sets the grid size. A cell starting with "r" sets both counts
    ''' to -1 and splits the cell into customWall. When no row applies, all ByRef arguments keep
    ''' what the caller passed.
    ''' </summary>
    Public Sub ReadTable(ByVal corridorState As CorridorState, ByVal sTableID As String, ByRef customWall() As String,
           ByRef numRows As Integer, ByRef numCols As Integer, ByRef dColFlip As Double)
        Dim sCell As String
        Dim sFeature As String
        Dim sTable As String = sTableID
        Dim iField As Integer = 1

        ' A value of the form handle,3 reads column 3; without a comma, column 1 is read.
        If sTable.Contains(",") Then
            iField = CInt(sTable.Substring(sTable.IndexOf(",") + 1))
            sTable = sTable.Substring(0, sTable.IndexOf(","))
        End If

        Dim sTableVar As SortedList(Of String, String())
        sTableVar = New SortedList(Of String, String())

        ' The table is read again when it is not cached, in layout mode, or at a region's start
        ' station; otherwise the cached rows are reused, so table edits reach the cache only at
        ' those points.
        If (blockWallDict.ContainsKey(sTable).Equals(False)) OrElse
            (corridorState.Mode = CorridorMode.Layout) OrElse
            (Abs(corridorState.CurrentStation - corridorState.CurrentRegionStartStation) < 0.0001) Then
            ' If the read fails, any earlier rows cached for this handle stay in use.
            If ReadTableData(GetEntityFromHandle(sTable), sTableVar) Then '  writes out parameters as a Dictionary 
                If blockWallDict.ContainsKey(sTable) Then
                    blockWallDict(sTable) = sTableVar
                Else
                    blockWallDict.Add(sTable, sTableVar)
                End If
            End If
        End If

        If blockWallDict.ContainsKey(sTable) Then
            sTableVar = blockWallDict(sTable)
            ' The column number is checked against the first row only, so every row must have at
            ' least that many cells.
            If (iField <= sTableVar.Values(0).Count) Then
                If corridorState.Mode = CorridorMode.Layout Then
                    'Only first line shown on layout mode
                    If sTableVar.ContainsKey("layout") Then
                        ' Layout mode uses only the row keyed "layout"; without such a row nothing
                        ' changes.
                        sCell = sTableVar("layout")(iField - 1)
                        If sCell.StartsWith("r") Then
                            numRows = -1
                            numCols = -1
                            If sCell.Contains("-") Then dColFlip = -1.0
                            sCell = GetAlphaNumeric(sCell)
                            ' The distinct characters of the cleaned cell, minus "r", are placed
                            ' in front before splitting at "r", so element 0 lists them and the
                            ' later elements are the runs between the r's. A cleaned "rABrB" gives
                            ' "AB", "AB", "B". A "-" anywhere in the raw cell reverses the
                            ' columns.
                            sCell = String.Join("", sCell.Replace("r", "").Distinct) & sCell
                            customWall = sCell.Split(New Char() {"r"c})
                        Else
                            If sCell.Contains(",") Then
                                ' Converted implicitly. A negative column count reverses the
                                ' columns, and both counts are limited by magnitude to 0..20, so
                                ' "3,-2" gives 3 rows and 2 reversed columns. A cell without a
                                ' comma changes nothing.
                                numRows = sCell.Substring(0, sCell.IndexOf(","))
                                numCols = sCell.Substring(sCell.IndexOf(",") + 1)
                                If numCols < 0 Then dColFlip = -1.0
                                numCols = Min(Math.Abs(numCols), 20)
                                numRows = Min(Max(Math.Abs(numRows), 0), 20)
                            End If
                        End If
                    End If
                Else
                    ' Design mode uses only rows whose key, with "+" removed, is numeric. The row
                    ' with the greatest station below the current station is applied. A row within
                    ' 0.01 of the current station replaces it and stops the search.
                    Dim dLastStation As Double = Double.MinValue
                    For iPos = 1 To sTableVar.Values.Count
                        ' A key such as "1+250" becomes "1250". Keys are sorted as strings, so the
                        ' comparison with dLastStation, not the loop order, decides which earlier
                        ' station wins.
                        sFeature = sTableVar.Keys(iPos - 1).Replace("+", "")
                        If IsNumeric(sFeature) Then
                            ' Copy For all Lines After station
                            If corridorState.CurrentStation > CDbl(sFeature) AndAlso CDbl(sFeature) >= dLastStation Then
                                ' An equal station does not reset the choice, so among rows at the
                                ' same station the later one in key order is applied.
                                dLastStation = CDbl(sFeature)
                                sCell = sTableVar.Values(iPos - 1)(iField - 1)
                                If sCell.StartsWith("r") Then
                                    numRows = -1
                                    numCols = -1
                                    If sCell.Contains("-") Then dColFlip = -1.0
                                    sCell = GetAlphaNumeric(sCell)
                                    sCell = String.Join("", sCell.Replace("r", "").Distinct) & sCell
                                    customWall = sCell.Split(New Char() {"r"c})
                                Else
                                    If sCell.Contains(",") Then
                                        numRows = sCell.Substring(0, sCell.IndexOf(","))
                                        numCols = sCell.Substring(sCell.IndexOf(",") + 1)
                                        If numCols < 0 Then dColFlip = -1.0
                                        numCols = Min(Math.Abs(numCols), 20)
                                        numRows = Min(Max(Math.Abs(numRows), 0), 20)
                                    End If
                                End If
                            End If
                            'Copy Only for exact station
                            If Abs(CDbl(sFeature) - corridorState.CurrentStation) < 0.01 Then
                                ' The exact-station cell is handled the same way, but the search
                                ' then ends, so no later row can replace it.
                                sCell = sTableVar.Values(iPos - 1)(iField - 1)
                                If sCell.StartsWith("r") Then
                                    numRows = -1
                                    numCols = -1
                                    If sCell.Contains("-") Then dColFlip = -1.0
                                    sCell = GetAlphaNumeric(sCell)
                                    sCell = String.Join("", sCell.Replace("r", "").Distinct) & sCell
                                    customWall = sCell.Split(New Char() {"r"c})
                                    Exit For
                                Else
                                    If sCell.Contains(",") Then
                                        numRows = sCell.Substring(0, sCell.IndexOf(","))
                                        numCols = sCell.Substring(sCell.IndexOf(",") + 1)
                                        If numCols < 0 Then dColFlip = -1.0
                                        numCols = Min(Math.Abs(numCols), 20)
                                        numRows = Min(Max(Math.Abs(numRows), 0), 20)
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

End Class
