Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

''' <summary>
''' One case per subassembly, drawn by the corridor example in Design mode at station 50 of the test
''' drawing (see Corridor), with points worked out by hand. Offsets and elevations are relative to
''' the origin (offset 0).
''' </summary>
Public Class SubassemblyTests

    <Fact>
    Public Sub BarrierCustomOutlineSitsOnItsTargets()
        Dim engine = NewEngine()
        ' BarrierType 8 is the case whose steps the comment below traces; the offset target 5 and
        ' the elevation target 101, 1 above the origin elevation 100, put the outline's start at
        ' (5, 1) relative to the origin.
        engine.Input.Longs("BarrierType") = "8"
        engine.Input.Doubles("DefaultSlope") = "0"
        engine.Input.OffsetTargets("Barrier Offset") = "5"
        engine.Input.ElevationTargets("Barrier Elevation") = "101"
        Dim cs = Design(engine, "BCBarrier", 50, 100)
        ' Steps -150,0 100,100 50,0 ... in thousandths from (5, 1).
        AssertPoint(cs, 1, 4.85, 1.0) : AssertPoint(cs, 2, 4.95, 1.1) : AssertPoint(cs, 5, 5.15, 1.0)
        ' From the start (5, 1), the step -150,0 gives point 1 at (4.85, 1.0) and the step 100,100
        ' gives point 2 at (4.95, 1.1); the outline is expected to close with six links.
        Assert.Equal(6, cs.Links.Count)
        Assert.Equal("Curb", cs.Shapes(0).Codes(0))
    End Sub

    <Fact>
    Public Sub CurbThenSidewalkTakesTheCurbGravel()
        Dim engine = NewEngine()
        ' The curb is drawn with every input left at its default, so the points asserted below are
        ' the default geometry.
        Dim curb = Design(engine, "BCCurb", 50, 100)
        ' Paved width 1.5 at -2%; subgrade at -0.7 - 0.03 * 2.1 under the curb back.
        AssertPoint(curb, 0, 1.5, -0.03) : AssertPoint(curb, 3, 2.1, 0.095) : AssertPoint(curb, 16, 2.1, -0.763)
        ' The sidewalk attaches at the curb back (point 3) and carries the curb gravel down to it.
        Dim sidewalk = engine.DrawDesign(engine.Create("BCSidewalk"), 50, 2.1, 100.095)
        ' The sidewalk's origin (2.1, 100.095) is curb point 3, (2.1, 0.095) above the elevation
        ' 100. Its points are therefore relative to the curb back, not to the curb's origin.
        AssertPoint(sidewalk, 13, 1.5, 0.03)
        ' The curb subgrade at -0.763 lies at 99.237, which is -0.858 below the sidewalk origin of
        ' 100.095.
        Assert.Equal(-0.763 - 0.095, sidewalk.Points(39).Elevation, 3)
    End Sub

    <Fact>
    Public Sub CutFillCheckFlagsAShoulderAboveGroundForCut()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Existing Surface") = "EG"
        ' EG is 100 at offset 0, so an origin at 99 lies 1 below the ground and produces no
        ' errors.
        Assert.Empty(Design(engine, "BCCutFillCheck", 50, 99).Errors)
        ' At 103 the origin is 3 above the ground. The result must be exactly one kUserMsg1 error
        ' and no points at all.
        Dim high = Design(engine, "BCCutFillCheck", 50, 103)
        Assert.Equal(CorridorError.kUserMsg1, high.Errors.Single.Error)
        Assert.Equal(0, high.Points.Count)
    End Sub

    <Fact>
    Public Sub DitchBackSlopeDaylightsOnTheGround()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Existing Surface") = "EG"
        engine.Input.Longs("BMode") = "1"
        Dim cs = Design(engine, "BCDitch", 50, 99)
        ' These are the subgrade shoulder numbers of the side slope rule: x = 2.727 and elevation
        ' -0.682. Point 7 then lies 1.2 further out and 0.3 lower, which is a fall of 0.25.
        AssertPoint(cs, 6, 0.6 / 0.22, -0.6 - 0.03 * 0.6 / 0.22)
        ' The ditch bottom is (3.927, -0.982). Relative to the origin at 99, ground beyond offset
        ' 5 is 1.5 + 0.2 (x - 5).
        AssertPoint(cs, 7, 0.6 / 0.22 + 1.2, -0.982)
        ' Back slope 1:3 from the ditch bottom meets the ground (1.5 + 0.2 * (x - 5) above the origin) at x = 2.791 / (1/3 - 0.2).
        AssertPoint(cs, 11, 2.79091 / (1 / 3.0 - 0.2), 1.5 + 0.2 * (2.79091 / (1 / 3.0 - 0.2) - 5))
        ' The back slope meets the ground near offset 20.93 at elevation about 4.69. The last link
        ' must carry the Cut code.
        Assert.Contains("Cut", cs.Links.Last.Codes)
    End Sub

    <Fact>
    Public Sub FillDaylightsFromTheSubgradeShoulder()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Existing Surface") = "EG"
        engine.Input.Longs("DMode") = "1"
        ' Relative to the origin at 101, ground up to offset 5 is -1 + 0.1 x. The 0.25 fill slope
        ' through the shoulder (2.727, -0.682) reduces to -0.25 x. The two meet at x = 2.857,
        ' before the break at 5, at elevation -0.714.
        Dim cs = Design(engine, "BCFill", 50, 101)
        ' -0.682 - 0.25 (x - 2.727) = -1 + 0.1 x gives x = 1 / 0.35.
        AssertPoint(cs, 8, 1 / 0.35, -1 + 0.1 / 0.35)
        Assert.Contains("Fill", cs.Links.Last.Codes)
    End Sub

    <Fact>
    Public Sub FollowSurfaceEndsOnTheGround()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Target Surface") = "EG"
        Dim cs = Design(engine, "BCFollowSurface", 50, 100.5)
        ' The origin is at 100.5 and ground at offset 1 is 100.1, so point 2 sits 0.4 below the
        ' origin.
        AssertPoint(cs, 2, 1.0, -0.4)
        Assert.Equal(-0.4, Output(cs, "oSlope"), 6)
    End Sub

    <Fact>
    Public Sub IlcbOutlineFollowsTheCrossSlope()
        Dim cs = Design(NewEngine(), "BCILCB", 50, 100)
        ' The -2% crossfall turned into an angle. Point 4 is 1.5 along the tilted width, about
        ' (1.4997, -0.03). Point 2 is 0.75 along the tilted upright, so its offset is slightly
        ' positive.
        Dim a As Double = Math.Atan(-0.02)
        AssertPoint(cs, 4, 1.5 * Math.Cos(a), 1.5 * Math.Sin(a))
        AssertPoint(cs, 2, -0.75 * Math.Sin(a), 0.75 * Math.Cos(a))
    End Sub

    <Fact>
    Public Sub LaneFollowsSuperelevationAndSteepensTheSubgrade()
        Dim engine = NewEngine()
        engine.Input.Longs("UseSuperelevation") = "4"
        ' The lane's cross slope is interpolated between -2% at station 0 and +4% at station 100,
        ' giving +1% at station 50. Across 3.6, that puts point 1 at 0.036.
        Dim cs = Design(engine, "BCLane", 50, 100)
        ' Right outside lane super -2% at 0, +4% at 100: +1% at 50; the subgrade is held at 3%.
        AssertPoint(cs, 1, 3.6, 0.036) : AssertPoint(cs, 9, 3.6, -0.7 + 0.108)
        Assert.Equal(4, cs.Shapes.Count)
        Assert.Equal(0.03, Output(cs, "oSubgradeCrossfall"), 6)
    End Sub

    <Fact>
    Public Sub LaneRecordsANegativeDepthAndUsesTheDefault()
        Dim engine = NewEngine()
        engine.Input.Doubles("Pave1Depth") = "-0.1"
        Dim cs = Design(engine, "BCLane", 50, 100)
        ' The recorded error names the offending input and is a BadWidth. Point 3 at -0.172 shows
        ' the draw went on with the default depth.
        Assert.Equal("Pave1Depth", cs.Errors.Single.Description)
        Assert.Equal(CorridorError.BadWidth, cs.Errors.Single.Error)
        AssertPoint(cs, 3, 3.6, -0.172)
    End Sub

    <Fact>
    Public Sub LinkSlopesReachTheMarkedPoint()
        Dim engine = NewEngine()
        engine.Input.Strings("MPName") = "MP"
        ' The marked point lies at station 60, Y -8 and elevation 101. That is offset 8 and 1
        ' above the origin, where point 4 must end.
        engine.Input.MarkedPoints("MP") = "60,-8,101"
        Dim cs = Design(engine, "BCLinkSlopes", 50, 100)
        AssertPoint(cs, 4, 8.0, 1.0)
        Assert.Equal(4, cs.Links.Count)
    End Sub

    <Fact>
    Public Sub OverlaySitsOnTheSampledGround()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Target Surface") = "EG"
        engine.Input.Longs("Mode") = "2"
        Dim cs = Design(engine, "BCOverlayMilling", 50, 100)
        ' Ground at offset 3.6 is 100.36. Point 3 sits on it, and point 1 sits 0.1 higher. The
        ' reported crossfall is 0.36 / 3.6 = 0.1.
        AssertPoint(cs, 3, 3.6, 0.36) : AssertPoint(cs, 1, 3.6, 0.46)
        Assert.Equal(0.1, Output(cs, "oOverlayMillingCrossfall"), 6)
    End Sub

    <Fact>
    Public Sub RockCheckFlagsADitchWithoutRockAbove()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Rock Surface") = "ROCK"
        ' ROCK is level at 99.5. An origin at 99 is below it and gives no error, while one at 101
        ' is above it and gives a single AppPartialCrossSection error.
        Assert.Empty(Design(engine, "BCRockCheck", 50, 99).Errors)
        Assert.Equal(CorridorError.AppPartialCrossSection, Design(engine, "BCRockCheck", 50, 101).Errors.Single.Error)
    End Sub

    <Fact>
    Public Sub RockDitchSideSlopeUsesItsSteeperGravelFaces()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Rock Surface") = "ROCK"
        Dim cs = Design(engine, "BCRockDitch", 50, 99)
        ' These are the side slope formulas with 0.5 faces: 0.48 = 0.5 - 0.02 against the Gran2
        ' bottom, and 0.47 = 0.5 - 0.03 against the subgrade.
        AssertPoint(cs, 2, 0.15 / 0.48, -0.15 - 0.02 * 0.15 / 0.48)
        AssertPoint(cs, 6, 0.6 / 0.47, -0.6 - 0.03 * 0.6 / 0.47)
    End Sub

    <Fact>
    Public Sub ShoulderAndShoulderNewDrawTheSame()
        Dim engine = NewEngine()
        ' Point 1 is 1.5 at -2% (-0.03). Point 5 is 2.0 at -2% less 0.1 (-0.14). Point 11 is -0.7
        ' less 3% of 2.0 (-0.76).
        Dim cs = Design(engine, "BCShoulder", 50, 100)
        ' Pavement 1.5 at -2%; the gravel shoulder to 2.0 continues the pavement bottom (-0.1).
        AssertPoint(cs, 1, 1.5, -0.03) : AssertPoint(cs, 5, 2.0, -0.14) : AssertPoint(cs, 11, 2.0, -0.76)
        Dim other = Design(engine, "BCShoulderNew", 50, 100)
        ' The elevations are compared point by point, so a different point count also fails the
        ' test.
        Assert.Equal(cs.Points.Select(Function(p) p.Elevation), other.Points.Select(Function(p) p.Elevation))
    End Sub

    <Fact>
    Public Sub StrippingFollowsTheGroundThroughItsBreak()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Target Surface OG") = "EG"
        engine.Input.OffsetTargets("Offset 1") = "-5"
        engine.Input.OffsetTargets("Offset 2") = "10"
        engine.Input.Doubles("Depth1P") = "-0.3"
        engine.Input.Doubles("Depth2P") = "-0.3"
        Dim cs = Design(engine, "BCStripping", 50, 100)
        ' Relative to 100, ground is -0.5 at offset -5, 0 at 0, 0.5 at the break at 5 and 1.5 at
        ' 10. With the 0.3 depth, the points land at -0.8, -0.3, 0.2 and 1.2.
        AssertPoint(cs, 0, -5, -0.8) : AssertPoint(cs, 1, 0, -0.3) : AssertPoint(cs, 2, 10, 1.2) : AssertPoint(cs, 3, 5, 0.2)
    End Sub

    <Fact>
    Public Sub VaryOverRegionInterpolatesAndReadsTheStationTable()
        Dim engine = NewEngine()
        engine.Input.Doubles("AStart") = "2"
        engine.Input.Doubles("AFinish") = "4"
        ' No range given: across the region 0 to 200.
        Assert.Equal(2.5, Output(Design(engine, "BCVaryOverRegion", 50, 100), "oOutputA"), 9)
        engine.Input.Strings("StationTable") = TableHandle
        Dim cs = Design(engine, "BCVaryOverRegion", 60, 100)
        ' The table rows are 40 (A 2, B 10) and 80 (A 4, B 20). Station 60 lies halfway between
        ' them and gives A 3 and B 15.
        Assert.Equal(3.0, Output(cs, "oOutputA"), 9) : Assert.Equal(15.0, Output(cs, "oOutputB"), 9)
        ' Station 100 lies past the last row, so B holds that row's 20.
        Assert.Equal(20.0, Output(Design(engine, "BCVaryOverRegion", 100, 100), "oOutputB"), 9)
    End Sub

    <Fact>
    Public Sub CurbAtZeroWidthWithACurbElevationTargetKeepsTheDefaultCrossfall()
        Dim engine = NewEngine()
        engine.Input.Doubles("Width") = "0"
        engine.Input.ElevationTargets("Curb Elevation") = "100.2"
        Dim cs = Design(engine, "BCCurb", 50, 100)
        ' No paved width to divide by: the curb sits on the origin and the gutter falls 0.025.
        AssertPoint(cs, 0, 0, 0) : AssertPoint(cs, 1, 0.4, -0.025)
        ' With zero width, the reported gravel crossfall stays at the default -0.02.
        Assert.Equal(-0.02, Output(cs, "oGravelsCrossfall"), 6)
    End Sub

    <Fact>
    Public Sub CurbSubgradeTargetDeepensPave2WhenItIsTheDeepestLayer()
        Dim engine = NewEngine()
        engine.Input.Doubles("Pave2Depth") = "0.05"
        engine.Input.Doubles("Gran1Depth") = "0"
        engine.Input.Doubles("Gran2Depth") = "0"
        engine.Input.Doubles("Gran3Depth") = "0"
        engine.Input.ElevationTargets("Subgrade Inside Elevation") = "99.5"
        Dim cs = Design(engine, "BCCurb", 50, 100)
        ' Pave1 0.1 and Pave2 0.4 reach the subgrade target 0.5 below the origin.
        AssertPoint(cs, 9, 0, -0.5)
    End Sub

    <Fact>
    Public Sub FillKeepsItsHiddenPointsWhenTheClearZoneDoesNotFit()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Existing Surface") = "EG"
        engine.Input.Longs("DMode") = "2"
        engine.Input.Longs("CZExtend") = "1"
        engine.Input.Doubles("CZWidth") = "0"
        engine.Input.Doubles("CZStart") = "0"
        Dim cs = Design(engine, "BCFill", 50, 101)
        ' Points 8, 9 and 10 all sit hidden on the shoulder edge, as in the other branches.
        Assert.Equal(10, cs.Points.Count)
        ' The point count stays at 10 even though the clear zone has zero width and start.
        Assert.True(cs.Points(7).IsHidden)
    End Sub

    <Fact>
    Public Sub FollowSurfaceStartsAtTheMarkedPoint()
        Dim engine = NewEngine()
        engine.Input.Surfaces("Target Surface") = "EG"
        engine.Input.Strings("MPNameA") = "MP"
        engine.Input.MarkedPoints("MP") = "60,-3,101.7"
        Dim cs = Design(engine, "BCFollowSurface", 50, 100.5)
        ' The marked point lies at offset 3 and elevation 101.7. Against the origin at 100.5, that
        ' is 1.2 up, where point 1 must be.
        AssertPoint(cs, 1, 3.0, 1.2)
    End Sub

    <Fact>
    Public Sub IlcbTableTakesTheNearestStationBefore()
        Dim engine = NewEngine()
        ' Station keys 90 and 100 sort as text with 100 first; at 120 the row of 100 (2 rows, 3 columns) applies.
        engine.Input.Strings("StationTable") = AddTable(engine, 2, {"Station", "A", "90", "1,1", "100", "2,3"})
        ' At 95 the row of 90 applies, and its 1,1 yields one shape; the row of 100 at 120 yields
        ' 2 × 3 = 6.
        Assert.Equal(1, Design(engine, "BCILCB", 95, 100).Shapes.Count)
        Assert.Equal(6, Design(engine, "BCILCB", 120, 100).Shapes.Count)
    End Sub

    <Fact>
    Public Sub RockDitchFlatBackslopeDaylightsOutwardOnTheLeft()
        Dim engine = NewEngine()
        engine.Input.Longs("Side") = "1"
        engine.Input.Longs("BMode") = "1"
        engine.Input.Doubles("BKS") = "0"
        ' DrawLayout is given no station or elevation, unlike the Design cases above. The left
        ' side puts the daylight at a negative offset.
        Dim cs = engine.DrawLayout(engine.Create("BCRockDitch"))
        ' The daylight lies 2.5 beyond the ditch bottom at -3.
        AssertPoint(cs, 10, -5.5, -1.5)
    End Sub

    <Fact>
    Public Sub StrippingRegistersAllItsTargetsAfterADrawWithTwoOffsets()
        Dim engine = NewEngine()
        engine.Input.Longs("NumberOffsets") = "2"
        engine.DrawLayout(engine.Create("BCStripping"))
        ' The names are read from a second, newly created instance after the draw with
        ' NumberOffsets 2. They must still include the fifth offset and elevation targets.
        Dim names = engine.LogicalNames(engine.Create("BCStripping")).ParamsLong.Select(Function(p) p.Name).ToList()
        Assert.Contains("Offset 5", names)
        Assert.Contains("Elevation 5", names)
    End Sub

    <Fact>
    Public Sub VaryOverRegionReadsATableWiderThanSixValues()
        Dim engine = NewEngine()
        engine.Input.Strings("StationTable") = AddTable(engine, 8, {"Station", "A", "B", "C", "D", "E", "F", "G", "0+040", "1", "2", "3", "4", "5", "6", "7"})
        Dim cs = Design(engine, "BCVaryOverRegion", 60, 100)
        ' The one row, at 40, applies at 60 and carries seven values, A to G. F is the sixth of
        ' them, 6.
        Assert.Equal(6.0, Output(cs, "oOutputF"), 9)
    End Sub

    ''' <summary>Adds a table of the given cells, row by row, to the engine's drawing and returns its handle.</summary>
    Private Function AddTable(engine As CorridorRunner.CorridorEngine, columns As Integer, cells As String()) As String
        Dim table As New Autodesk.AutoCAD.DatabaseServices.Table
        ' The row count is cells.Length \ columns, so the cells are expected to fill whole rows.
        table.SetSize(cells.Length \ columns, columns)
        For i As Integer = 0 To cells.Length - 1
            ' Cells fill row by row. With 2 columns, cell 3 ("1,1") lands in row 1, column 1.
            table.Cells(i \ columns, i Mod columns).TextString = cells(i)
        Next
        ' The table goes into the current space of the engine's own drawing, so its handle
        ' resolves in the drawing the subassemblies read.
        Dim modelSpace As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = engine.Drawing.CurrentSpaceId.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
        modelSpace.AppendEntity(table)
        ' The handle is returned as hexadecimal text, the same form Corridor keeps in TableHandle.
        Return table.Handle.Value.ToString("X")
    End Function

End Class
