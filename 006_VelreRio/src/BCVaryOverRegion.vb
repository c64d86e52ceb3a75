' Computes six output values, OutputA to OutputF, for a corridor subassembly. Each value is
' blended from a channel's start value toward its finish value by how far the current station lies
' through a station range. In Design mode it can be replaced by values interpolated from a station
' table, and it can be inverted. Inputs are registered first, outputs are registered with display
' orders 100 to 105, and DrawImplement reads the inputs back and rewrites the same outputs with
' computed values. DrawImplement calls ReadTable, which keeps parsed tables in a shared cache that
' every instance sees.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime


Public Class BCVaryOverRegion
    Inherits SATemplate

#Region "Design Notes"

    'Revision History
    ' 09Feb2024  Initial Development
    'See SATemplate for possible Inputs and Outputs definitions

#End Region

#Region "Constants"

    Private Const SASName As String = "BCVaryOverRegion"
    Private Const SideDefault As Integer = 0
    ''' <summary>
    ''' Start and finish defaults of 1.0 give 1.0 at every station, and inverting 1.0 still gives
    ''' 1.0, so an untouched channel outputs 1.0.
    ''' </summary>
    Private Const StartFinishDefault As Double = 1.0
    Private Const StationDefault As Double = 0.0
    Private Const SlopeDefault As Integer = 0
    ''' <summary>
    ''' Marker meaning no table; DrawImplement skips the table lookup while StationTable still
    ''' equals it.
    ''' </summary>
    Private Const StationTableDefault As String = "None"

#End Region

    ''' <summary>
    ''' Parsed station tables keyed by table ID, each mapping a station to that station's row of
    ''' string values. Being Shared, it persists across calls and instances until ReadTable reloads
    ''' an entry.
    ''' </summary>
    Private Shared stationDict As New SortedList(Of String, SortedList(Of Double, String()))

#Region "Subassembly Override Functions to Operate on CorridorState"

    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)

        'Execute base class version first
        MyBase.GetLogicalNamesImplement(corridorState)

    End Sub

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)

        'Execute base class version first
        MyBase.GetInputParametersImplement(corridorState)

        'Set up your input parameters here for user input in Toolspace
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsLong As ParamLongCollection
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString
        oParamsLong = corridorState.ParamsLong

        ' Each channel letter A to F gets Start, Finish and Slope entries whose names
        ' DrawImplement rebuilds from the letter, so the naming pattern must be kept.
        oParamsLong.Add("Side", SideDefault)
        oParamsDouble.Add("StaStart", StationDefault)
        oParamsDouble.Add("StaFinish", StationDefault)
        oParamsDouble.Add("AStart", StartFinishDefault)
        oParamsDouble.Add("AFinish", StartFinishDefault)
        oParamsLong.Add("ASlope", SlopeDefault)
        oParamsDouble.Add("BStart", StartFinishDefault)
        oParamsDouble.Add("BFinish", StartFinishDefault)
        oParamsLong.Add("BSlope", SlopeDefault)
        oParamsDouble.Add("CStart", StartFinishDefault)
        oParamsDouble.Add("CFinish", StartFinishDefault)
        oParamsLong.Add("CSlope", SlopeDefault)
        oParamsDouble.Add("DStart", StartFinishDefault)
        oParamsDouble.Add("DFinish", StartFinishDefault)
        oParamsLong.Add("DSlope", SlopeDefault)
        oParamsDouble.Add("EStart", StartFinishDefault)
        oParamsDouble.Add("EFinish", StartFinishDefault)
        oParamsLong.Add("ESlope", SlopeDefault)
        oParamsDouble.Add("FStart", StartFinishDefault)
        oParamsDouble.Add("FFinish", StartFinishDefault)
        oParamsLong.Add("FSlope", SlopeDefault)
        oParamsString.Add("StationTable", StationTableDefault)

    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)

        'Execute base class version first
        MyBase.GetOutputParametersImplement(corridorState)

        'Set up your output parameters here, typically values calculated by this subassembly to
        'be used by another subassembly
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        ' Registers the outputs with a placeholder of 1.0; DrawImplement calls the same helper
        ' with the same names and orders to write computed values.
        ParamUpdate_Double(oParamsDouble, "OutputA", 1.0, 100)
        ParamUpdate_Double(oParamsDouble, "OutputB", 1.0, 101)
        ParamUpdate_Double(oParamsDouble, "OutputC", 1.0, 102)
        ParamUpdate_Double(oParamsDouble, "OutputD", 1.0, 103)
        ParamUpdate_Double(oParamsDouble, "OutputE", 1.0, 104)
        ParamUpdate_Double(oParamsDouble, "OutputF", 1.0, 105)

    End Sub

    ''' <summary>
    ''' Adds a double parameter named from Name with spaces removed and an o prefix, marks it as an
    ''' output and picks its display type from words in the name, e.g. OutputA becomes oOutputA
    ''' typed as a distance. Nothing is set if Add returns Nothing.
    ''' </summary>
    Private Sub ParamUpdate_Double(ByRef oParamsDouble As ParamDoubleCollection, ByRef Name As String, ByRef Value As Double, ByRef DisplayOrder As Integer)

        'Update parameter
        Dim oParamD As ParamDouble = Nothing
        oParamD = oParamsDouble.Add("o" + Name.Replace(" ", ""), Value)
        If Not oParamD Is Nothing Then
            oParamD.DisplayName = Name
            oParamD.Access = ParamAccessType.Output
            ' Crossfall is tested first, so a name containing both Crossfall and Slope gets the
            ' Slope type, not RelSlope.
            If Name.Contains("Crossfall") Then
                oParamD.TypeInfo = TypeInfoDouble.Slope
            ElseIf Name.Contains("Slope") Then
                oParamD.TypeInfo = TypeInfoDouble.RelSlope
            Else
                oParamD.TypeInfo = TypeInfoDouble.Distance
            End If
            oParamD.DisplayOrder = DisplayOrder
        End If

    End Sub

    ''' <summary>
    ''' Late-bound read from any parameter collection; any exception during the lookup, such as an
    ''' unknown name, yields vDefault.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object) As Object

        Dim vValue As Object

        'Default to vDefault
        vValue = vDefault
        'Try and get Value, on error use vDefault
        Try
            vValue = oParams.Value(sParamID)
        Catch
            vValue = vDefault
        End Try
        Return vValue

    End Function

    ''' <summary>
    ''' Version-gated read: the collection is queried only when the version is greater than
    ''' dVersionTest, otherwise vDefault is returned untouched.
    ''' </summary>
    Private Function GetParameter(ByVal oParams As Object, ByVal sParamID As String, ByVal vDefault As Object, ByVal sVersion As Double, ByVal dVersionTest As Double) As Object

        Dim vValue As Object

        'Default to vDefault
        vValue = vDefault

        If Val(sVersion) > dVersionTest Then
            'Try and get Value, on error use vDefault
            Try
                vValue = oParams.Value(sParamID)
            Catch
                vValue = vDefault
            End Try
        End If
        Return vValue

    End Function

    ''' <summary>
    ''' Reads all inputs, finds the blend fraction, then for each channel applies blending, table
    ''' override and optional inversion in that order before writing the output. In Layout mode it
    ''' also adds a single two-point link.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        'Get parameter collections
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsLong As ParamLongCollection
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString
        oParamsLong = corridorState.ParamsLong

        'Locals
        Dim SideFactor As Double, [Variant] As Double, EndStation As Double, StartStation As Double
        Dim Version As String = Utilities.GetVersion(corridorState)
        Dim Side As Long
        ' Arrays span 0 to 6 but only indices 1 to 6 are used, index i standing for letter
        ' Chr(Asc("A") + i - 1), e.g. 3 for C.
        Dim AStart(6) As Double, AFinish(6) As Double, ASlope(6) As Long
        Dim ParamValue(6) As Double, TableValue(6) As Double
        Dim Valid(6) As Boolean
        Dim StationTable As String

        'Assign Variables
        Side = GetParameter(oParamsLong, "Side", SideDefault)
        StartStation = GetParameter(oParamsDouble, "StaStart", StationDefault)
        EndStation = GetParameter(oParamsDouble, "StaFinish", StationDefault)
        For i = 1 To 6
            AStart(i) = GetParameter(oParamsDouble, Chr(Asc("A") + i - 1) + "Start", StartFinishDefault)
            AFinish(i) = GetParameter(oParamsDouble, Chr(Asc("A") + i - 1) + "Finish", StartFinishDefault)
            ' Slope flags are read only when Version exceeds 1.01; otherwise they stay 0 and no
            ' output is inverted.
            ASlope(i) = GetParameter(oParamsLong, Chr(Asc("A") + i - 1) + "Slope", SlopeDefault, Val(Version), 1.01)
        Next
        StationTable = GetParameter(oParamsString, "StationTable", StationTableDefault)

        'Calculate Side Factor
        SideFactor = 1.0
        ' Only Side 1 flips the sign; any other value keeps the preview link on the positive x
        ' side.
        If Side = 1 Then SideFactor = -1.0

        'Calculate Variant
        Try
            'If in Layout
            If corridorState.Mode = CorridorMode.Layout Then
                ' Layout mode uses the start values, since the fraction is 0.
                [Variant] = 0.0
            Else
                'Calculate Variant from Stations
                If StartStation = 0.0 And EndStation = 0.0 Then
                    ' Both stations zero means the whole region, e.g. region 0 to 400 at station
                    ' 100 gives 0.25.
                    [Variant] = (corridorState.CurrentStation - corridorState.CurrentRegionStartStation) / (corridorState.CurrentRegionEndStation - corridorState.CurrentRegionStartStation)
                Else
                    ' Inside the given range the fraction is linear, e.g. StaStart 100 and
                    ' StaFinish 200 at station 150 give 0.5; outside it the fraction is held at 0
                    ' before the range and 1 after it.
                    If corridorState.CurrentStation >= StartStation And corridorState.CurrentStation <= EndStation Then
                        [Variant] = (corridorState.CurrentStation - StartStation) / (EndStation - StartStation)
                    Else
                        If corridorState.CurrentStation < StartStation Then
                            [Variant] = 0.0
                        Else
                            [Variant] = 1.0
                        End If
                    End If
                End If
            End If
        Catch
            [Variant] = 0.0
        End Try

        'Get Table Values
        oParamsDouble = corridorState.ParamsDouble
        ' The table is consulted only in Design mode and only for a table ID other than None;
        ' otherwise every Valid entry stays False and nothing is overridden.
        If corridorState.Mode = CorridorMode.Design Then
            If (StationTable <> StationTableDefault) Then
                For i = 1 To 6
                    ' Seed each slot and clear its flag so that only the columns ReadTable
                    ' actually fills are marked valid.
                    TableValue(i) = AStart(i)
                    Valid(i) = False
                Next
                ReadTable(corridorState, StationTable, TableValue, Valid)
            End If
        End If

        'Assign Output Values
        For i = 1 To 6
            'Calculate Output Values
            Try
                ' Blend example: AStart 2, AFinish 4 and fraction 0.5 give 3.
                ParamValue(i) = AStart(i) + [Variant] * (AFinish(i) - AStart(i))
            Catch
                'Set the same as Start Value
                ParamValue(i) = AStart(i)
            End Try
            'Override with Table Values
            If Valid(i) = True Then
                ' A valid table value replaces the blended value outright.
                ParamValue(i) = TableValue(i)
            End If
            'Invert the value if so requested
            If ASlope(i) = 1 Then
                ' Inversion follows the table override, so table values are inverted too, e.g. 3
                ' becomes about 0.333.
                ParamValue(i) = 1.0 / ParamValue(i)
            End If
            'Update Outputs
            ParamUpdate_Double(oParamsDouble, "Output" + Chr(Asc("A") + i - 1), ParamValue(i), 100 + i - 1)
        Next

        'If in Layout, generate a link for assembly property display
        If corridorState.Mode = CorridorMode.Layout Then
            ' Two points, at (0, 0) and (0.5 times SideFactor, 0.5), joined by one unnamed link.
            Dim oPoint(1) As Autodesk.Civil.DatabaseServices.Point
            Dim oPoints As PointCollection = corridorState.Points
            oPoint(0) = oPoints.Add(0.0#, 0.0#, "")
            oPoint(1) = oPoints.Add(0.5 * SideFactor, 0.5, "")
            Dim oLinks As LinkCollection = corridorState.Links
            oLinks.Add(oPoint, "")
        End If

        'No return value required

    End Sub

    ''' <summary>
    ''' Fills tableValues and tableValid from index 1 upward with values interpolated at the current
    ''' station from the table whose handle is sTableID; column k-1 of each row feeds slot k. Slots
    ''' it does not reach keep their incoming values and flags.
    ''' </summary>
    Public Sub ReadTable(corridorState As CorridorState, sTableID As String, tableValues As Double(), tableValid As Boolean())
        Dim leftLookup As Integer
        Dim rightLookup As Integer
        Dim interpolationCount As Integer

        Dim stationTableID As String = sTableID

        Dim SortedListStation As New SortedList(Of Double, String())

        ' The table is reparsed when it is not cached, in Layout mode, or when the current station
        ' is within 0.0001 of the region start, so a pass from the region's start picks up table
        ' edits while later stations reuse the cache.
        If stationDict.ContainsKey(stationTableID).Equals(False) OrElse corridorState.Mode = CorridorMode.Layout OrElse Math.Abs(corridorState.CurrentStation - corridorState.CurrentRegionStartStation) < 0.0001 Then
            ' If reading fails the cache is left unchanged, so any earlier copy of the table is
            ' still used below.
            If Utilities.ReadStationTableData(Utilities.GetEntityFromHandle(stationTableID), SortedListStation) Then
                If stationDict.ContainsKey(stationTableID) Then
                    stationDict(stationTableID) = SortedListStation
                Else
                    stationDict.Add(stationTableID, SortedListStation)
                End If
            End If
        End If


        If stationDict.ContainsKey(stationTableID) Then

            SortedListStation = stationDict(stationTableID)
            ' Column count comes from the first row; the loop below also limits to the length of
            ' each row it uses.
            interpolationCount = SortedListStation.Values(0).Count()

            ' The result is read in complemented form: non-negative is an exact key match,
            ' negative is Not of the index where the station would be inserted.
            Dim stationIndex As Integer = Utilities.BinarySearchIndexOf(SortedListStation.Keys, corridorState.CurrentStation)
            rightLookup = -1

            ' Not 0 is -1, meaning the station precedes the first key, so the first row is used
            ' unchanged.
            If stationIndex = -1 Then
                leftLookup = 0
            ElseIf stationIndex = Not SortedListStation.Keys.Count Then
                leftLookup = SortedListStation.Keys.Count - 1
            ElseIf stationIndex < 0 Then
                ' Between two keys, e.g. keys 100, 200, 300 and station 150 give insertion index
                ' 1, so rows 0 and 1 bracket the station.
                leftLookup = (Not stationIndex) - 1
                rightLookup = Not stationIndex
            Else
                leftLookup = stationIndex
            End If

            ' Exact and clamped cases use one row, which the loop detects by equal indices.
            If rightLookup = -1 Then rightLookup = leftLookup

            ' The upper bound is at most 6 because tableValues spans 0 to 6, and never exceeds the
            ' columns either used row holds.
            For valueIndex As Integer = 1 To Math.Min(Math.Min(interpolationCount, tableValues.Length - 1), Math.Min(SortedListStation.Values(leftLookup).Length, SortedListStation.Values(rightLookup).Length))
                If leftLookup = rightLookup Then
                    tableValues(valueIndex) = CDbl(SortedListStation.Values(leftLookup)(valueIndex - 1))
                Else
                    ' Linear interpolation between the bracketing rows: values 2 at station 100
                    ' and 4 at station 200 give 3 at station 150. CDbl throws if a cell is not
                    ' numeric.
                    tableValues(valueIndex) = CDbl(SortedListStation.Values(leftLookup)(valueIndex - 1)) + ((corridorState.CurrentStation - SortedListStation.Keys(leftLookup)) / (SortedListStation.Keys(rightLookup) - SortedListStation.Keys(leftLookup))) * (CDbl(SortedListStation.Values(rightLookup)(valueIndex - 1)) - CDbl(SortedListStation.Values(leftLookup)(valueIndex - 1)))
                End If
                ' Flag the slot so DrawImplement uses this value in place of the blended one.
                tableValid(valueIndex) = True
            Next
        End If
    End Sub

#End Region

End Class
