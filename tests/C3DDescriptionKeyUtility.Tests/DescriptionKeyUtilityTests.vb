Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports C3D_Description_Key_Utility

''' <summary>The utility's jobs, each through the form's own buttons on a stand-in drawing, and the row rules they rest on.</summary>
Public Class DescriptionKeyUtilityTests

    ''' <summary>
    ''' The heading row for a one-set paste, with one title for each of the 24 key columns.
    ''' </summary>
    Private Const Header24 As String = "CODE|STYLE|OVERRIDE YES/NO|POINT LABEL STYLE|OVERRIDE YES/NO|FORMAT|LAYER|OVERRIDE YES/NO|SCALE PARAMETER|OVERRIDE YES/NO|FIXED SCALE FACTOR|OVERRIDE YES/NO|USE DWG SCALE|APPLY TO X-Y|APPLY TO Z|MARKER ROTATE PARAMETER|OVERRIDE YES/NO|MARKER FIXED ROTATION|OVERRIDE YES/NO|LABEL ROTATE PARAMETER|OVERRIDE YES/NO|LABEL FIXED ROTATION|OVERRIDE YES/NO|ROTATE CLOCKWISE"
    ''' <summary>
    ''' A full BH* row that overrides style, label style, layer and scale. Its marker rotation is
    ''' 45, which is pi/4 in degrees, and its last column is No, which later reads back as
    ''' counterclockwise.
    ''' </summary>
    Private Const BoreRow As String = "BH*|Geotech Marker|Yes|Elev Only|Yes|$* BORE|V-TOPO-BORE|Yes|1|No|1.5|Yes|Yes|No|No|2|No|45|Yes|2|No|0|No|No"
    ''' <summary>
    ''' The heading row for a figure prefix paste: name, two Yes/No flags, layer, style and site.
    ''' </summary>
    Private Const GeoFigRows As String = "NAME|BREAKLINE|LOTLINE|LAYER|STYLE|SITE"

    ''' <summary>
    ''' Builds a 24-column data row. Column 9 (parameter 1) and column 11 (scale 1) make it pass the
    ''' first-row data check. markerRotation fills column 18, which is index 17 in a split row.
    ''' </summary>
    Private Shared Function Row24(code As String, layer As String, Optional markerRotation As String = "0") As String
        Return code & "|<default>|No|<default>|No|$*|" & layer & "|Yes|1|No|1|No|Yes|No|No|2|No|" & markerRotation & "|No|2|No|0|No|Yes"
    End Function

    <Fact>
    Public Sub Load_lists_the_key_sets_and_prefix_databases_and_reads_the_ini_beside_the_dll()
        ' The utility reads its ini from the folder of the assembly that holds InputForm.
        Dim ini = Path.Combine(Path.GetDirectoryName(GetType(InputForm).Assembly.Location), "C3DDescriptionKeyUtility.ini")
        Dim saved = File.ReadAllText(ini)
        Environment.SetEnvironmentVariable("DKS_TEMPLATES", "C:\Templates")
        ' The template entry is rewritten to use an environment variable, so the test can check
        ' that it is expanded and cut down to a bare file name.
        File.WriteAllText(ini, saved.Replace("Name2=Survey Figure Database.xltx", "Name2=%DKS_TEMPLATES%\Figures.xltx"))
        Try
            Using s As New Session()
                Assert.Equal({"02 - Geotech", "04 - EX Signs and Site"}, s.Items("cbList1"))
                Assert.Equal({"Sample"}, s.Items("cbList2"))
                Assert.Equal("02 - Geotech", s.Ctl(Of TextBox)("txtName1").Text)
                Assert.Equal("Geotech Points", s.Ctl(Of TextBox)("txtDescription1").Text)
                Assert.Equal("Figures.xltx", s.Field("strXLTXName2"))
                Assert.Equal("C3DDescriptionKeyUtility.mht", s.Field("strHLPName"))
                Assert.Empty(s.Messages)
            End Using
        Finally
            ' The ini file is shared by every test, so the original text is written back even when
            ' the assertions fail.
            File.WriteAllText(ini, saved)
        End Try
    End Sub

    <Fact>
    Public Sub Copy_writes_one_set_as_24_columns_and_all_sets_as_26_columns()
        Using s As New Session()
            ' Copying one set writes 24-column rows with no set name. The layer of TP* cannot be
            ' read and is written as <unknown>, which the message counts.
            s.Click("btnCopy1")
            Dim rows = Session.ClipRows()
            Assert.Equal({"BH*|Standard|Yes|Standard|Yes|$*|V-TOPO|Yes|1|No|1|No|Yes|No|No|2|No|0|No|2|No|0|No|Yes",
                          "TP*|Standard|Yes|Standard|Yes|$*|<unknown>|Yes|1|No|1|No|Yes|No|No|2|No|90|Yes|2|No|0|No|Yes"}, rows)
            Assert.Equal("DKS '02 - Geotech' copied, 2 key(s) read." & vbLf & "with 1 unknown layer name (see help for solution)", s.LastMessage)

            ' With cbAll checked every set is copied. Each row is prefixed with the set name and
            ' description, giving 26 columns and 3 rows across both sets.
            s.Ctl(Of CheckBox)("cbAll").Checked = True
            s.Click("btnCopy1")
            rows = Session.ClipRows()
            Assert.Equal(3, rows.Length)
            Assert.All(rows, Sub(r) Assert.Equal(26, r.Split("|"c).Length))
            Assert.StartsWith("02 - Geotech|Geotech Points|BH*|", rows(0))
            Assert.StartsWith("04 - EX Signs and Site|04 - Existing Signs and Site|SN*|Standard|", rows(2))
            Assert.Contains("DKS '02 - Geotech' copied, 2 key(s) read, with warnings.", s.LastMessage)
        End Using
    End Sub

    <Fact>
    Public Sub Copying_all_sets_when_the_first_is_empty_copies_only_the_keys()
        Using s As New Session()
            Using tr = s.Db.TransactionManager.StartTransaction()
                ' The empty set is added so that the first set walked has no keys.
                Autodesk.Civil.DatabaseServices.PointDescriptionKeySetCollection.GetPointDescriptionKeySets(s.Db).Add("00 - Blank")
                tr.Commit()
            End Using
            s.Click("btnRefresh1")
            ' The clipboard is filled beforehand so the test can show that an empty first set does
            ' not cause a clipboard error.
            Clipboard.SetText("user text", TextDataFormat.Text)
            s.Ctl(Of CheckBox)("cbAll").Checked = True
            s.Click("btnCopy1")
            Assert.Equal(3, Session.ClipRows().Length)
            Assert.DoesNotContain("Error setting clipboard output", s.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Panorama_layers_stand_in_for_unreadable_key_layers_until_cleared()
        Using s As New Session()
            ' The Panorama paste uses a 15-column layout. Only its code and layer columns matter
            ' here, pairing TP* with V-TOPO-PIT.
            Session.SetClip("CODE|STYLE|POINT LABEL STYLE|FORMAT|LAYER|SCALE|FIXED SCALE|DWG SCALE|XY|Z|MARKER|MARKER FIXED|LABEL|LABEL FIXED|CLOCKWISE",
                            "TP*|Standard|Standard|$*|V-TOPO-PIT|1|1|Yes|No|No|2|90|2|0|Yes")
            s.Click("btnPanorama")
            Assert.StartsWith("1 code/layer pair has been loaded", s.LastMessage)
            s.Click("btnCopy1")
            ' The pasted layer replaces the unreadable one in the copied row, and the message
            ' reports the correction.
            Assert.StartsWith("TP*|Standard|Yes|Standard|Yes|$*|V-TOPO-PIT|", Session.ClipRows()(1))
            Assert.EndsWith("with 1 layer name corrected using Panorama value(s)", s.LastMessage)
            ' Once the pairs are cleared, the copy falls back to <unknown>.
            s.Click("btnPanoramaClear")
            s.Click("btnCopy1")
            Assert.Contains("|<unknown>|", Session.ClipRows()(1))
        End Using
    End Sub

    <Fact>
    Public Sub Update_and_Replace_write_clipboard_rows_creating_styles_and_layers_and_purging_unused_new_layers()
        Using s As New Session()
            ' 24 columns with a heading row into the set named on the form; MW* twice leaves its first new layer unused
            Session.SetClip(Header24, BoreRow, Row24("MW*", "V-TEMP"), Row24("MW*", "V-WELL"))
            s.Click("btnUpdate1")
            Assert.Equal("Description Key Set(s) have been written/updated", s.LastMessage)
            ' New codes are added after the existing keys of the set named on the form.
            Assert.Equal({"BH*", "TP*", "MW*"}, s.Codes("02 - Geotech"))
            Dim bh = s.Key("02 - Geotech", "BH*")
            Assert.Equal({"Geotech Marker", "Elev Only", "V-TOPO-BORE", "$* BORE"}, {Session.NameOfId(bh.StyleId), Session.NameOfId(bh.LabelStyleId), Session.NameOfId(bh.LayerId), bh.Format})
            Assert.Equal(1.5, bh.FixedScaleFactor)
            Assert.Equal(Math.PI / 4, bh.FixedMarkerRotation, 12)
            Assert.Equal(RotationDirectionType.CounterClockwise, bh.RotationDirection)
            ' <default> in the style column leaves the style id null rather than pointing to a
            ' style named that.
            Assert.True(s.Key("02 - Geotech", "MW*").StyleId.IsNull)
            Assert.Equal("V-WELL", Session.NameOfId(s.Key("02 - Geotech", "MW*").LayerId))
            Assert.Contains("V-TOPO-BORE", s.Layers())
            ' V-TEMP was created for the first MW* row and then left unused by the second, so it
            ' is purged.
            Assert.DoesNotContain("V-TEMP", s.Layers())

            ' 26 columns without a heading row: each row names its set; Replace empties a set before writing it
            Session.SetClip("04 - EX Signs and Site|04 - Signs (replaced)|SG*|Standard|Yes|_<off>|Yes|$* SIGN|V-SITE-SIGN|Yes|1|No|1|No|Yes|No|No|2|No|0|No|2|No|0|No|Yes",
                            "30 - Test Replace|30 - Replaced by paste|XX*|Standard|Yes|Standard|Yes|$*|C-TEST|Yes|1|No|1|No|Yes|No|No|2|No|30|Yes|2|No|0|No|Yes")
            ' 02 - Geotech is not named in these rows, so Replace leaves it alone.
            s.Click("btnReplace1")
            Assert.Equal({"SG*"}, s.Codes("04 - EX Signs and Site"))
            Assert.Equal({"XX*"}, s.Codes("30 - Test Replace"))
            Assert.Equal({"BH*", "TP*", "MW*"}, s.Codes("02 - Geotech"))
            ' A label style name such as _<off> is looked up or created by its literal name.
            Assert.Equal("_<off>", Session.NameOfId(s.Key("04 - EX Signs and Site", "SG*").LabelStyleId))
            ' A set that did not exist before is created and appears in the form's list.
            Assert.Contains("30 - Test Replace", s.Items("cbList1"))
        End Using
    End Sub

    <Fact>
    Public Sub Replace_keeps_every_row_of_a_set_whose_rows_are_not_together()
        Using s As New Session()
            ' The two 02 - Geotech rows have another set between them, so both must still reach
            ' that set.
            Session.SetClip("02 - Geotech|Geotech Points|" & Row24("AA*", "V-TOPO"), "04 - EX Signs and Site|Signs|" & Row24("SG*", "V-SITE-SIGN"),
                            "02 - Geotech|Geotech Points|" & Row24("BB*", "V-TOPO"))
            s.Click("btnReplace1")
            Assert.Equal({"AA*", "BB*"}, s.Codes("02 - Geotech"))
            Assert.Equal({"SG*"}, s.Codes("04 - EX Signs and Site"))
        End Using
    End Sub

    <Fact>
    Public Sub Update_Point_Groups_sets_each_matching_groups_raw_description_query_from_the_set_codes()
        Using s As New Session()
            ' Each point group that shares a set's name gets a query made of the set's codes
            ' joined by commas. A set with no keys gives an empty query.
            s.Click("btnUpdateGroups")
            Assert.Equal("BH*,TP*", s.GroupQuery("02 - Geotech"))
            Assert.Equal("SN*", s.GroupQuery("04 - EX Signs and Site"))
            Assert.Equal("", s.GroupQuery("05 - EX Structure"))
            Assert.Equal("Point Group raw description lists have been updated.", s.LastMessage)
        End Using
    End Sub

    <Fact>
    Public Sub Shown_offers_the_major_update_for_set_01_EX_Geotech_and_applies_it_on_OK()
        Clipboard.SetText("user text", TextDataFormat.Text)
        ' Opening on this set name triggers the offer of the large update, and the session answers
        ' OK.
        Using s As New Session("01 - EX Geotech")
            Assert.StartsWith("2020-01-30 - 34 New Survey Codes", s.Messages(0))
            Assert.Equal({"BH*", "TP*", "RC*", "RO*", "TN*"}, s.Codes("01 - EX Geotech"))
            Assert.Equal(20, s.Codes("20 - Construction").Length)
            Assert.Equal("Site - Miscellaneous", Session.NameOfId(s.Key("04 - EX Signs and Site", "ZL*").StyleId))
            Assert.Equal("BH*,RC*,RO*,TN*,TP*", s.GroupQuery("01 - EX Geotech"))
            Assert.Equal("FW*,LK*,WA*", s.GroupQuery("05 - EX Structure"))
            Assert.Contains("Point group not found:" & vbLf & vbLf & "20 - Construction", s.Messages)
            ' The update does its work without leaving anything on the user's clipboard.
            Assert.Equal("user text", Clipboard.GetText(TextDataFormat.Text))
            Assert.Contains("20 - Construction", s.Items("cbList1"))
        End Using
        ' Answering Cancel leaves the set with only its two original keys and creates no new set.
        Using s As New Session("01 - EX Geotech", AngleUnitType.Degree, DialogResult.Cancel)
            Assert.Equal({"BH*", "TP*"}, s.Codes("01 - EX Geotech"))
            Assert.Null(s.Codes("20 - Construction"))
        End Using
    End Sub

    <Fact>
    Public Sub Figures_tab_copies_updates_replaces_and_creates_prefix_databases_saved_when_the_form_closes()
        ' The Session is not wrapped in Using because the files are checked after it is disposed.
        Dim s As New Session()
        Dim dir = Path.Combine(s.SurveyFolder, "Figure Prefix Databases")
        Try
            s.Ctl(Of TabControl)("tabMain").SelectedIndex = 1
            s.Click("btnCopy2")
            ' Each prefix row has six columns, in name order.
            Assert.Equal({"BLDG|No|Yes|V-BLDG|Standard|Survey Site", "EP|Yes|No|V-ROAD-EDGE|Standard|Survey Site", "FENCE|No|No|V-SITE-FENC|Standard|Survey Site"}, Session.ClipRows())

            ' EPX matches prefix EP but is another name, so it is created beside it
            Session.SetClip(GeoFigRows, "EP|Yes|No|V-ROAD-EDGE-NEW|Standard|Survey Site", "EPX|No|No|V-ROAD-EXTRA|Standard|Survey Site")
            s.Click("btnUpdate2")
            Assert.Equal("Figure Prefix Database has been written/updated", s.LastMessage)
            s.Click("btnCopy2")
            ' EP is updated in place and EPX is added beside it, so the list stays in name order.
            Assert.Equal({"BLDG", "EP", "EPX", "FENCE"}, Session.ClipRows().Select(Function(r) r.Split("|"c)(0)).ToArray())
            Assert.Contains("EP|Yes|No|V-ROAD-EDGE-NEW|Standard|Survey Site", Session.ClipRows())

            s.Ctl(Of TextBox)("txtName2").Text = "Road Prefixes"
            ' Typing a name that is not in the list turns the Replace button into a create button.
            Assert.Equal("Create Prefix Database", s.Ctl(Of Button)("btnReplace2").Text)
            Session.SetClip("CL|Yes|No|C-ROAD-CL|Standard|Road Site")
            s.Click("btnReplace2")
            Assert.Equal({"Road Prefixes", "Sample"}, s.Items("cbList2"))
            s.Ctl(Of TextBox)("txtName2").Text = "Sample"
            Session.SetClip("SHLD|Yes|No|C-ROAD-SHLD|Standard|Road Site")
            s.Click("btnReplace2")
            ' The new database is only written to disk when the form closes.
            Assert.False(File.Exists(Path.Combine(dir, "Road Prefixes.xml")))
        Finally
            s.Dispose()
        End Try
        Assert.Contains("Name=""CL""", File.ReadAllText(Path.Combine(dir, "Road Prefixes.xml")))
        Dim sample = File.ReadAllText(Path.Combine(dir, "Sample.xml"))
        Assert.Contains("Name=""SHLD""", sample)
        ' Replace empties Sample before writing it, so the earlier EP entry is gone.
        Assert.DoesNotContain("Name=""EP""", sample)
    End Sub

    <Fact>
    Public Sub Copying_an_empty_prefix_database_says_it_may_be_empty()
        Using s As New Session()
            ' The empty database is created directly through the survey interop, outside the form.
            Autodesk.AECC.Interop.UiSurvey.AeccSurveyDocument.For(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument).FigurePrefixDatabases.Create("Empty")
            s.Ctl(Of TabControl)("tabMain").SelectedIndex = 1
            s.Click("btnRefresh2")
            s.Ctl(Of ComboBox)("cbList2").SelectedIndex = s.Ctl(Of ComboBox)("cbList2").FindStringExact("Empty")
            s.Click("btnCopy2")
            Assert.Equal("No database entries were read, database may be empty.", s.LastMessage)
        End Using
    End Sub

    <Fact>
    Public Sub Initialize_without_an_active_drawing_does_not_throw()
        Dim docs = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager
        Dim active = docs.MdiActiveDocument
        ' The active document is cleared to check that Initialize copes with no drawing. The
        ' finally block restores it for the other tests.
        docs.MdiActiveDocument = Nothing
        Try
            Call New MainClass().Initialize()
        Finally
            docs.MdiActiveDocument = active
        End Try
    End Sub

    <Fact>
    Public Sub Template_and_help_buttons_find_their_files_beside_the_dll_and_start_them()
        Using s As New Session()
            For Each b In {"btnTemplate1", "btnHelp1"}
                s.Click(b)
                ' Under Mono the shell start of a document fails (Win32Exception) and the form says it could not open the file.
                Assert.True(s.LastMessage Is Nothing OrElse s.LastMessage.StartsWith("Could not open"), s.LastMessage)
                ' Clearing the messages keeps the second button's check from seeing the first
                ' button's message.
                s.Messages.Clear()
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Harmless_mistakes_show_a_message_and_change_nothing()
        Using s As New Session()
            ' Five columns is neither 24 nor 26, so the whole paste is rejected.
            Session.SetClip("BH*|Standard|Yes|Standard|Yes", "MW*|Standard|Yes|Standard|Yes")
            s.Click("btnUpdate1")
            Assert.Equal("Unexpected number of columns, expecting all clipboard data rows to have either 24 or 26 columns.", s.LastMessage)
            ' With the name box blank, a 24-column paste has no set to go to.
            s.Ctl(Of TextBox)("txtName1").Text = ""
            Session.SetClip(Header24, BoreRow)
            s.Click("btnUpdate1")
            Assert.StartsWith("The clipboard data does not contain a key set name or description", s.LastMessage)
            Clipboard.Clear()
            s.Click("btnReplace1")
            Assert.StartsWith("Clipboard does not contain any text", s.LastMessage)
            s.Click("btnPanorama")
            Assert.StartsWith("Clipboard does not contain any text", s.LastMessage)
            ' None of the rejected pastes above changed the existing keys.
            Assert.Equal({"BH*", "TP*"}, s.Codes("02 - Geotech"))
            Assert.Equal("Standard", Session.NameOfId(s.Key("02 - Geotech", "BH*").StyleId))
        End Using
    End Sub

    <Fact>
    Public Sub Rows_a_first_row_is_a_heading_or_data_and_every_row_has_the_first_rows_24_or_26_columns()
        Using s As New Session()
            ' 24 columns, no heading: the first row is data when column 9 is a parameter 1-9 and column 11 a number
            Session.SetClip(Row24("AA*", "V-TOPO"))
            s.Click("btnUpdate1")
            Assert.Contains("AA*", s.Codes("02 - Geotech"))
            ' a first row that is neither (text where the parameter should be)
            Session.SetClip(Row24("BB*", "V-TOPO").Replace("|1|No|1|", "|x|No|1|"))
            s.Click("btnUpdate1")
            Assert.StartsWith("Unexpected data or unexpected column headings in first row", s.LastMessage)
            ' 26 columns with their heading row
            Session.SetClip("PDKS Name|PDKS Description|" & Header24, "40 - New|New set|" & Row24("CC*", "V-TOPO"))
            s.Click("btnUpdate1")
            Assert.Equal({"CC*"}, s.Codes("40 - New"))
            ' rows of mixed widths
            Session.SetClip(Row24("DD*", "V-TOPO"), "40 - New|New set|" & Row24("EE*", "V-TOPO"))
            s.Click("btnUpdate1")
            Assert.StartsWith("Unexpected number of columns", s.LastMessage)
            ' No row is written when any row fails, so DD* is absent.
            Assert.Null(s.Codes("02 - Geotech").FirstOrDefault(Function(c) c = "DD*"))
        End Using
    End Sub

    <Fact>
    Public Sub A_set_copied_and_pasted_back_unchanged_keeps_its_label_rotation()
        Using s As New Session()
            ' The rotation is set directly on the key, so the copy and paste round trip through
            ' text is all that can change it.
            s.Key("02 - Geotech", "BH*").FixedLabelRotation = Math.PI / 6
            s.Click("btnCopy1")
            s.Click("btnUpdate1")
            Assert.Equal(Math.PI / 6, s.Key("02 - Geotech", "BH*").FixedLabelRotation, 12)
        End Using
    End Sub

    <Theory>
    <InlineData(AngleUnitType.Grad, "100", Math.PI / 2)>
    <InlineData(AngleUnitType.Radian, "1.5", 1.5)>
    <InlineData(AngleUnitType.Degree, "90", Math.PI / 2)>
    Public Sub Rotations_are_read_and_written_in_the_drawings_angle_unit(unit As AngleUnitType, text As String, radians As Double)
        ' The session's drawing uses the given angle unit. Pasted rotations are read in that unit,
        ' stored as radians, and copied back as the same text.
        Using s As New Session("02 - Geotech", unit)
            Session.SetClip(Row24("AA*", "V-TOPO", text))
            s.Click("btnUpdate1")
            Assert.Equal(radians, s.Key("02 - Geotech", "AA*").FixedMarkerRotation, 12)
            s.Click("btnCopy1")
            ' Index 17 is the marker fixed rotation column, where Row24 placed the text.
            Assert.Equal(text, Session.ClipRows().Single(Function(r) r.StartsWith("AA*")).Split("|"c)(17))
        End Using
    End Sub

End Class
