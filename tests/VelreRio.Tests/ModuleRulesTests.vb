Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports VelreRio
Imports VelreRio.BCCommon

''' <summary>The rules the subassemblies rest on: intersection, side slope, codes, subgrade crossfall, tables.</summary>
Public Class ModuleRulesTests

    <Fact>
    Public Sub IntersectExtendsOnlyTheLinesItMay()
        Dim x, y As Double
        ' (0,0)-(1,1) against the vertical (2,0)-(2,1): the lines meet at (2,2), past both segments.
        Assert.True(Intersect(0, 0, 1, 1, 2, 0, 2, 1, x, y, ExtensionType.kBoth))
        Assert.Equal(2.0, x, 9) : Assert.Equal(2.0, y, 9)
        Assert.False(Intersect(0, 0, 1, 1, 2, 0, 2, 1, x, y, ExtensionType.kFirst))
        Assert.False(Intersect(0, 0, 1, 1, 2, 0, 2, 1, x, y, ExtensionType.kSecond))
        ' kFirst: the first line is extended to the second segment, which reaches y = 3.
        Assert.True(Intersect(0, 0, 1, 1, 2, 0, 2, 3, x, y, ExtensionType.kFirst))
        ' kSecond: the second line (y = 0.5) is extended back to the first segment.
        Assert.True(Intersect(0, 0, 1, 1, 3, 0.5, 2, 0.5, x, y, ExtensionType.kSecond))
        Assert.Equal(0.5, x, 9)
        Assert.False(Intersect(0, 0, 1, 1, 0, 1, 1, 2, x, y, ExtensionType.kBoth))
    End Sub

    <Fact>
    Public Sub SideSlopeCalcPlacesTheGranularFaceAndCutsItVertically()
        Dim offs(10) As Double, elevs(10) As Double
        ' Gran12S 0.25 meets the Gran2 bottom (-0.3 - 0.02x) at x = 0.3 / 0.23; Gran3S 0.25 from there meets
        ' the subgrade (-0.6 - 0.03x) at x = 0.6 / 0.22.
        SideSlopeCalc(offs, elevs, 0.15, 0.15, 0.3, 0.0, 1.0, -0.02, 0.25, 0.25, -0.03, False)
        Assert.Equal(0.15 / 0.23, offs(3), 6) : Assert.Equal(-0.15 - 0.02 * 0.15 / 0.23, elevs(3), 6)
        Assert.Equal(0.3 / 0.23, offs(5), 6) : Assert.Equal(-0.3 - 0.02 * 0.3 / 0.23, elevs(5), 6)
        Assert.Equal(0.6 / 0.22, offs(7), 6) : Assert.Equal(-0.6 - 0.03 * 0.6 / 0.22, elevs(7), 6)
        Assert.Equal(-0.6, elevs(6), 9)
        ' Left side mirrors; a vertical cut at 2 pulls the subgrade shoulder back to offset 2.
        SideSlopeCalc(offs, elevs, 0.15, 0.15, 0.3, 2.0, -1.0, -0.02, 0.25, 0.25, -0.03, False)
        Assert.Equal(-2.0, offs(7), 9) : Assert.Equal(-0.66, elevs(7), 9)
        ' Without Gran3 the Gran2 bottom follows the subgrade slope and point 7 sits on point 5.
        SideSlopeCalc(offs, elevs, 0.15, 0.15, 0.0, 0.0, 1.0, -0.02, 0.25, 0.25, -0.03, False)
        Assert.Equal(0.3 / 0.22, offs(5), 6) : Assert.Equal(offs(5), offs(7), 9)
    End Sub

    <Fact>
    Public Sub LaneCodesNameSurfacesMaterialsAndPoints()
        SetBCLaneCodes()
        Assert.Equal("Gran1", GetBCLaneCodes(bcSurfaceType.kGran1, bcCodesType.kSurface))
        Assert.Equal("Pave2", GetBCLaneCodes(bcSurfaceType.kPave2, bcCodesType.kMaterial))
        Assert.Equal("", GetBCLaneCodes(bcSurfaceType.kTop, bcCodesType.kMaterial))
        Assert.Equal("PSS_Top", GetBCLaneCodes(bcSurfaceType.kTop, bcCodesType.kPSS))
        Assert.Equal("Gutter_Top", GetBCLaneCodes(bcSurfaceType.kTop, CType(22, bcCodesType)))
        Assert.Equal("", GetBCLaneCodes(bcSurfaceType.kTop, CType(0, bcCodesType)))
        Assert.Equal(31, EnumMax(GetType(bcCodesType)))
    End Sub

    <Fact>
    Public Sub SubgradeCrossfallFollowsItsType()
        Dim cs As New CorridorState
        Dim type As bcSubgradeSuperType = bcSubgradeSuperType.kMinimum
        ' The lane's -2% is steepened to the default -3%; a steeper +4% superelevation stays.
        Assert.Equal(-0.03, GetSubgradeSuper(type, 0, -0.02, -0.03, -0.02, Nothing, 0, cs, Nothing, "T"), 9)
        Assert.Equal(0.04, GetSubgradeSuper(type, 0, 0.04, -0.03, -0.02, Nothing, 0, cs, Nothing, "T"), 9)
        type = bcSubgradeSuperType.kLaneSlope
        Assert.Equal(-0.02, GetSubgradeSuper(type, 0, -0.02, -0.03, -0.02, Nothing, 0, cs, Nothing, "T"), 9)
        ' The alignment type without an alignment falls back to the minimum and says so.
        type = bcSubgradeSuperType.kAlignment
        Assert.Equal(-0.03, GetSubgradeSuper(type, 4, -0.02, -0.03, -0.02, Nothing, 0, cs, Nothing, "T"), 9)
        Assert.Equal(bcSubgradeSuperType.kMinimum, type)
        Assert.Single(cs.Errors)
    End Sub

    <Fact>
    Public Sub SurfaceIsSampledAlongTheSection()
        Dim db As Database = Corridor.MakeDrawing()
        Dim tm = db.TransactionManager
        Dim eg As ObjectId = db.AllObjects.OfType(Of TinSurface).First(Function(s) s.Name = "EG").ObjectId
        Dim cl As ObjectId = db.AllObjects.OfType(Of Alignment).First().ObjectId
        Dim z As Double
        Assert.True(Utilities.CalcElevationOnSurface(tm, eg, cl, 50, 15, z))
        Assert.Equal(102.5, z, 9)
        Assert.False(Utilities.CalcElevationOnSurface(tm, eg, cl, 50, 50, z))
        ' Relative to an origin at offset 1, elevation 100: the ends and the break at offset 5.
        Dim xs(0) As Double, ys(0) As Double
        Assert.True(Utilities.CalcPointsOnSurface(tm, eg, cl, 50, -1, 9, New PointInMem(50, 1, 100), xs, ys, 0.01))
        Assert.Equal({0.0, -1, 4, 9}, xs.Select(Function(v) Math.Round(v, 6)))
        Assert.Equal({0.0, 0, 0.5, 1.5}, ys.Select(Function(v) Math.Round(v, 6)))
        Dim x As Double
        Assert.True(Utilities.CalcLastPointOnSurface(tm, eg, cl, 50, 0, 60, z, x))
        Assert.Equal(40.0, x, 6) : Assert.Equal(107.5, z, 6)
        ' A line from (0, 99) rising 0.5 meets 100 + 0.1 x at x = 2.5; a level one never does.
        Dim cs As New CorridorState
        Dim hit = cs.IntersectSurface(eg, cl, New PointInMem(50, 0, 99), True, 0.5)
        Assert.Equal(2.5, hit.Offset, 6) : Assert.Equal(100.25, hit.Elevation, 6)
        Assert.Null(cs.IntersectSurface(eg, cl, New PointInMem(50, 0, 99), True, 0.0))
    End Sub

    <Fact>
    Public Sub StationTableIsReadAndSearched()
        Dim db As New Database(True, True)
        HostApplicationServices.WorkingDatabase = db
        Dim table As New Table
        table.SetSize(4, 3)
        Dim cells = {"Station", "A", "B", "0+100", "2", "5", "0+200", "4", "6", "layout", "1", "1"}
        For i As Integer = 0 To cells.Length - 1
            table.Cells(i \ 3, i Mod 3).TextString = cells(i)
        Next
        db.AddObject(table, ObjectId.Null)
        Dim rows As SortedList(Of Double, String()) = Nothing
        Assert.True(Utilities.ReadStationTableData(Utilities.GetEntityFromHandle(table.Handle.Value.ToString("X")), rows))
        Assert.Equal({100.0, 200.0}, rows.Keys.ToArray())
        Assert.Equal({"4", "6"}, rows(200.0))
        Assert.Equal(1, Utilities.BinarySearchIndexOf(rows.Keys, 200.0))
        Assert.Equal(Not 1, Utilities.BinarySearchIndexOf(rows.Keys, 150.0))
        Assert.Equal(Not 2, Utilities.BinarySearchIndexOf(rows.Keys, 250.0))
        Dim keyed As SortedList(Of String, String()) = Nothing
        Assert.True(Utilities.ReadTableData(table, keyed))
        Assert.Equal({"1", "1"}, keyed("layout"))
        Assert.True(Utilities.RangeContains(Utilities.GetNumbers("P1, 3-5"), 4))
        Assert.False(Utilities.RangeContains(Utilities.GetNumbers("None"), 1))
    End Sub

End Class
