Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports PribeNia_Civil_3D_Utilities_2015

''' <summary>The rules the commands rest on: azimuths and the point-to-point modes, RXL cleaning options, the data
''' points filter's format check.</summary>
<Collection("host")>
Public Class RuleTests
    <Fact>
    Public Sub Azimuth_IsClockwiseFromNorthInEachQuadrantAndUnit()
        ' Calc.Azimuth takes the from point, the to point and a unit flag; with flag 1 the result
        ' is degrees clockwise from north, so dx=1, dy=1 gives 45 and dx=1, dy=-1 gives 135. A
        ' point due north gives 0, not 360.
        Assert.Equal({45.0, 135.0, 225.0, 315.0, 0.0}, {Calc.Azimuth(0, 0, 1, 1, 1), Calc.Azimuth(0, 0, 1, -1, 1), Calc.Azimuth(0, 0, -1, -1, 1), Calc.Azimuth(0, 0, -1, 1, 1), Calc.Azimuth(0, 0, 0, 5, 1)})
        ' With flag 0 the same 45-degree bearing comes back in radians, pi/4.
        Assert.Equal(Math.PI / 4, Calc.Azimuth(0, 0, 1, 1, 0), 12)
    End Sub

    <Fact>
    Public Sub ConvertAngle_DmsGradsAndMils()
        ' The second argument names the input unit. In mode 2, 30.5959 is read as packed DD.MMSS:
        ' 30 degrees, 59 minutes and 59 seconds, which is about 30.99972.
        Assert.Equal(30 + 59 / 60 + 59 / 3600, ConvertAngle.toDecimalDegrees(30.5959, 2), 9)
        ' In the packed form the two digits after the point are minutes, so .08 means 8 minutes,
        ' not 0.8 of a degree.
        Assert.Equal(30 + 8 / 60, ConvertAngle.toDecimalDegrees(30.08, 2), 9)
        ' Going the other way, 0.6 of a degree is 36 minutes, which packs to 30.36.
        Assert.Equal(30.36, ConvertAngle.toDegreesMinutesSeconds(30.6, 1), 9)
        Assert.Equal(30.08, ConvertAngle.toDegreesMinutesSeconds(30 + 8 / 60, 1), 9)
        ' Mode 3 reads grads (100 grads is 90 degrees) and mode 4 reads mils (3200 mils is 180
        ' degrees).
        Assert.Equal({90.0, 180.0}, {ConvertAngle.toDecimalDegrees(100, 3), ConvertAngle.toDecimalDegrees(3200, 4)})
        Assert.Equal(100.0, ConvertAngle.toGradians(90, 1), 9)
        ' toMils converts from the given unit, so 100 grads, which is 90 degrees, gives 1600 mils.
        Assert.Equal({3200.0, 1600.0}, {ConvertAngle.toMils(180, 1), ConvertAngle.toMils(100, 3)})
    End Sub

    <Fact>
    Public Sub BothMode_AveragesIncomingAndOutgoingBearings_AutoTurnsTheEnds()
        Open()
        Run("BCROTATEPOINTS")
        Dim f = OpenForm(Of RotatePoints)()
        Ctl(Of RadioButton)(f, "rbBatch").Checked = True
        ' Mode index 3 is the mode that uses both the incoming and the outgoing bearing.
        Ctl(Of ComboBox)(f, "cbMode").SelectedIndex = 3
        ' The first three points by name form the path P1, P2, P3 that the expected bearings below
        ' are based on.
        Dim pts = Objects(Of CogoPoint)().OrderBy(Function(p) p.PointName).Take(3).ToList()
        ' The handles are answered as one selection. The empty string that follows ends the
        ' prompt.
        HostInput.Enqueue(String.Join(" ", pts.Select(Function(p) p.Handle.ToString())), "")
        Click(f, "btnStart")
        Click(f, "btnRotate")
        ' P1->P2 azimuth 135, P2->P3 azimuth 63.43: P2 takes their average, the ends their own segment
        Dim rot = Function(azDeg As Double) ((450 - azDeg) Mod 360) * Math.PI / 180
        Assert.Equal(rot(135), pts(0).MarkerRotation, 9)
        ' The middle point takes the mean bearing (135 + 63.435) / 2 = 99.217 before that mapping.
        Assert.Equal(rot((135 + 63.43494882292201) / 2), pts(1).MarkerRotation, 9)
        Assert.Equal(rot(63.43494882292201), pts(2).MarkerRotation, 9)
        f.Close()
    End Sub

    <Fact>
    Public Sub FixRxl_OptionsChooseWhichOneSidedStationsGo()
        Open()
        ' Each ApplyTemplates entry carries a station and a left and right side with a Type. The
        ' side names, such as T30.000R, tie a station to its TemplateRecord.
        Dim st = Function(sta As String, l As String, r As String) New XElement("ApplyTemplates", New XElement("Station", sta),
            New XElement("LeftSide", New XElement("Type", l), New XElement("Name", "T" & sta & "L")), New XElement("RightSide", New XElement("Type", r), New XElement("Name", "T" & sta & "R")))
        Dim rxl = Path.Combine(Folder, "ramp.rxl")
        Call New XDocument(New XElement("RXL", New XElement("TemplatePositioning", st("10.000", "UserDefined", "UserDefined"), st("20.000", "None", "Interpolate"),
            st("30.000", "None", "UserDefined"), st("40.000", "UserDefined", "Interpolate"), st("50.000", "None", "None")),
            New XElement("TemplateRecord", New XElement("Name", "T30.000R")))).Save(rxl)
        Dim outFile = Path.Combine(Folder, "ramp.clean.rxl")
        If IO.File.Exists(outFile) Then IO.File.Delete(outFile)
        ' the first option (always kept on) and the third (UserDefined + None), not the second; the last station stays as the end
        SaveSetting("ENGTools", "BCFixRXL", "DefaultCleanItem1", "False")
        SaveSetting("ENGTools", "BCFixRXL", "DefaultCleanItem2", "True")
        ' The queued answers go in turn to the open-file dialog, the button choice and the
        ' save-file dialog.
        Dialogs.Answer("file:" & rxl, "Clean File", "file:" & outFile)
        Run("BCFIXRXL")
        Dim x = XDocument.Load(outFile)
        ' Station 20 (None plus Interpolate) and station 30 (None plus UserDefined) are dropped.
        ' Station 40 stays because the second option is off.
        Assert.Equal({"10.000", "40.000", "50.000"}, x.Descendants("ApplyTemplates").Select(Function(e) e.Element("Station").Value))
        Assert.Empty(x.Descendants("TemplateRecord"))
        ' cancelled: no file is written
        IO.File.Delete(outFile)
        Dialogs.Answer("file:" & rxl, "Cancel")
        Run("BCFIXRXL")
        Assert.False(IO.File.Exists(outFile))
    End Sub

    <Fact>
    Public Sub XmlToCsv_RejectsAPointListNotInTriples()
        Open()
        Dim xml = Path.Combine(Folder, "bad.xml")
        ' The point list holds four numbers, so the last triple is incomplete.
        Call New XDocument(New XElement("LandXML", New XElement("Surface", New XElement("DataPoints", New XElement("PntList3D", "100 200 5 101"))))).Save(xml)
        Dialogs.Answer("file:" & xml, "OK")
        Run("BCXMLTOCSV")
        Assert.Contains("improperly formated line", Dialogs.Seen.Last())
        ' The rejection happens before any output is written beside the input file.
        Assert.False(IO.File.Exists(Path.ChangeExtension(xml, ".data_points.nez.csv")))
    End Sub
End Class
