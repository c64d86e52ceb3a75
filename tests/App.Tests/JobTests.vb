Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports PribeNia_Civil_3D_Utilities_2015

''' <summary>One test per command of the plug-in, run through the host runner on the test drawing.</summary>
<Collection("host")>
Public Class JobTests
    ''' <summary>
    ''' Reads the point afresh on each call, so assertions see rotations a command has just written.
    ''' </summary>
    Private Shared Function Point(name As String) As CogoPoint
        Return Objects(Of CogoPoint)().First(Function(p) p.PointName = name)
    End Function
    ''' <summary>
    ''' Handle text of a Civil entity by Name, or of a COGO point by PointName. This text is what
    ''' the tests queue as replies where a command prompts for objects.
    ''' </summary>
    Private Shared Function H(name As String) As String
        Return Objects(Of Autodesk.Civil.DatabaseServices.Entity)().First(Function(e) e.Name = name OrElse (TypeOf e Is CogoPoint AndAlso CType(e, CogoPoint).PointName = name)).Handle.ToString()
    End Function

    <Fact>
    Public Sub RotatePoints_AlignmentPreviousKeywordsAndBatch()
        Open()
        Run("BCROTATEPOINTS")
        ' The rotation form is modeless, so Run returns with it still open and the test drives its
        ' controls directly.
        Dim f = OpenForm(Of RotatePoints)()
        Ctl(Of RadioButton)(f, "rbSingle").Checked = True
        Dim mode = Ctl(Of ComboBox)(f, "cbMode")
        mode.SelectedIndex = 0
        ' alignment mode: pick CL, then P1 (east bearing) and P4 (beyond the alignment: left alone)
        HostInput.Enqueue(H("CL"))
        Click(f, "btnAlign")
        HostInput.Enqueue(H("P1"), H("P4"))
        Click(f, "btnStart")
        ' P1 lies beside CL's east-running first element, so its bearing is 0. P4 (-50,30) lies
        ' before the alignment's start and keeps its default rotation of exactly 0.
        Assert.Equal(0.0, Point("P1").MarkerRotation, 9)
        Assert.Equal(0.0, Point("P4").MarkerRotation)
        ' previous mode with Auto: P1 then P2 (azimuth 135 degrees) turn both; E then turns P1 (the last adjusted) a quarter ccw
        mode.SelectedIndex = 1
        ' P1 (10,5) to P2 (20,-5): Atan2(-10,10) = -π/4, which is normalised to 7π/4, a 135 degree
        ' azimuth.
        HostInput.Enqueue(H("P1"), H("P2"), "E")
        Click(f, "btnStart")
        Assert.Equal(Math.PI * 7 / 4, Point("P2").MarkerRotation, 9)
        ' "E" adds a quarter turn to the last adjusted point. The expected value is the unwrapped
        ' 7π/4 + π/2, not π/4.
        Assert.Equal(Math.PI * 7 / 4 + Math.PI / 2, Point("P1").MarkerRotation, 9)
        ' batch, next mode with Auto: P1 toward P2, P2 toward P3, P3 takes the last bearing
        Ctl(Of RadioButton)(f, "rbBatch").Checked = True
        mode.SelectedIndex = 2
        ' All three handles go in one space-separated reply, and the empty reply ends the
        ' selection.
        HostInput.Enqueue(H("P1") & " " & H("P2") & " " & H("P3"), "")
        Click(f, "btnStart")
        Click(f, "btnRotate")
        Assert.Equal(Math.PI * 7 / 4, Point("P1").MarkerRotation, 9)
        ' P2 (20,-5) to P3 (40,5) gives Atan2(10,20), about 0.4636 radians. P3 has no next point
        ' and repeats that bearing.
        Assert.Equal(Math.Atan2(10, 20), Point("P2").MarkerRotation, 9)
        Assert.Equal(Math.Atan2(10, 20), Point("P3").MarkerRotation, 9)
        ' Closing the form keeps a later OpenForm call from finding this stale instance.
        f.Close()
    End Sub

    <Fact>
    Public Sub CorridorEdit_FillsTheThreeLists()
        Open()
        Run("BCCORRIDOREDIT")
        Dim f = OpenForm(Of CorridorEdit)()
        ' One entry per corridor and baseline, as "corridor | baseline".
        Assert.Equal({"Road | BL1", "Ramp | BL2"}, Ctl(Of ComboBox)(f, "cbCorridor").Items.Cast(Of String)())
        ' Road's two regions both use Typical, yet only one assembly entry is expected.
        Assert.Equal({"R1 | Typical"}, Ctl(Of ComboBox)(f, "cbAssembly").Items.Cast(Of String)())
        Assert.Equal({"Left - LaneOutside", "Right - LaneOutside", "NoSide - Crown"}, Ctl(Of ComboBox)(f, "cbSubassembly").Items.Cast(Of String)())
        f.Close()
    End Sub

    <Fact>
    Public Sub CorridorEdit_BaselinePrefixAndEmptyAssemblyList()
        Dim db = Open().Database
        Using tr = db.TransactionManager.StartTransaction()      ' Road gets BL10 (Wide) beside BL1; Ramp gets BL3 with Typical, listed under Road
            Dim cl = Objects(Of Alignment)().First(Function(a) a.Name = "CL").ObjectId
            Dim wide = CType(tr.GetObject(Assembly.Create(db, "Wide", New Point3d(40, -100, 0)), OpenMode.ForWrite), Assembly)
            wide.AddSubassembly("Shoulder", SubassemblySideType.Left)
            Dim road = Objects(Of Corridor)().First(Function(c) c.Name = "Road")
            ' "BL1" is a prefix of "BL10". The assertions below check that Wide, used only by
            ' BL10, stays out of BL1's assembly list.
            road.Baselines.Add("BL10", cl).BaselineRegions.Add("R1", wide.ObjectId, 0, 50)
            Objects(Of Corridor)().First(Function(c) c.Name = "Ramp").Baselines.Add("BL3", cl).BaselineRegions.Add("R1", Objects(Of Assembly)().First(Function(a) a.Name = "Typical").ObjectId, 0, 50)
            tr.Commit()
        End Using
        Run("BCCORRIDOREDIT")
        Dim f = OpenForm(Of CorridorEdit)()
        Dim corridors = Ctl(Of ComboBox)(f, "cbCorridor")
        ' The first corridor entry is selected initially, and its lists fill from BL1 alone.
        Assert.Equal("Road | BL1", CStr(corridors.SelectedItem))
        Assert.Equal({"R1 | Typical"}, Ctl(Of ComboBox)(f, "cbAssembly").Items.Cast(Of String)())
        corridors.SelectedItem = "Ramp | BL3"
        ' Selecting the Ramp baseline is expected to empty both dependent lists.
        Assert.Empty(Ctl(Of ComboBox)(f, "cbAssembly").Items)
        Assert.Empty(Ctl(Of ComboBox)(f, "cbSubassembly").Items)
        f.Close()
    End Sub

    <Fact>
    Public Sub SetFigureDesc_AllFiguresAndNothingPicked()
        Open()
        Run("BCSETFIGUREDESC")
        Dim f = OpenForm(Of SetFigureDesc)()
        ' nothing picked: the command refuses
        Dialogs.Answer("OK")
        ' An empty reply ends the selection with nothing picked.
        HostInput.Enqueue("")
        Click(f, "btnSelect")
        Click(f, "btnWriteDescription")
        Assert.Contains("No figures are selected", Dialogs.Seen.Last())
        Dialogs.Answer("OK")
        Ctl(Of RadioButton)(f, "rbDrawingAll").Checked = True
        Click(f, "btnWriteDescription")
        Dim d = Objects(Of SurveyFigure)().ToDictionary(Function(x) x.Name, Function(x) x.Description)
        ' Expected descriptions follow the letters of each name: EP1 gives EP, 1BC22 gives BC, and
        ' 123 has no letters and gets ***.
        Assert.Equal("EP", d("EP1")) : Assert.Equal("BC", d("1BC22")) : Assert.Equal("***", d("123"))
        ' The written figures are expected to be left in the pick-first set, all three of them.
        Assert.Equal(3, Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.SelectImplied().Value.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub ListSLGroups_StationsAndOffsets()
        Open()
        Run("BCLISTSLGROUPS")
        Dim f = OpenForm(Of TorvoVex.ListSLGroups)()
        ' Spur has no sample lines, so CL is the only alignment offered.
        Assert.Equal({"CL"}, Ctl(Of ComboBox)(f, "cbAlign").Items.Cast(Of String)())
        Dim rows = Ctl(Of ListView)(f, "lvStations").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text & "/" & i.SubItems(3).Text).ToList()
        ' Columns 2 and 3 are compared. There is one row per sample line, both with the same
        ' widths.
        Assert.Equal({"-15.000/12.000", "-15.000/12.000"}, rows)
        f.Close()
    End Sub

    <Fact>
    Public Sub SavePointRotation_TellsOfItsReplacement()
        Open()
        Dialogs.Answer("OK")
        Run("BCSAVEPOINTROTATION")
        ' Single passes only if exactly one dialog appeared; Open emptied Seen first.
        Assert.Contains("LBLIMPEXP", Dialogs.Seen.Single())
    End Sub

    <Fact>
    Public Sub RenumberFigurePrefixDatabase_SortsAndRenumbers()
        Open()
        ' The figure prefix file is looked for beside the plug-in assembly. It is deleted first so
        ' the first Run reports that it cannot find it.
        Dim dir = Path.Combine(Path.GetDirectoryName(GetType(Main).Assembly.Location), "Source", "Survey")
        Dim file = Path.Combine(dir, "GALDALIA FenteVex Survey.fdb_xdef")
        If IO.File.Exists(file) Then IO.File.Delete(file)
        Dialogs.Answer("OK")
        Run("BCRENUMBERFIGUREPREFIXDATABASE")
        Assert.Contains("Unable to find", Dialogs.Seen.Last())
        Directory.CreateDirectory(dir)
        ' Builds one figure prefix record with fixed fields around the given id and name. Its
        ' layer is "V-" plus the name.
        Dim rec = Function(id As Integer, name As String) New XElement("Record", New XElement("kId", id), New XElement("kRevision", 1), New XElement("kName", name),
            New XElement("kBreakline", "true"), New XElement("kLotLine", "false"), New XElement("kLayer", "V-" & name), New XElement("kStyle", "Standard"), New XElement("kSite", "Survey Site"))
        Call New XDocument(New XElement("Database", rec(7, "EP"), rec(3, "BC"), rec(9, "CL"))).Save(file)
        Dialogs.Answer("OK")
        Run("BCRENUMBERFIGUREPREFIXDATABASE")
        Dim recs = XDocument.Load(Path.Combine(dir, "GALDALIA FenteVex Survey.new.fdb_xdef")).Descendants("Record").ToList()
        ' Records are sorted by name and renumbered from 1, so BC (id 3), CL (id 9) and EP (id 7)
        ' become 1, 2 and 3. Each keeps its own layer.
        Assert.Equal({"1:BC:V-BC", "2:CL:V-CL", "3:EP:V-EP"}, recs.Select(Function(r) r.Element("kId").Value & ":" & r.Element("kName").Value & ":" & r.Element("kLayer").Value))
    End Sub

    <Fact>
    Public Sub UpdateFiguresInSurveyDatabase_PickFirstAndAll()
        Dim doc = Open()
        ' This path lies under the survey working folder that Open set, so opening "Site Survey"
        ' by name finds it.
        Dim sdb = Path.Combine(Folder, "Survey", "Site Survey")
        Directory.CreateDirectory(sdb)
        Call New XDocument(New XElement("SurveyDatabase", New XAttribute("Name", "Site Survey"),
            New XElement("Figure", New XAttribute("ID", 1), New XAttribute("Name", "EP1"), New XAttribute("Description", ""), New XAttribute("Handle", H("EP1"))),
            New XElement("Figure", New XAttribute("ID", 2), New XAttribute("Name", "1BC22"), New XAttribute("Description", ""), New XAttribute("Handle", H("1BC22"))))).Save(Path.Combine(sdb, "Survey.xml"))
        Run("OPENSURVEYDATABASE", "Site Survey")
        Dim ep = Objects(Of SurveyFigure)().First(Function(x) x.Name = "EP1")
        ep.Description = "EDGE"
        ' With EP1 in the pick-first set, only EP1 is expected to be written. 1BC22 keeps its
        ' empty description.
        doc.Editor.SetImpliedSelection({ep.ObjectId})
        Dialogs.Answer("OK", "OK")
        Run("BCUPDATEFIGURESINSDB")
        ' Re-reads the file on each call, so every assertion sees the latest write.
        Dim figs = Function() XDocument.Load(Path.Combine(sdb, "Survey.xml")).Descendants("Figure").ToDictionary(Function(e) e.Attribute("Name").Value, Function(e) e.Attribute("Description").Value)
        Assert.Equal("EDGE", figs()("EP1"))
        Assert.Equal("", figs()("1BC22"))
        Assert.Contains("Survey database has been updated", Dialogs.Seen.Last())
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        Dialogs.Answer("OK", "OK")
        ' With the pick-first set emptied, "AF" and an empty reply answer the prompts. Then 1BC22
        ' is written too, with its drawing description "old" and its four vertices.
        Run("BCUPDATEFIGURESINSDB", "AF", "")
        Assert.Equal("old", figs()("1BC22"))
        Assert.Equal(4, XDocument.Load(Path.Combine(sdb, "Survey.xml")).Descendants("Figure").First(Function(e) e.Attribute("Name").Value = "1BC22").Elements("Point").Count())
    End Sub

    <Fact>
    Public Sub DwgSettings_BackupRestoreSaveAndLoadFile()
        Dim doc = Open()
        Dim s = CivilApplication.ActiveDocument.Settings.DrawingSettings
        s.UnitZoneSettings.CoordinateSystemCode = "UTM83-10"
        s.ApplyTransformSettings = True
        s.TransformationSettings.GridScaleFactor = 0.9996
        ' backup into the drawing, change the drawing, restore the backup, save to the text file
        Dialogs.Answer("click:btnSave", "OK", "click:btnSaveFile", "Yes", "OK", "OK", "Close")
        Run("BCDWGSETTINGS")
        Dim xr = CType(CType(doc.Database.NamedObjectsDictionaryId.GetObject(OpenMode.ForRead), DBDictionary).GetAt("BCTransformationSettings").GetObject(OpenMode.ForRead), Xrecord)
        Assert.Equal(17, xr.Data.AsArray().Length)
        Assert.Equal("UTM83-10", xr.Data.AsArray()(0).Value)
        ' "site.dwg" becomes "site.grid.info.txt". The saved file is expected to hold ZONE= and
        ' GRID_SCALEFACTOR= lines.
        Dim txt = IO.File.ReadAllText(Path.ChangeExtension(DrawingFile, ".grid.info.txt"))
        Assert.Contains("ZONE=UTM83-10", txt) : Assert.Contains("GRID_SCALEFACTOR=0.9996", txt)
        ' Settings are changed after the backup, so a successful restore must bring back 0.9996
        ' and UTM83-10.
        s.TransformationSettings.GridScaleFactor = 1.5
        s.UnitZoneSettings.CoordinateSystemCode = "X"
        Dialogs.Answer("click:btnRestore", "Yes", "OK", "Close")
        Run("BCDWGSETTINGS")
        Assert.Equal(0.9996, s.TransformationSettings.GridScaleFactor)
        Assert.Equal("UTM83-10", s.UnitZoneSettings.CoordinateSystemCode)
        ' The text file is edited to 0.5 so that loading it shows a value different from both
        ' earlier states.
        IO.File.WriteAllText(Path.ChangeExtension(DrawingFile, ".grid.info.txt"), txt.Replace("0.9996", "0.5"))
        Dialogs.Answer("click:btnFile", "file:" & Path.ChangeExtension(DrawingFile, ".grid.info.txt"), "Yes", "OK", "Close")
        Run("BCDWGSETTINGS")
        Assert.Equal(0.5, s.TransformationSettings.GridScaleFactor)
    End Sub

    <Fact>
    Public Sub Lisp_GetAssembliesAndLeaderScale()
        Open()
        Dim rb = CType(HostRunner.CallLisp("GetAssemblies", Nothing), ResultBuffer)
        ' The reply holds assembly names, among them the test assembly.
        Assert.Contains("App.dll", rb.AsArray().Select(Function(t) CStr(t.Value)))
        ' A text plus a double of 5.0 is expected to give True and rewrite the Grade In factor
        ' from 0.100 to 5.
        Assert.True(CBool(HostRunner.CallLisp("VL_BCSETPIVCLEADERSCALE", New ResultBuffer(New TypedValue(CInt(LispDataType.Text), "x"), New TypedValue(CInt(LispDataType.Double), 5.0)))))
        Dim ex = CivilApplication.ActiveDocument.Styles.LabelStyles.ProfileLabelStyles.CurveLabelStyles.Expressions
        Assert.Equal("({Grade In}*5)*(180/PI)", ex.Item("Grade In to Angle (10:1)").ExpressionString)
        ' Without the double the call is expected to return False. The Grade In expression keeps
        ' 5.
        Assert.False(CBool(HostRunner.CallLisp("VL_BCSETPIVCLEADERSCALE", New ResultBuffer(New TypedValue(CInt(LispDataType.Text), "x")))))
        Dialogs.Answer("text:2.5")
        Run("BCSETPIVCLEADERSCALE")
        Assert.Equal("({Grade Out}*2.5)*(180/PI)", ex.Item("Grade Out to Angle (10:1)").ExpressionString)
        ' The scale typed into the input box is expected to be kept as a setting and as the Grade
        ' Out factor.
        Assert.Equal("2.5", GetSetting("ENGTools", "BCPIVCLeaderScale", "DefaultScale", ""))
    End Sub

    <Fact>
    Public Sub FixPointsFor2DExport_StylesBlocksAndSelection()
        Dim doc = Open()
        Dialogs.Answer("OK", "OK")
        Run("BCFIXPOINTSFOR2DEXPORT")
        Dim ls = Objects(Of LabelStyle)().Where(Function(x) x.Kind = "Point").ToDictionary(Function(x) x.Name, Function(x) x.Orientation)
        Assert.Equal(OrientationReferenceType.WorldCoordinateSystem, ls("Elevation"))
        Dim ps = Objects(Of PointStyle)().ToDictionary(Function(x) x.Name, Function(x) x.MarkerSymbolName)
        ' Tree's block TREE is expected to be replaced by TREE-c3d. Manhole already uses MH-c3d
        ' and keeps it; Cross keeps x01.
        Assert.Equal("TREE-c3d", ps("Tree")) : Assert.Equal("MH-c3d", ps("Manhole")) : Assert.Equal("x01", ps("Cross"))
        Dim blocks = Objects(Of BlockTableRecord)().ToDictionary(Function(b) b.Name, Function(b) b)
        ' The new block is annotative and holds a single entity, like the one-circle block it
        ' comes from.
        Assert.Equal(AnnotativeStates.True, blocks("TREE-c3d").Annotative)
        Assert.Single(blocks("TREE-c3d").Cast(Of ObjectId)())
        Assert.Equal(AnnotativeStates.True, blocks("x01").Annotative)
        ' MH, which no style in the drawing names, is expected to stay non-annotative.
        Assert.Equal(AnnotativeStates.False, blocks("MH").Annotative)
        ' All four COGO points are expected to be counted and selected.
        Assert.Contains("4 cogo point(s) found and selected.", Dialogs.Seen.Last())
    End Sub

    <Fact>
    Public Sub FixRxl_CleansLogsAndClosesTheLastStation()
        Open()
        ' Builds one template positioning entry for a station, with left and right side types.
        ' Template names are "T" plus the station plus L or R.
        Dim st = Function(sta As String, l As String, r As String) New XElement("ApplyTemplates", New XElement("Station", sta),
            New XElement("LeftSide", New XElement("Type", l), New XElement("Name", "T" & sta & "L")), New XElement("RightSide", New XElement("Type", r), New XElement("Name", "T" & sta & "R")))
        Dim rxl = Path.Combine(Folder, "road.rxl")
        Call New XDocument(New XElement("RXL", New XElement("TemplatePositioning", st("10.000", "UserDefined", "UserDefined"), st("20.000", "None", "None"),
            st("30.000", "UserDefined", "Interpolate"), st("40.000", "UserDefined", "UserDefined")),
            New XElement("TemplateRecord", New XElement("Name", "T30.000L")))).Save(rxl)
        Dim outFile = Path.Combine(Folder, "road.clean.rxl")
        If IO.File.Exists(outFile) Then IO.File.Delete(outFile)
        ' Turns on the first clean option through the stored setting before the dialog reads it.
        SaveSetting("ENGTools", "BCFixRXL", "DefaultCleanItem1", "True")
        Dialogs.Answer("file:" & rxl, "Clean File", "file:" & outFile)
        Run("BCFIXRXL")
        Dim x = XDocument.Load(outFile)
        ' The None/None entry at 20 and the Interpolate entry at 30 are expected to be dropped. A
        ' closing entry is expected at 40.02000 after the last station.
        Assert.Equal({"10.000", "40.000", "40.02000"}, x.Descendants("ApplyTemplates").Select(Function(e) e.Element("Station").Value))
        ' The template record is expected to be removed too.
        Assert.Empty(x.Descendants("TemplateRecord"))
        Dim log = IO.File.ReadAllText(Path.Combine(Folder, "road.clean.log"))
        ' The log sits beside the output file under the same base name.
        Assert.Contains("Deleted # stations:  2", log)
    End Sub

    <Fact>
    Public Sub XmlToCsv_WritesDataPointsOffBreaklinesAndBoundary()
        Open()
        Dim ns As XNamespace = "http://www.landxml.org/schema/LandXML-1.2"
        Dim xml = Path.Combine(Folder, "tbc.xml")
        ' "tbc.xml" becomes "tbc.data_points.nez.csv". The file is deleted first so the read below
        ' sees only this run's output.
        Dim csv = Path.ChangeExtension(xml, ".data_points.nez.csv")
        If IO.File.Exists(csv) Then IO.File.Delete(csv)
        Call New XDocument(New XElement(ns + "LandXML", New XElement(ns + "Surfaces", New XElement(ns + "Surface",
            New XElement(ns + "Definition", New XElement(ns + "DataPoints", New XElement(ns + "PntList3D", "100 200 5 101 201 6 102 202 7 103 203 8"))),
            New XElement(ns + "SourceData", New XElement(ns + "Breaklines", New XElement(ns + "Breakline", New XElement(ns + "PntList3D", "101 201 6 150 250 9"))),
                New XElement(ns + "Boundaries", New XElement(ns + "Boundary", New XElement(ns + "PntList3D", "103 203 8 160 260 9")))))))).Save(xml)
        Dialogs.Answer("file:" & xml, "OK")
        Run("BCXMLTOCSV")
        ' 101 201 6 lies on the breakline and 103 203 8 lies on the boundary. Only the other two
        ' data points are expected, each as x,y,z.
        Assert.Equal({"100,200,5", "102,202,7"}, IO.File.ReadAllLines(csv))
    End Sub

    <Fact>
    Public Sub XmlToCsv_ExistingCsvProposesTheCsvNotTheSource()
        Open()
        Dim ns As XNamespace = "http://www.landxml.org/schema/LandXML-1.2"
        Dim xml = Path.Combine(Folder, "again.xml")
        Call New XDocument(New XElement(ns + "LandXML", New XElement(ns + "Surfaces", New XElement(ns + "Surface",
            New XElement(ns + "Definition", New XElement(ns + "DataPoints", New XElement(ns + "PntList3D", "100 200 5 101 201 6"))))))).Save(xml)
        ' A CSV already exists under the name the command proposes.
        IO.File.WriteAllText(Path.ChangeExtension(xml, ".data_points.nez.csv"), "old")
        ' the save dialog opens on the proposed name; Save asks before overwriting that file
        Dialogs.Answer("file:" & xml, "Save", "No", "Cancel")
        Run("BCXMLTOCSV")
        ' The overwrite prompt must name the CSV, which shows the save dialog proposed the CSV
        ' rather than the source file.
        Assert.Contains(Dialogs.Seen, Function(t) t.Contains("again.data_points.nez.csv"" already exists"))
        ' The source file must come through unchanged.
        Assert.Equal("100 200 5 101 201 6", XDocument.Load(xml).Descendants(ns + "PntList3D").Single().Value)
    End Sub

    <Fact>
    Public Sub Cancel_ClearsThePickFirstSet()
        Dim doc = Open()
        doc.Editor.SetImpliedSelection({Point("P1").ObjectId})
        Run("BCCancel")
        ' An empty pick-first set makes SelectImplied report Error.
        Assert.Equal(PromptStatus.Error, doc.Editor.SelectImplied().Status)
    End Sub

    <Fact>
    Public Sub AddCutFillLabels_OnFeatureLineOnly()
        Open()
        Dialogs.Answer("text:0.5")
        ' The polyline handle is followed by "*Cancel*" to end the prompt. No label may result on
        ' a 2D polyline.
        Run("BCAddCutFillLabels", Objects(Of Polyline)().First().Handle.ToString(), "*Cancel*")
        Assert.Empty(Objects(Of GeneralSegmentLabel)())
        Dialogs.Answer("text:0.25")
        Run("BCAddCutFillLabels", H("FL1"))
        Dim l = Objects(Of GeneralSegmentLabel)().Single()
        ' The ratio comes from the input box answer.
        Assert.Equal(0.25, l.Ratio)
        Assert.Equal("PR Cut", l.StyleName)
        Assert.Equal(H("FL1"), l.FeatureId.Handle.ToString())
    End Sub

    <Fact>
    Public Sub ToggleXmlCrossSections_YesNoCancel()
        Open()
        Dim x = CivilApplication.ActiveDocument.Settings.LandXMLSettings.Export.AlignmentExport
        Dialogs.Answer("Yes") : Run("BCToggleXMLXS") : Assert.True(x.ExportCrossSections)
        ' Cancel leaves the value set by the previous Yes.
        Dialogs.Answer("Cancel") : Run("BCToggleXMLXS") : Assert.True(x.ExportCrossSections)
        Dialogs.Answer("No") : Run("BCToggleXMLXS") : Assert.False(x.ExportCrossSections)
    End Sub

    <Fact>
    Public Sub FigureLabel_DrawsLabelsThenTogglesOff()
        Dim db = Open().Database
        Using tr = db.TransactionManager.StartTransaction()      ' a figure on an even slope: planar, not flat
            Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim tilt As New SurveyFigure With {.Name = "TILT3"}
            tilt.SetPoints(New Point3dCollection({New Point3d(0, 80, 5), New Point3d(10, 80, 8), New Point3d(20, 90, 6)}))
            CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(tilt)
            tr.Commit()
        End Using
        Run("BCFigureLabel")
        ' The toggle state is shared across tests, so the command runs a second time when the
        ' first run turned labels off.
        If Not FigureLabel.MyDrawOverrule.FigureLabelON Then Run("BCFigureLabel")
        FigureLabel.MyDrawOverrule.FigureLabelON_3DPoly = True
        ' Forces a regeneration and collects the text the draw overrule produced.
        Dim drawn = Autodesk.AutoCAD.GraphicsInterface.Display.Regen().Drawn.OfType(Of MText)().Select(Function(m) m.Contents).ToList()
        Assert.Contains(drawn, Function(c) c.Contains("EP1"))
        Assert.Contains(drawn, Function(c) c.Contains("TILT3"))
        ' Due east reads 90°00'00" as a bearing from north.
        Assert.Contains(drawn, Function(c) c.StartsWith("{\Fromans;90°00'00"""))     ' the 3D polyline's own label: no figure name
        Run("BCFigureLabel")
        ' With labels toggled off, regeneration is expected to draw nothing.
        Assert.Empty(Autodesk.AutoCAD.GraphicsInterface.Display.Regen().Drawn)
    End Sub

    <Fact>
    Public Sub FigureLabel_ElevationNumbersAndArcDelta()
        Dim db = Open().Database
        Using tr = db.TransactionManager.StartTransaction()      ' a line, a quarter arc to the left, a line
            Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim pl As New Polyline
            ' A bulge of tan(π/8) makes a 90 degree arc, because bulge is tan(angle/4). Being
            ' positive, it turns left from (520,0) to (530,10).
            pl.AddVertexAt(0, New Point2d(500, 0), 0, 0, 0) : pl.AddVertexAt(1, New Point2d(520, 0), Math.Tan(Math.PI / 8), 0, 0)
            pl.AddVertexAt(2, New Point2d(530, 10), 0, 0, 0) : pl.AddVertexAt(3, New Point2d(530, 30), 0, 0, 0)
            CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord).AppendEntity(pl)
            tr.Commit()
        End Using
        Run("BCFigureLabel")
        If Not FigureLabel.MyDrawOverrule.FigureLabelON Then Run("BCFigureLabel")
        Try
            FigureLabel.MyDrawOverrule.FigureLabelON_2DPoly = True
            FigureLabel.MyDrawOverrule.FigureLabelPart_Elevations = True
            FigureLabel.MyDrawOverrule.FigureLabelPart_Delta = True
            ' Only text at X ≥ 500 is kept, which leaves out labels of the fixed drawing's
            ' entities.
            Dim drawn = Autodesk.AutoCAD.GraphicsInterface.Display.Regen().Drawn.OfType(Of MText)().Where(Function(m) m.Location.X >= 500).Select(Function(m) m.Contents).ToList()
            ' Each elevation label's vertex number sits between "0.5x;" and "E=". Four vertices
            ' give 1 to 4.
            Dim numbers = drawn.Where(Function(c) c.Contains("E=")).Select(Function(c) c.Substring(c.IndexOf("0.5x;") + 5, c.IndexOf("E=") - c.IndexOf("0.5x;") - 5))
            Assert.Equal({"1", "2", "3", "4"}, numbers)
            ' the quarter arc's delta, truncated to the second as the labels show it: 90°00'00" or 89°59'59"
            Dim delta = drawn.Single(Function(c) c.Contains("Δ=")).Split({"Δ=\H2.0x;"}, StringSplitOptions.None)(1).Split("°"c, "'"c, """"c)
            ' Degrees, minutes and seconds are summed and compared at 0 decimals. 89°59'59"
            ' (89.99972) rounds to 90 and passes.
            Assert.Equal(90.0, CDbl(delta(0)) + CDbl(delta(1)) / 60 + CDbl(delta(2)) / 3600, 0)
        Finally
            ' The flags are reset and the labels toggled off even on failure, so later tests start
            ' without these labels.
            FigureLabel.MyDrawOverrule.FigureLabelON_2DPoly = False
            FigureLabel.MyDrawOverrule.FigureLabelPart_Elevations = False
            FigureLabel.MyDrawOverrule.FigureLabelPart_Delta = False
            Run("BCFigureLabel")
        End Try
    End Sub

    <Fact>
    Public Sub FigureLabelOptions_SavesTheSettings()
        Open()
        Dialogs.Answer("click:btnDefaults", "Close")
        Run("BCFigureLabelOptions")
        ' The defaults are expected to be stored as settings, for example a size of "2.500".
        Assert.Equal("2.500", GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelSIZE", ""))
        Assert.Equal("True", GetSetting("ENGTools", "BCFigureLabel2", "FigureLabelPart_Name", ""))
    End Sub

    <Fact>
    Public Sub SheetSet_TotalSheetsAndRenumber()
        Open()
        ' With every sheet set closed, renumbering must report that none is open.
        Call New ACSMCOMPONENTS20Lib.AcSmSheetSetMgr().CloseAll()
        Dialogs.Answer("OK")
        Run("C3DRRenumberSheets")
        Assert.Contains("No Sheet Set is open", Dialogs.Seen.Last())
        Dim dst = Path.Combine(Folder, "set.dst.xml")
        Call New XDocument(New XElement("SheetSet", New XAttribute("Name", "Set"),
            New XElement("Sheet", New XAttribute("Name", "Cover"), New XAttribute("Number", "9")),
            New XElement("Subset", New XAttribute("Name", "Plans"), New XElement("Sheet", New XAttribute("Name", "P1"), New XAttribute("Number", "")), New XElement("Sheet", New XAttribute("Name", "P2"), New XAttribute("Number", ""))),
            New XElement("Sheet", New XAttribute("Name", "Details"), New XAttribute("Number", "")))).Save(dst)
        Run("OPENSHEETSET", dst)
        ' Sheets inside the Plans subset count too, giving a total of 4.
        Run("C3DRUpdateTotalSheets")
        Run("C3DRRenumberSheets")
        Dim x = XDocument.Load(dst)
        Assert.Equal("4", x.Root.Elements("Property").Single(Function(p) p.Attribute("Name").Value = "TotalSheets").Attribute("Value").Value)
        ' Sheets are numbered 1 to 4 in document order. Cover's "9" is replaced.
        Assert.Equal({"1", "2", "3", "4"}, x.Descendants("Sheet").Select(Function(s) s.Attribute("Number").Value))
        ' Closing the sheet set keeps it from staying open for later tests.
        Call New ACSMCOMPONENTS20Lib.AcSmSheetSetMgr().CloseAll()
    End Sub
End Class
