Imports Autodesk.AutoCAD.DatabaseServices
Imports TalveRia

''' <summary>The section surface editor's operations, each through the editor's own form and classes on the stand-in drawing.</summary>
Public Class OperationTests

    <Fact>
    Public Sub Detect_lists_the_open_ends_of_each_surface_per_station()
        Using s As New Session()
            s.SelectTab(FormEditSectionSurfaces.OperationTabIndex.Detect)
            Session.Click(s.Part(Of ControlDetectOpenSurfaces)("ControlDetectOpenSurfaces"), "ButtonDetect")
            Dim tree = s.Part(Of ControlDetectOpenSurfaces)("ControlDetectOpenSurfaces").TreeViewSurfaceNames
            ' Each station node becomes "station:child,child", so one array compares the whole
            ' tree.
            Dim lines = tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & ":" & String.Join(",", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))).ToArray()
            ' Before any edit, FG is reported with both ends open at each of the three stations.
            Assert.Equal({"0+050.00m:BOTH ENDS OF: P1-FG-Section Based", "0+100.00m:BOTH ENDS OF: P1-FG-Section Based", "0+150.00m:BOTH ENDS OF: P1-FG-Section Based"}, lines)
            ' An end trimmed back onto EG is closed: at 50 only the right end stays open.
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Extend, FG, EG, 0)
            Dim t = s.Part(Of ControlBatchExtendAcrossSections)("ControlBatchExtendAcrossSections")
            ' Only the left end is trimmed, so at 50 the right end keeps its open state.
            t.CheckBoxEditLeft.Checked = True : t.CheckBoxEditRight.Checked = False
            Session.Click(t, "ButtonTrim")
            s.SelectTab(FormEditSectionSurfaces.OperationTabIndex.Detect)
            ' EG is made the source before detecting again; the tree object is the one already
            ' read above.
            s.SetCombo(s.Form, "cbSourceSurface", EG)
            Session.Click(s.Part(Of ControlDetectOpenSurfaces)("ControlDetectOpenSurfaces"), "ButtonDetect")
            Assert.Equal("RIGHT END OF: P1-FG-Section Based", tree.Nodes(0).Nodes(0).Text)
        End Using
    End Sub
    ''' <summary>
    ''' The editor's names for the sampled EG and FG surfaces, used as combo box texts and in log
    ''' messages.
    ''' </summary>
    Private Const EG As String = "P1-EG-Section Based"
    Private Const FG As String = "P1-FG-Section Based"

    Private Shared Function Log() As String
        ' The event log lines are joined with LF so that a test can look for any single message
        ' with Contains.
        Return String.Join(vbLf, Autodesk.AECC.Interop.Land.AeccEventLog.Lines)
    End Function

    <Fact>
    Public Sub Trim_cuts_an_end_back_to_the_crossing_within_the_allowed_percentage()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Extend, FG, EG)
            Dim c = s.Part(Of ControlBatchExtendAcrossSections)("ControlBatchExtendAcrossSections")
            c.CheckBoxEditLeft.Checked = True : c.CheckBoxEditRight.Checked = True
            Session.Click(c, "ButtonTrim")
            ' At 50 the FG line crosses EG at offset -6.25: the left 13.75 of 40 (34%) go; the right end is 65% away.
            Assert.Equal("-6.25,101.31 -5,101.35 0,101.5 5,101.35 10,101.2 15,101.05 20,100.9", s.Line(FG, 50))
            ' 40% is the allowed trim length when the test has not changed it.
            Assert.Contains("At station '0+050.00m', no right trim, length exceeds allowed percentage 40.00%.", Log())
            ' At 150 FG lies wholly under EG: nothing to trim.
            Assert.Equal(9, s.Line(FG, 150).Split(" "c).Length)
            Assert.Contains("At station '0+150.00m', no left trimming done as surface 'P1-FG-Section Based' does not intersect", Log())
            ' Even with the limit at 70%, a second trim leaves the line at 50 exactly as the first
            ' trim made it.
            c.NumericUpDownMaxTrim.Value = 70
            Session.Click(c, "ButtonTrim")
            Assert.Equal("-6.25,101.31 -5,101.35 0,101.5 5,101.35 10,101.2 15,101.05 20,100.9", s.Line(FG, 50))
        End Using
    End Sub

    <Fact>
    Public Sub Extend_reaches_the_other_surface_vertically_or_on_the_same_slope()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Extend, FG, EG)
            Dim c = s.Part(Of ControlBatchExtendAcrossSections)("ControlBatchExtendAcrossSections")
            c.CheckBoxEditLeft.Checked = True : c.CheckBoxEditRight.Checked = False
            c.RadioButtonLeftVertical.Checked = True
            Session.Click(c, "ButtonExtend")
            ' Vertical: EG at offset -20 of station 50 is 101 + 1 = 102, so the point -20,102 goes
            ' in front of the old end -20,100.9.
            Assert.StartsWith("-20,102 -20,100.9 -15,101.05", s.Line(FG, 50))
            Assert.EndsWith("15,101.05 20,100.9", s.Line(FG, 50))
            c.CheckBoxEditLeft.Checked = False : c.CheckBoxEditRight.Checked = True
            c.RadioButtonRightSameSlope.Checked = True
            Session.Click(c, "ButtonExtend")
            ' FG falls 3% to the right, EG 5%: at 150 they meet at offset 25; at 50 and 100 they part.
            Assert.EndsWith("20,101.9 25,101.75", s.Line(FG, 150))
            ' At 50 FG ends at 100.9 above EG's 100 and falls more slowly, so the lines never meet
            ' and nothing is added.
            Assert.EndsWith("15,101.05 20,100.9", s.Line(FG, 50))
            Assert.Contains("At station '0+100.00m', no right extending done as surface 'P1-FG-Section Based' does not intersect surface 'P1-EG-Section Based' at the right end point.", Log())
        End Using
    End Sub

    <Fact>
    Public Sub Repair_turns_right_to_left_breaklines_around_after_a_confirmation()
        Using s As New Session()
            ' Turns FG's breakline at station 100 around, so it starts at its right end, offset
            ' 20.
            s.Reverse(FG, 100)
            Assert.StartsWith("20,101.4", s.Line(FG, 100))
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Extend, FG, EG)
            Dim c = s.Part(Of ControlBatchExtendAcrossSections)("ControlBatchExtendAcrossSections")
            ' The first confirmation is answered Cancel; the check at the next assert shows the
            ' line left reversed.
            s.Answers.Enqueue(DialogResult.Cancel)
            Session.Click(c, "ButtonRepair")
            Assert.StartsWith("Please confirm repair to surface:" & vbLf & vbLf & FG, s.LastMessage)
            Assert.StartsWith("20,101.4", s.Line(FG, 100))
            Session.Click(c, "ButtonRepair")
            ' The second Repair is not cancelled and puts the five vertices back in order from -20
            ' to 20.
            Assert.Equal("-20,101.4 -10,101.7 0,102 10,101.7 20,101.4", s.Line(FG, 100))
            Assert.Contains("At station '0+100.00m', vertices reversed for proper left to right orientation 'P1-FG-Section Based'", Log())
            ' Only the station that was reversed is logged, so 50 gets no repair message.
            Assert.DoesNotContain("At station '0+050.00m', vertices reversed", Log())
        End Using
    End Sub
    <Fact>
    Public Sub New_destination_then_Merge_takes_the_higher_or_lower_line_of_two_sources()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Merge, FG, Nothing)
            s.SetCombo(s.Form, "cbSourceTwoSurface", EG)
            ' A new destination gets the "-Section Based" suffix on the name given.
            s.NewDestination("MG")
            Assert.Equal("MG-Section Based", s.Form.cbDestinationSurface.Text)
            Dim c = s.Part(Of ControlBatchMergeAcrossSections)("ControlBatchMergeAcrossSections")
            c.RadioButtonHigh.Checked = True
            Session.Click(c, "ButtonMerge")
            ' EG to the crossing at -6.25, then FG above it.
            Assert.Equal("-30,102.5 -25,102.25 -20,102 -15,101.75 -10,101.5 -6.25,101.31 -5,101.35 0,101.5 5,101.35 10,101.2 15,101.05 20,100.9", s.Line("MG-Section Based", 50))
            ' At 100 EG (102 - 0.05 × offset) is higher to the left and FG is higher to the right,
            ' so they cross at 0,102.
            Assert.Equal("-30,103.5 -20,103 -10,102.5 0,102 10,101.7 20,101.4", s.Line("MG-Section Based", 100))
            Session.Click(c, "ButtonMerge")
            ' A merge never writes into a destination that already has a line at a station; it
            ' logs the station instead.
            Assert.Contains("No merging has been done as the merge surface 'MG-Section Based' is not empty at station '0+050.00m'", Log())
            s.NewDestination("LO")
            c.RadioButtonLow.Checked = True
            Session.Click(c, "ButtonMerge")
            ' Low takes FG up to the crossing and then EG, which at offset 30 is 101 - 1.5 = 99.5.
            Assert.Equal("-20,100.9 -15,101.05 -10,101.2 -6.25,101.31 -5,101.25 0,101 5,100.75 10,100.5 15,100.25 20,100 25,99.75 30,99.5", s.Line("LO-Section Based", 50))
            Assert.Equal("-20,101.4 -10,101.7 0,102 10,101.5 20,101 30,100.5", s.Line("LO-Section Based", 100))
            ' Limits: the merged line is cut at the specified offsets.
            s.NewDestination("LM")
            c.RadioButtonHigh.Checked = True
            c.CheckBoxLeftLimit.Checked = True : c.NumericUpDownLeftOffset.Value = -15
            Session.Click(c, "ButtonMerge")
            ' With the left limit at -15, the line starts on EG at 102 + 0.75 = 102.75.
            Assert.Equal("-15,102.75 -10,102.5 0,102 10,101.7 20,101.4", s.Line("LM-Section Based", 100))
        End Using
    End Sub
    <Fact>
    Public Sub Copy_offsets_a_surface_vertically_within_horizontal_limits_with_closed_ends()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.CopySurface, FG, Nothing)
            s.NewDestination("CP")
            Dim c = s.Part(Of ControlCopySurface)("ControlCopySurface")
            c.m_txtVO.Text = "-0.5"
            Session.Click(c, "ButtonCopy")
            ' Each vertex is 0.5 below FG at 100, e.g. 101.4 at -20 becomes 100.9.
            Assert.Equal("-20,100.9 -10,101.2 0,101.5 10,101.2 20,100.9", s.Line("CP-Section Based", 100))
            s.NewDestination("CH")
            c.m_chkHO.Checked = True
            c.m_txtHO_Left.Text = "-10"
            ' The reply answers the prompt that the right limit button opens, and the typed value
            ' lands in the right text box.
            Session.Reply("5")
            Session.Click(c, "m_btnHO_Right")
            Assert.Equal("5", c.m_txtHO_Right.Text)
            Session.Click(c, "ButtonCopy")
            ' Only -10 to 5 is copied: FG at 50 is 101.2 at -10 and 101.35 at 5, each lowered by
            ' 0.5.
            Assert.Equal("-10,100.7 -5,100.85 0,101 5,100.85", s.Line("CH-Section Based", 50))
            s.NewDestination("CE")
            c.m_chkVOCloseEnds.Checked = True
            Session.Click(c, "ButtonCopy")
            ' The ends drop from the source line to the copy: a closed 0.5 step at -10 and at 5.
            Assert.Equal("-10,101.2 -10,100.7 -5,100.85 0,101 5,100.85 5,101.35", s.Line("CE-Section Based", 50))
            ' A right limit that is not greater than the left limit of -10 disables Copy.
            c.m_txtHO_Right.Text = "-10"
            Session.Pump()
            Assert.False(c.ButtonCopy.Enabled)
            Session.Reply("0.25")
            Session.Click(c, "m_btnVO")
            Assert.Equal("0.25", c.m_txtVO.Text)
        End Using
    End Sub
    <Fact>
    Public Sub Import_reads_surface_station_offset_elevation_rows_and_makes_breaklines_of_a_new_surface()
        Using s As New Session()
            Dim csv = IO.Path.Combine(IO.Path.GetTempPath(), "IM-" & Guid.NewGuid().ToString("N") & ".txt")
            ' Rows given at 100 carry n values 3, 1 and 2; the 150 row with a sixth field and the
            ' row with an empty station field are both dropped.
            File.WriteAllLines(csv, {"; surface,station,offset,elevation,n", "IM,100,10,99.5,3", "IM,100,-10,99,1", "", "IM,100,0,98,2",
                                     "IM,50,-10,98.5,1", "IM,50,10,98.5,2", "IM,150,-5,97,1,extra", "IM,150,-10,97,1", "IM,,150,5,97.5"})
            Try
                s.Ed.ImportData = s.Ed.FileManager.GetImportData(csv)
                ' Comments, blank rows and rows without exactly five fields are left out; points go in offset order.
                Assert.Equal({50.0, 100.0, 150.0}, s.Ed.ImportData.Keys.OrderBy(Function(k) k).ToArray())
                Assert.Equal({-10.0, 0.0, 10.0}, s.Ed.ImportData(100).StationDataPoints.Select(Function(p) p.Offset).ToArray())
                ' After sorting by offset the row with n 3, offset 10, is third.
                Assert.Equal(3, s.Ed.ImportData(100).StationDataPoints(2).PointNumber)
                ' Only the -10 point is taken at 150; the row with an empty station field added
                ' nothing there.
                Assert.Equal(-10.0, s.Ed.ImportData(150).StationDataPoints.Single().Offset)
                ' Handler for the dialog the import opens: it presses OK on the new surface form
                ' and returns False for any other form.
                s.OnDialog = Function(f)
                                 If TypeOf f IsNot FormImportNewSurface Then Return False
                                 CType(f, FormImportNewSurface).ButtonOK.PerformClick()
                                 Return True
                             End Function
                Dim op As New OperationApplyImportData(s.Ed)
                op.Execute()
                ' Each station's points become one breakline of the new IM surface, in offset
                ' order.
                Assert.Equal("-10,99 0,98 10,99.5", s.Line("IM-Section Based", 100))
                Assert.Equal("-10,98.5 10,98.5", s.Line("IM-Section Based", 50))
                Assert.Contains("Add surface 'IM-Section Based' to the sampled resources", Log())
            Finally
                File.Delete(csv)
            End Try
        End Using
    End Sub
    <Fact>
    Public Sub Edit_tab_applies_or_discards_a_changed_section_polyline()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Edit, FG, Nothing, 0)
            Dim c = s.Part(Of ControlEditInSection)("ControlEditInSection")
            s.Answers.Enqueue(DialogResult.Cancel)
            Session.Click(c, "ButtonApply")
            Assert.Equal("No edits detected, do you want to run the apply edits procedure?", s.LastMessage)
            ' Vertex 0 raised by 1 makes the line dirty before anything is applied.
            s.RaiseVertex(FG, 0, 1)
            Assert.True(s.Ed.SectionManager.SectionModified)
            Session.Click(c, "ButtonApply")
            ' Apply writes the raised first vertex, -20 at 100.9 + 1 = 101.9, into FG and clears
            ' the modified flag.
            Assert.Equal("-20,101.9 -15,101.05 -10,101.2 -5,101.35 0,101.5 5,101.35 10,101.2 15,101.05 20,100.9", s.Line(FG, 50))
            Assert.False(s.Ed.SectionManager.SectionModified)
            ' The last vertex is lowered by 2 and then discarded, so FG keeps 100.9 at 20.
            s.RaiseVertex(FG, 8, -2)
            Session.Click(c, "ButtonDiscard")
            Assert.EndsWith("15,101.05 20,100.9", s.Line(FG, 50))
            Assert.False(s.Ed.SectionManager.SectionModified)
            ' Discard leaves the applied edit: in a view whose base is 90 at y -200, elevation
            ' 101.9 sits at -200 + 11.9 = -188.1.
            Assert.Equal(-188.1, s.EditLine(FG).GetPoint2dAt(0).Y, 6)
        End Using
    End Sub

    <Fact>
    Public Sub An_unapplied_edit_asks_before_the_editor_closes()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Edit, FG, Nothing, 0)
            s.RaiseVertex(FG, 0, 1)
            s.OnDialog = Function(f)
                             ' Cancel on the confirmation keeps the editor open with the edit
                             ' still pending.
                             If TypeOf f IsNot DialogConfirmAction Then Return False
                             CType(f, DialogConfirmAction).ButtonCancel.PerformClick()
                             Return True
                         End Function
            Session.Click(s.Form, "ButtonClose")
            Assert.True(s.Form.Visible)
            s.OnDialog = Function(f)
                             If TypeOf f IsNot DialogConfirmAction Then Return False
                             ' Yes closes the editor; afterwards FG holds the raised vertex and no
                             ' Polyline is left in the drawing.
                             CType(f, DialogConfirmAction).ButtonYes.PerformClick()
                             Return True
                         End Function
            Session.Click(s.Form, "ButtonClose")
            Assert.True(s.Form.IsDisposed OrElse Not s.Form.Visible)
            Assert.StartsWith("-20,101.9 -15,101.05", s.Line(FG, 50))
            Assert.Empty(s.All(Of Polyline)())
        End Using
    End Sub
    <Fact>
    Public Sub Preview_player_steps_through_the_stations_forward_and_back_and_is_refused_on_the_Edit_tab()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Edit, FG, Nothing, 0)
            ' The Edit tab refuses preview and only shows a message.
            s.Form.m_btnPreview.PerformClick()
            Session.Pump()
            Assert.Equal("The preview function is not available in the Edit tab.", s.LastMessage)
            s.SelectTab(FormEditSectionSurfaces.OperationTabIndex.Detect)
            s.Form.m_btnPreview.PerformClick()
            Dim p = CType(Session.Ctl(Of Object)(s.Form, "m_dlgProgress"), ProgressDlg)
            Assert.True(p.Visible AndAlso s.Form.PreviewMode)
            p.m_txtDelay.Text = "0.1"
            Session.Click(p, "m_btnSet")
            Assert.Equal(0.1, p.setDelay)
            Session.Click(p, "m_btnForward")
            Dim wait = Sub(index As Integer)
                           Dim t = DateTime.Now
                           ' Waits up to 5 s, pumping events, for the player to reach the wanted
                           ' station index.
                           Do While s.Form.ComboBoxStation.SelectedIndex <> index AndAlso (DateTime.Now - t).TotalSeconds < 5
                               Application.DoEvents() : Threading.Thread.Sleep(10)
                           Loop
                       End Sub
            wait(2)
            Assert.Equal("0+150.00m", s.Form.ComboBoxStation.Text)
            ' Going forward wraps from the last station back to the first.
            wait(0)
            Assert.Equal(0, s.Form.ComboBoxStation.SelectedIndex)
            Session.Click(p, "m_btnPause")
            Dim stay = s.Form.ComboBoxStation.SelectedIndex
            Session.Click(p, "m_btnReverse")
            ' Reverse steps one station back with wrap around, e.g. from index 0 to (0 + 2) Mod 3
            ' = 2.
            wait((stay + 2) Mod 3)
            Assert.Equal((stay + 2) Mod 3, s.Form.ComboBoxStation.SelectedIndex)
            Session.Click(p, "m_btnPause")
            p.m_tb.Value = 1
            ' Setting Value does not raise the TrackBar's Scroll event, so the handler is called
            ' directly to move to station index 1.
            GetType(ProgressDlg).GetMethod("m_tb_Scroll", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(p, {p.m_tb, EventArgs.Empty})
            Assert.Equal("0+100.00m", s.Form.ComboBoxStation.Text)
            Session.Click(p, "m_btnCancel")
            ' Cancel hides the player and leaves preview mode.
            Assert.False(p.Visible OrElse s.Form.PreviewMode)
        End Using
    End Sub
    <Fact>
    Public Sub Pick_source_and_destination_take_a_picked_section_after_confirmation_and_same_surfaces_are_refused()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Extend, FG, EG)
            ' The section whose surface is EG, found through each section's SurfaceId.
            Dim egSection = s.All(Of Autodesk.Civil.DatabaseServices.Section)().First(Function(x) CType(x.SurfaceId.GetObject(OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Entity).Name = EG)
            Dim answer = DialogResult.Yes
            ' Handler for the confirmation: it keeps the question's text in Messages and answers
            ' with answer.
            s.OnDialog = Function(f)
                             If TypeOf f IsNot DialogConfirmAction Then Return False
                             s.Messages.Add(CType(f, DialogConfirmAction).LabelMessage.Text)
                             f.DialogResult = answer
                             Return True
                         End Function
            ' The typed handle answers the pick prompt with EG's section.
            Session.Reply(egSection.Handle.ToString())
            Session.Click(s.Form, "ButtonSourcePick")
            Assert.Equal("Select 'P1-EG-Section Based' ?", s.LastMessage)
            Assert.Equal(EG, s.Form.cbSourceSurface.Text)
            ' The same surface on both sides: Trim and Extend are not offered; Merge refuses it.
            Dim c = s.Part(Of ControlBatchExtendAcrossSections)("ControlBatchExtendAcrossSections")
            ' With EG as both source and destination, neither Trim nor Extend is enabled.
            Assert.False(c.ButtonTrim.Enabled OrElse c.ButtonExtend.Enabled)
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Merge, FG, EG)
            s.SetCombo(s.Form, "cbSourceTwoSurface", FG)
            Session.Click(s.Part(Of ControlBatchMergeAcrossSections)("ControlBatchMergeAcrossSections"), "ButtonMerge")
            Assert.Equal("Invalid source surface, the source surface must be different from the target surface. Please select another source surface.", s.LastMessage)
            s.Form.cbSourceSurface.SelectedIndex = -1
            ' With no source surface selected, Merge is not offered.
            Assert.False(s.Part(Of ControlBatchMergeAcrossSections)("ControlBatchMergeAcrossSections").ButtonMerge.Enabled)
            ' A cancelled pick leaves the box as it was.
            Session.Reply("*Cancel*")
            Session.Click(s.Form, "ButtonDestinationPick")
            Assert.Equal("No object selected.", s.LastMessage)
            Assert.Equal(EG, s.Form.cbDestinationSurface.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Add_to_surface_makes_a_picked_polyline_a_breakline_of_a_new_or_a_chosen_surface()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Edit, FG, Nothing, 0)
            Dim c = s.Part(Of ControlEditInSection)("ControlEditInSection")
            ' A polyline drawn in the view at 50 (its lower left corner, offset -30 elevation 90, is at 0,-200): offsets -10..10, elevation 99.
            Dim id As ObjectId
            Using tr = s.Doc.Database.TransactionManager.StartTransaction()
                Dim pl As New Polyline()
                ' In the view at 50, x 20 is offset 20 - 30 = -10 and y -191 is elevation 90 + 9 =
                ' 99; the middle vertex 30,-190 gives 0,100.
                pl.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(20, -191), 0, 0, 0)
                pl.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(30, -190), 0, 0, 0)
                pl.AddVertexAt(2, New Autodesk.AutoCAD.Geometry.Point2d(40, -191), 0, 0, 0)
                Dim ms = CType(tr.GetObject(s.Doc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                id = ms.AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
            End Using
            s.OnDialog = Function(f)
                             If TypeOf f IsNot FormNewSurface Then Return False
                             ' Typing a name that does not exist yet makes the plug-in create the
                             ' AD surface.
                             CType(f, FormNewSurface).m_cbSurfaceNames.Text = "AD"
                             CType(f, FormNewSurface).m_btnOK.PerformClick()
                             Return True
                         End Function
            Session.Reply(id.Handle.ToString())
            Session.Click(c, "ButtonAdd")
            Assert.Equal("-10,99 0,100 10,99", s.Line("AD-Section Based", 50))
            ' The same polyline again is refused: it is a breakline now.
            Session.Reply(s.EditLine("AD-Section Based").Handle.ToString())
            Session.Click(c, "ButtonAdd")
            Assert.Contains("The selected polyline is already on a section-based surface layer.", s.LastMessage)
            ' A copy of a breakline's polyline moved off its layer keeps its record: refused, and the wait display goes away.
            Dim moved = s.EditLine(FG)
            Using tr = s.Doc.Database.TransactionManager.StartTransaction()
                ' Only the layer changes, so this polyline still matches an existing breakline
                ' record.
                CType(tr.GetObject(moved.ObjectId, OpenMode.ForWrite), Polyline).Layer = "0"
                tr.Commit()
            End Using
            Session.Reply(moved.Handle.ToString())
            Session.Click(c, "ButtonAdd")
            Assert.Equal("This polyline is already a breakline, please create a new polyline.", s.LastMessage)
            ' The wait panel is hidden again even though the add was refused.
            Assert.False(s.Form.PanelWait.Visible)
            ' At 100 a new polyline goes to the existing AD surface, chosen by its name in the list.
            s.Form.ComboBoxStation.SelectedIndex = 1
            Session.Pump()
            Using tr = s.Doc.Database.TransactionManager.StartTransaction()
                Dim pl As New Polyline()
                ' y -192 is 8 above the view base, elevation 98; the vertices lie 20 apart, which
                ' gives offsets -10 and 10.
                pl.AddVertexAt(0, New Autodesk.AutoCAD.Geometry.Point2d(90, -192), 0, 0, 0)
                pl.AddVertexAt(1, New Autodesk.AutoCAD.Geometry.Point2d(110, -192), 0, 0, 0)
                Dim ms = CType(tr.GetObject(s.Doc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                id = ms.AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
            End Using
            s.OnDialog = Function(f)
                             If TypeOf f IsNot FormNewSurface Then Return False
                             Dim n = CType(f, FormNewSurface)
                             ' AD, made in the first step, is already offered in the name list.
                             Assert.Contains("AD", n.m_cbSurfaceNames.Items.Cast(Of Object)().Select(Function(x) x.ToString()))
                             n.m_cbSurfaceNames.Text = "AD"
                             n.m_btnOK.PerformClick()
                             Return True
                         End Function
            Session.Reply(id.Handle.ToString())
            Session.Click(c, "ButtonAdd")
            Assert.Equal("-10,98 10,98", s.Line("AD-Section Based", 100))
            ' The second add reuses AD instead of making another surface of the same name.
            Assert.Equal(1, s.All(Of Autodesk.Civil.DatabaseServices.TinSurface)().Where(Function(t) t.Name = "AD-Section Based").Count())
        End Using
    End Sub
    <Fact>
    Public Sub Tabular_editor_moves_inserts_and_deletes_vertices_of_the_picked_section_polyline()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Edit, FG, Nothing, 0)
            Dim line = s.EditLine(FG)
            Session.Reply(line.Handle.ToString())
            Session.Click(s.Part(Of ControlEditInSection)("ControlEditInSection"), "ButtonTabularEditor")
            Dim t = Application.OpenForms.OfType(Of ControlEditInSection_TabularEditor)().Single()
            Dim g = t.DataGridViewVertices
            Dim pts = Function() String.Join(" ", Enumerable.Range(0, s.EditLine(FG).NumberOfVertices).Select(Function(i) s.EditLine(FG).GetPoint2dAt(i).ToString()))
            ' The main form stays hidden while the tabular editor is open.
            Assert.False(s.Form.Visible)
            Assert.Equal(9, g.Rows.Count)
            ' Column 1 holds the offset and column 2 the elevation of each vertex.
            Assert.Equal(-20.0, CDbl(g.Rows(0).Cells(1).Value), 6)
            Assert.Equal(100.9, CDbl(g.Rows(0).Cells(2).Value), 6)
            ' A cell edit moves the vertex: elevation 101.9 is one unit higher in the view.
            g.Rows(0).Cells(2).Value = 101.9
            ' View x is offset + 30 and view y is elevation - 290: offset -20, elevation 101.9
            ' gives 10,-188.1 and offset -15, elevation 101.05 gives 15,-188.95.
            Assert.StartsWith("(10,-188.1) (15,-188.95)", pts())
            ' Insert repeats the selected row before it; Delete removes the selected row.
            g.CurrentCell = g.Rows(1).Cells(1)
            Session.Click(t, "ButtonInsert")
            Assert.Equal(10, s.EditLine(FG).NumberOfVertices)
            g.CurrentCell = g.Rows(1).Cells(1)
            Session.Click(t, "ButtonDelete")
            Assert.Equal(9, s.EditLine(FG).NumberOfVertices)
            ' Pick point puts a typed offset,elevation into the selected row; Pick points goes on row by row until Enter.
            g.CurrentCell = g.Rows(8).Cells(1)
            Session.Reply("21,101")
            Session.Click(t, "ButtonPick")
            ' Offset 21, elevation 101 gives 51,-189 in the view.
            Assert.EndsWith("(51,-189)", pts())
            g.CurrentCell = g.Rows(6).Cells(1)
            ' Cleared first so that leftover replies cannot feed the point loop; the empty reply
            ' ends it.
            Autodesk.AutoCAD.Runtime.HostInput.Clear()
            Autodesk.AutoCAD.Runtime.HostInput.Enqueue("10,101.5", "15,101.5", "")
            Session.Click(t, "ButtonPicks")
            ' Rows 6 and 7 take the two typed points, 10 and 15 at 101.5, which appear as 40 and
            ' 45 at -188.5.
            Assert.EndsWith("(40,-188.5) (45,-188.5) (51,-189)", pts())
            ' Pick polyline: the EG line of the same view.
            s.Ed.SectionManager.LoadCurrentSectionSurfaces("")
            s.OnDialog = Function(f)
                             If TypeOf f IsNot DialogConfirmAction Then Return False
                             f.DialogResult = DialogResult.Yes
                             Return True
                         End Function
            Session.Reply(s.EditLine(EG).Handle.ToString())
            Session.Click(t, "ButtonPickPoly")
            ' The grid now holds EG's vertices, offsets -30 to 30 every 5, which makes 13 rows.
            Assert.Equal(13, g.Rows.Count)
            Session.Click(t, "ButtonClose")
            ' Closing the tabular editor shows the main form again.
            Assert.True(s.Form.Visible)
            ' The cell edits count as an edit: closing the editor asks before it leaves them.
            Dim asked = False
            s.OnDialog = Function(f)
                             If TypeOf f IsNot DialogConfirmAction Then Return False
                             asked = True
                             CType(f, DialogConfirmAction).ButtonYes.PerformClick()
                             Return True
                         End Function
            Session.Click(s.Form, "ButtonClose")
            Assert.True(asked)
        End Using
    End Sub
    <Fact>
    Public Sub Merge_joins_side_by_side_sources_within_the_gap_tolerance_and_copies_a_dominant_source()
        Using s As New Session()
            ' Two side by side surfaces made with Copy: FG from -20 to -3, EG from -1 to 30.
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.CopySurface, FG, Nothing)
            Dim cc = s.Part(Of ControlCopySurface)("ControlCopySurface")
            s.NewDestination("LF")
            cc.m_chkHO.Checked = True
            cc.m_txtHO_Left.Text = "-20" : cc.m_txtHO_Right.Text = "-3"
            Session.Click(cc, "ButtonCopy")
            s.SetCombo(s.Form, "cbSourceSurface", EG)
            s.NewDestination("RT")
            cc.m_txtHO_Left.Text = "-1" : cc.m_txtHO_Right.Text = "30"
            Session.Click(cc, "ButtonCopy")
            ' LF ends at -3 with 102 - 0.09 = 101.91, which leaves a 2 unit gap to RT, starting at
            ' -1.
            Assert.Equal("-20,101.4 -10,101.7 -3,101.91", s.Line("LF-Section Based", 100))
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Merge, "LF-Section Based", Nothing)
            s.SetCombo(s.Form, "cbSourceTwoSurface", "RT-Section Based")
            Dim c = s.Part(Of ControlBatchMergeAcrossSections)("ControlBatchMergeAcrossSections")
            c.RadioButtonHigh.Checked = True
            s.NewDestination("G0")
            Session.Click(c, "ButtonMerge")
            ' Without a gap tolerance the two lines are not joined, and G0 has no line at 100 for
            ' Line to read.
            Assert.Throws(Of ArgumentException)(Function() s.Line("G0-Section Based", 100))
            s.NewDestination("G3")
            c.CheckBoxGapTolerance.Checked = True : c.NumericUpDownGapTolerance.Value = 3
            Session.Click(c, "ButtonMerge")
            ' A tolerance of 3 covers the gap of 2, so LF's end -3,101.91 links to RT's start
            ' -1,102.05.
            Assert.Equal("-20,101.4 -10,101.7 -3,101.91 -1,102.05 0,102 10,101.5 20,101 30,100.5", s.Line("G3-Section Based", 100))
            s.NewDestination("D2")
            c.CheckBoxGapTolerance.Checked = False
            c.RadioButtonDominantTwo.Checked = True
            Session.Click(c, "ButtonMerge")
            ' With the second source dominant, D2 at 100 is a copy of RT's line.
            Assert.Equal(s.Line("RT-Section Based", 100), s.Line("D2-Section Based", 100))
        End Using
    End Sub
    <Fact>
    Public Sub Copy_limits_by_survey_figures_take_each_station_s_figure_offset()
        Using s As New Session()
            Dim figure = Function(name As String, ys As Double())
                             Using tr = s.Doc.Database.TransactionManager.StartTransaction()
                                 Dim f As New Autodesk.Civil.DatabaseServices.SurveyFigure() With {.Name = name}
                                 ' Points at x 20, 100 and 180 give a figure that crosses each
                                 ' sample line; a y of +12 is read as offset -12.
                                 f.SetPoints(New Autodesk.AutoCAD.Geometry.Point3dCollection({New Autodesk.AutoCAD.Geometry.Point3d(20, ys(0), 0), New Autodesk.AutoCAD.Geometry.Point3d(100, ys(1), 0), New Autodesk.AutoCAD.Geometry.Point3d(180, ys(2), 0)}))
                                 Dim ms = CType(tr.GetObject(s.Doc.Database.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                                 Dim id = ms.AppendEntity(f)
                                 tr.AddNewlyCreatedDBObject(f, True)
                                 tr.Commit()
                                 Return id
                             End Using
                         End Function
            Dim left = figure("EP-L", {12, 12, 16})
            Dim right = figure("EP-R", {-8, -8, -8})
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.CopySurface, FG, Nothing)
            s.NewDestination("FI")
            Dim cc = s.Part(Of ControlCopySurface)("ControlCopySurface")
            cc.m_chkHO.Checked = True
            ' Index 1 of both limit options makes Copy wait for a figure on each side, so it stays
            ' disabled until both are picked.
            cc.m_cbHO_Options_Left.SelectedIndex = 1
            cc.m_cbHO_Options_Right.SelectedIndex = 1
            Assert.False(cc.ButtonCopy.Enabled)
            Session.Reply(left.Handle.ToString())
            Session.Click(cc, "m_btnLeftFeature")
            Session.Reply(right.Handle.ToString())
            Session.Click(cc, "m_btnRightFeature")
            Assert.Equal({"EP-L", "EP-R"}, {cc.m_txtLeftFeature.Text, cc.m_txtRightFeature.Text})
            Session.Click(cc, "ButtonCopy")
            ' At 50 EP-L lies at y 12 and EP-R at y -8: FG is 101.5 - 0.36 = 101.14 at -12 and
            ' 101.5 - 0.24 = 101.26 at 8.
            Assert.Equal("-12,101.14 -10,101.2 -5,101.35 0,101.5 5,101.35 8,101.26", s.Line("FI-Section Based", 50))
            ' At 150 EP-L lies between y 12 and 16, at 12 + 4 × 50 / 80 = 14.5; FG there is 102.5
            ' - 0.435, shown as 102.07.
            Assert.StartsWith("-14.5,102.07 -10,102.2", s.Line("FI-Section Based", 150))
        End Using
    End Sub
    <Fact>
    Public Sub Extend_rules_percent_and_ratio_slopes_meet_the_boundary_where_the_lines_cross()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.Extend, FG, EG, 0)
            Dim c = s.Part(Of ControlBatchExtendAcrossSections)("ControlBatchExtendAcrossSections")
            c.CheckBoxEditLeft.Checked = True : c.CheckBoxEditRight.Checked = True
            ' Left: up 20% from -20,100.9 meets EG (rising 5% to the left) after 1.1/0.15 = 7.33.
            c.RadioButtonLeftPercentSlope.Checked = True : c.NumericUpDownLeftPercentSlope.Value = 20
            ' Right: a 4:1 fall (25%) from 20,100.9 meets EG (falling 5%) after 0.9/0.2 = 4.5.
            c.RadioButtonRightRatioSlope.Checked = True : c.NumericUpDownRightRatioSlope.Value = -4
            Session.Click(c, "ButtonExtend")
            ' The left end rises 7.33 × 0.2 to 102.37; the right end falls 4.5 × 0.25 = 1.125 to
            ' 99.78.
            Assert.StartsWith("-27.33,102.37 -20,100.9 ", s.Line(FG, 50))
            Assert.EndsWith(" 20,100.9 24.5,99.78", s.Line(FG, 50))
            ' Only the current station is edited.
            Assert.StartsWith("-20,101.4 ", s.Line(FG, 100))
        End Using
    End Sub
    <Fact>
    Public Sub Copy_with_closed_ends_and_no_horizontal_limits_closes_the_ends_at_the_sample_line_ends()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.CopySurface, EG, Nothing)
            s.NewDestination("CZ")
            Dim c = s.Part(Of ControlCopySurface)("ControlCopySurface")
            c.m_txtVO.Text = "-0.5"
            c.m_chkVOCloseEnds.Checked = True
            Session.Click(c, "ButtonCopy")
            ' EG at 100 every 10 is lowered by 0.5, and each end is closed back up to the source,
            ' 103.5 at -30 and 100.5 at 30.
            Assert.Equal("-30,103.5 -30,103 -20,102.5 -10,102 0,101.5 10,101 20,100.5 30,100 30,100.5", s.Line("CZ-Section Based", 100))
        End Using
    End Sub
    <Fact>
    Public Sub Copy_again_from_a_later_station_replaces_the_breakline_of_each_station()
        Using s As New Session()
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.CopySurface, FG, Nothing, 0)
            s.NewDestination("CQ")
            Dim c = s.Part(Of ControlCopySurface)("ControlCopySurface")
            c.m_txtVO.Text = "-0.5"
            Session.Click(c, "ButtonCopy")
            s.Form.ComboBoxStation.SelectedIndex = 1
            ' The station option at index 2 makes the second copy act on station 50 too.
            s.Form.cbStationOptions.SelectedIndex = 2
            Session.Pump()
            c.m_txtVO.Text = "-1"
            Session.Click(c, "ButtonCopy")
            ' At 50 each vertex is 1 below FG, so the first copy's line at -0.5 was replaced.
            Assert.Equal("-20,99.9 -15,100.05 -10,100.2 -5,100.35 0,100.5 5,100.35 10,100.2 15,100.05 20,99.9", s.Line("CQ-Section Based", 50))
            Dim bl = CType(s.Ed.Surfaces.Item("CQ-Section Based"), Autodesk.AECC.Interop.Land.AeccTinSurface).Breaklines
            ' Three breaklines, one per station, so the replaced lines were not kept alongside the
            ' new ones.
            Assert.Equal(3, bl.Cast(Of Autodesk.AECC.Interop.Land.AeccSurfaceBreakline)().Count())
        End Using
    End Sub
    <Fact>
    Public Sub Merge_of_overlapping_side_by_side_sources_within_the_gap_tolerance_writes_a_breakline_in_either_order()
        Using s As New Session()
            ' FG from -20 to -1 and EG from -3 to 30: they overlap without crossing.
            s.Choose(FormEditSectionSurfaces.OperationTabIndex.CopySurface, FG, Nothing)
            Dim cc = s.Part(Of ControlCopySurface)("ControlCopySurface")
            s.NewDestination("LF")
            cc.m_chkHO.Checked = True
            cc.m_txtHO_Left.Text = "-20" : cc.m_txtHO_Right.Text = "-1"
            Session.Click(cc, "ButtonCopy")
            s.SetCombo(s.Form, "cbSourceSurface", EG)
            s.NewDestination("RT")
            cc.m_txtHO_Left.Text = "-3" : cc.m_txtHO_Right.Text = "30"
            Session.Click(cc, "ButtonCopy")
            ' Each pair is source one, source two and destination, so both orders of the same two
            ' sources are merged.
            For Each pair In {({"LF", "RT", "G1"}), ({"RT", "LF", "G2"})}
                s.Choose(FormEditSectionSurfaces.OperationTabIndex.Merge, pair(0) & "-Section Based", Nothing)
                s.SetCombo(s.Form, "cbSourceTwoSurface", pair(1) & "-Section Based")
                Dim c = s.Part(Of ControlBatchMergeAcrossSections)("ControlBatchMergeAcrossSections")
                c.RadioButtonHigh.Checked = True
                s.NewDestination(pair(2))
                c.CheckBoxGapTolerance.Checked = True : c.NumericUpDownGapTolerance.Value = 3
                Session.Click(c, "ButtonMerge")
                ' LF's end at -1 is 102 - 0.03 = 101.97, and LF's part is kept in either order.
                Assert.StartsWith("-20,101.4 -10,101.7 -1,101.97 ", s.Line(pair(2) & "-Section Based", 100))
                Assert.EndsWith(" 20,101 30,100.5", s.Line(pair(2) & "-Section Based", 100))
            Next
        End Using
    End Sub
    <Fact>
    Public Sub Export_then_import_keeps_fractional_offsets_and_elevations_under_a_comma_decimal_culture()
        Using s As New Session()
            Dim csv = IO.Path.Combine(IO.Path.GetTempPath(), "EX-" & Guid.NewGuid().ToString("N") & ".txt")
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' A comma decimal culture, so a round trip that depended on the culture would lose or
            ' misread the fractions.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                s.Ed.FileManager.ExportSurfaceData(FG, csv)
                Dim data = s.Ed.FileManager.GetImportData(csv)
                ' Rounding to 6 places removes binary noise before the elevations at 100 are
                ' compared.
                Assert.Equal({101.4, 101.7, 102.0, 101.7, 101.4}, data(100).StationDataPoints.Select(Function(p) Math.Round(p.Elevation, 6)).ToArray())
            Finally
                ' The culture is restored and the file deleted even when an assert fails.
                Threading.Thread.CurrentThread.CurrentCulture = culture
                File.Delete(csv)
            End Try
        End Using
    End Sub
End Class
