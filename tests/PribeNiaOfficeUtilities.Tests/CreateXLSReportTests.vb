Imports System.Reflection
Imports PribeNia_Office_Utilities

''' <summary>The report dialog's jobs, run through the form's own handlers, with the Excel stand-in.</summary>
Public Class CreateXLSReportTests

    ''' <summary>
    ''' {0} is filled with the CrossSect elements. From the project path the report tests expect
    ''' Road12 as the project and Road12 EW as the drawing.
    ''' </summary>
    Private Const Xml As String = "<AeccEarthworkXML><Project name=""C:\Jobs\Road12\DesignModel\Road12 EW.dwg""/>" &
        "<Alignment name=""Main CL""><CrossSects name=""SLG-1""><MaterialList><Material name=""Cut""/><Material name=""Fill""/></MaterialList>{0}" &
        "</CrossSects></Alignment></AeccEarthworkXML>"
    ''' <summary>
    ''' Four stations are written in different forms (1000, 1+020.00, 1040.5 and 1060) to exercise
    ''' station formatting. Each station's volume is its cumVolume minus the one before, for example
    ''' Cut 515 - 265 = 250.
    ''' </summary>
    Private Const Stations As String =
        "<CrossSect sta=""1000""><MaterialCrossSects><MaterialCrossSect name=""Cut"" area=""12.5"" volume=""0"" cumVolume=""0""/><MaterialCrossSect name=""Fill"" area=""3"" volume=""0"" cumVolume=""0""/></MaterialCrossSects></CrossSect>" &
        "<CrossSect sta=""1+020.00""><MaterialCrossSects><MaterialCrossSect name=""Cut"" area=""14"" volume=""265"" cumVolume=""265""/><MaterialCrossSect name=""Fill"" area=""2"" volume=""50"" cumVolume=""50""/></MaterialCrossSects></CrossSect>" &
        "<CrossSect sta=""1040.5""><MaterialCrossSects><MaterialCrossSect name=""Cut"" area=""10"" volume=""250"" cumVolume=""515""/><MaterialCrossSect name=""Fill"" area=""4"" volume=""60"" cumVolume=""110""/></MaterialCrossSects></CrossSect>" &
        "<CrossSect sta=""1060""><MaterialCrossSects><MaterialCrossSect name=""Cut"" area=""8"" volume=""180"" cumVolume=""695""/><MaterialCrossSect name=""Fill"" area=""6"" volume=""100"" cumVolume=""210""/></MaterialCrossSects></CrossSect>"

    ''' <summary>Writes EarthWorkTemp.xml into a fresh folder named by Temp, opens the dialog (Load reads the file).</summary>
    Private Shared Function Open(stationXml As String) As CreateXLSReport
        ' A GUID-named folder keeps each test's EarthWorkTemp.xml apart from the others.
        Dim dir = Path.Combine(Path.GetTempPath(), "ew-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "EarthWorkTemp.xml"), String.Format(Xml, stationXml))
        ' Setting the process's Temp variable points the form at this folder.
        ' Without_the_file_no_report_is_created later reads the same folder back through
        ' Environ("Temp").
        Environment.SetEnvironmentVariable("Temp", dir)
        Dim f As New CreateXLSReport()
        ' Show runs the form's Load handler, which reads the file and fills the station list.
        f.Show()
        Return f
    End Function

    Private Shared Function Ctl(Of T)(f As CreateXLSReport, name As String) As T
        ' Looks up controls as non-public instance properties. An unknown name makes GetProperty
        ' return Nothing, so this line throws.
        Return CType(GetType(CreateXLSReport).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), T)
    End Function

    Private Shared Function Items(f As CreateXLSReport) As String()
        Return Ctl(Of ListBox)(f, "lbStations").Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
    End Function

    ''' <summary>Clicks Create Report and reads back the Material Report sheet the shown workbook was written to.</summary>
    Private Shared Function CreateReport(f As CreateXLSReport) As String()
        ' Going one second back allows for timestamp resolution, so a file written within the same
        ' second as the click is still found.
        Dim started = DateTime.Now.AddSeconds(-1)
        Ctl(Of Button)(f, "btnCreate").PerformClick()
        ' Takes the newest Material Report CSV written since the click in the ExcelStandIn temp
        ' folder. Last throws if no such file was written.
        Dim csv = New DirectoryInfo(Path.Combine(Path.GetTempPath(), "ExcelStandIn")).GetFiles("* - Material Report.csv").
            Where(Function(x) x.LastWriteTime >= started).OrderBy(Function(x) x.LastWriteTime).Last()
        Return File.ReadAllLines(csv.FullName)
    End Function

    <Fact>
    Public Sub Load_and_Refresh_list_the_stations_formatted()
        Using f = Open(Stations)
            ' Entries are padded in the list, so they are trimmed before comparing. 1+020.00 keeps
            ' its two decimals while the other stations get three.
            Assert.Equal({"10+00.000", "10+20.00", "10+40.500", "10+60.000"}, Items(f).Select(Function(s) s.Trim()).ToArray())
            ' Each list entry is 36 characters wide before trimming.
            Assert.Equal(36, Items(f)(0).Length)
            Assert.Equal("EarthWorkTemp.xml", Ctl(Of Label)(f, "lblFile").Text)
            ' Clearing the list and then clicking Refresh shows the list is rebuilt from the file.
            Ctl(Of ListBox)(f, "lbStations").Items.Clear()
            Ctl(Of Button)(f, "btnRefresh").PerformClick()
            Assert.Equal(4, Items(f).Length)
        End Using
    End Sub

    <Fact>
    Public Sub First_and_Last_remove_the_stations_above_and_below_the_selection()
        Using f = Open(Stations)
            Dim lb = Ctl(Of ListBox)(f, "lbStations")
            ' First with index 1 removes 10+00.000 above the selection. The list then shifts so
            ' index 1 is 10+40.500, and Last removes 10+60.000 below it.
            lb.SelectedIndex = 1
            Ctl(Of Button)(f, "btnFirst").PerformClick()
            lb.SelectedIndex = 1
            Ctl(Of Button)(f, "btnLast").PerformClick()
            Assert.Equal({"10+20.00", "10+40.500"}, Items(f).Select(Function(s) s.Trim()).ToArray())
            ' The selection stays on index 1 after both removals.
            Assert.Equal(1, lb.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub Create_Report_fills_the_template_with_the_listed_stations_and_a_running_total()
        Using f = Open(Stations)
            Dim lb = Ctl(Of ListBox)(f, "lbStations")
            ' Dropping 10+00.000 makes 10+20.00 the first listed station.
            lb.SelectedIndex = 1
            Ctl(Of Button)(f, "btnFirst").PerformClick()
            ' The Cut total runs 0, 250, then 250 + 180 = 430, and the Fill total runs 0, 60, then
            ' 60 + 100 = 160. The 265 and 50 stored on the first listed station are left out.
            Dim rows = CreateReport(f)
            ' StartsWith is used because the Project and Drawing rows carry further cells after
            ' the value.
            Assert.StartsWith("Project:,Road12,", rows(2))
            Assert.StartsWith("Drawing:,Road12 EW,", rows(3))
            Assert.Equal("Alignment:,Main CL,Sample Line Group:,SLG-1,", rows(4))
            ' First and Last Station are the two ends of the shortened list.
            Assert.Equal("First Station:,10+20.00,Last Station:,10+60.000,", rows(5))
            ' The running total starts at 0 on the first listed station and adds up the volumes after it.
            Assert.Equal({"10+20.00,Cut,14.00,0.00,0.00", ",Fill,2.00,0.00,0.00",
                          "10+40.500,Cut,10.00,250.00,250.00", ",Fill,4.00,60.00,60.00",
                          "10+60.000,Cut,8.00,180.00,430.00", ",Fill,6.00,100.00,160.00"}, rows.Skip(7).ToArray())
            Assert.Equal("Viewing Excel report ...", Ctl(Of Label)(f, "lblStatus").Text)
        End Using
    End Sub

    <Fact>
    Public Sub An_empty_station_list_gives_a_report_without_stations()
        ' An empty station string leaves CrossSects holding only its MaterialList.
        Using f = Open("")
            Assert.Empty(Items(f))
            ' First is clicked on an empty list with nothing selected, and Create Report is still
            ' clicked after it.
            Ctl(Of Button)(f, "btnFirst").PerformClick()
            Dim rows = CreateReport(f)
            Assert.Equal("First Station:,,Last Station:,,", rows(5))
            ' The report has only the seven header rows, with empty first and last station cells.
            Assert.Equal(7, rows.Length)
        End Using
    End Sub

    <Fact>
    Public Sub Without_the_file_no_report_is_created()
        Using f = Open(Stations)
            ' Deleting the file after Load leaves the list filled. Refresh then marks the file as
            ' not found.
            File.Delete(Path.Combine(Environ("Temp"), "EarthWorkTemp.xml"))
            Ctl(Of Button)(f, "btnRefresh").PerformClick()
            Assert.Equal("EarthWorkTemp.xml (file not found)", Ctl(Of Label)(f, "lblFile").Text)
            Ctl(Of Button)(f, "btnCreate").PerformClick()
            ' With the file gone, Create Report only sets this status.
            Assert.Equal("No report created", Ctl(Of Label)(f, "lblStatus").Text)
        End Using
    End Sub

    <Theory>
    <InlineData("1234.5678", "12+34.568")>
    <InlineData("5", "0+05.000")>
    <InlineData("1+234.50", "12+34.50")>
    <InlineData("+123.4", "01+23.4")>
    <InlineData("12+34.50", "12+34.50")>
    Public Sub Stations_are_formatted_with_the_plus_two_digits_before_the_decimal_point(sta As String, expected As String)
        Using f As New CreateXLSReport()
            ' FmtStation is private, so it is invoked by reflection on a form that is never shown.
            ' For example, "1234.5678" rounds to three decimals and splits as 12+34.568, and "5"
            ' pads to 0+05.000. "1+234.50" moves the plus two digits left of the point and keeps
            ' two decimals, and "+123.4" becomes 01+23.4.
            Assert.Equal(expected, GetType(CreateXLSReport).GetMethod("FmtStation", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {sta}))
        End Using
    End Sub

End Class
