Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports TalveRia
Imports Autodesk.AutoCAD.Runtime

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The plug-in's commands run from the host runner on the drawing made by Host.</summary>
Public Class CommandTests
    ''' <summary>
    ''' Name of EG's section based copy made with the P- prefix, shared by several tests below.
    ''' </summary>
    Private Const EGS As String = "P-EG-Section Based"

    <Fact>
    Public Sub CreateSectionSurfaces_dialog_makes_section_based_copies_of_the_checked_surfaces()
        Using h As New Host()
            h.Run("BCCreateSectionSurfaces")
            Dim f = Host.OpenForm(Of CreateXSsurfaces)()
            ' Both TIN surfaces, EG and FG, start checked when the dialog opens.
            Assert.Equal({"EG", "FG"}, Host.Ctl(Of CheckedListBox)(f, "clbSurfaces").CheckedItems.Cast(Of Object)().Select(Function(o) o.ToString()))
            Dim list = Host.Ctl(Of CheckedListBox)(f, "clbSurfaces")
            list.SetItemChecked(0, False) : list.SetItemChecked(1, False)
            Host.Ctl(Of Button)(f, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            ' With nothing checked, the create click shows this single message and makes nothing.
            Assert.Equal("Cannot continue, this operation requires at least one selected TIN surface, one alignment and one sample line group.", h.Messages.Single())
            list.SetItemChecked(0, True)
            ' The first alignment click gets an empty reply. The second gets Centerline's handle,
            ' after which the group combo shows SLG-1.
            HostInput.Enqueue("")
            Host.Ctl(Of Button)(f, "btnAlign").PerformClick()
            HostInput.Enqueue(h.HandleOf("Centerline"))
            Host.Ctl(Of Button)(f, "btnAlign").PerformClick()
            Assert.Equal("SLG-1", Host.Ctl(Of ComboBox)(f, "cbGroups").Text)
            Host.Ctl(Of TextBox)(f, "txtPrefix").Text = "D-"
            ' With prefix D- and only EG checked, only D-EG-Section Based is made.
            Host.Ctl(Of Button)(f, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            Dim s = h.Surface("D-EG-Section Based")
            Assert.NotNull(s)
            Assert.Null(h.Surface("D-FG-Section Based"))
            ' There are three breaklines, one per sample line, at stations 50, 100 and 150 as the
            ' next test shows.
            Assert.Equal(3, s.BreaklinesDefinition.Count)
            ' The group samples the copy instead of EG; FG stays sampled.
            Dim g = h.All(Of SampleLineGroup)().Single()
            Assert.Equal({"D-EG-Section Based", "FG"}, g.GetSectionSources().Cast(Of SectionSource)().Select(Function(x) CType(x.SourceId.GetObject(OpenMode.ForRead), TinSurface).Name).OrderBy(Function(n) n))
            ' The source EG is switched to the _No Display style once its copy is made.
            Assert.Equal("_No Display", h.Surface("EG").StyleName)
            Host.Ctl(Of Button)(f, "btnClose").PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub CreateSectionSurfacesOld_takes_alignment_and_prefix_from_the_command_line()
        Using h As New Host()
            ' The extra arguments answer the command's prompts in order: first the alignment
            ' handle, then the prefix.
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "P-")
            For Each name In {EGS, "P-FG-Section Based"}
                Dim s = h.Surface(name)
                ' Each breakline description is "surface|station", so element 1 gives the station
                ' in 000050.000 form.
                Assert.Equal({"000050.000", "000100.000", "000150.000"}, Enumerable.Range(0, s.BreaklinesDefinition.Count).Select(Function(i) s.BreaklinesDefinition(i).Description.Split("|"c)(1)))
            Next
            ' Each section now samples a copy, and the copy has the source's elevations along the sample line.
            Assert.True(h.All(Of Section)().All(Function(x) CType(x.SurfaceId.GetObject(OpenMode.ForRead), TinSurface).Name.EndsWith("-Section Based")))
            ' The two elevations must agree to 6 decimal places at (100, 12.5).
            Assert.Equal(h.Surface("EG").FindElevationAtXY(100, 12.5), h.Surface(EGS).FindElevationAtXY(100, 12.5), 6)
        End Using
    End Sub

    <Fact>
    Public Sub CreateSectionSurfacesOld_refuses_a_missing_pick_a_wrong_object_and_a_reserved_character()
        Using h As New Host()
            ' Three runs: an empty pick, EG's handle (not an alignment), and prefix A/B with its
            ' reserved slash. Each run stops with one message.
            h.Run("BCCreateSectionSurfacesOld", "")
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("EG"))
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "A/B")
            Assert.Equal({"No alignment selected.", "The selected object is not an alignment. Please select an alignment.",
                          "The following characters are not valid in section surface names: <>/\"":;=|,*?`"}, h.Messages)
            ' Only EG and FG remain, so none of the refused runs made a surface.
            Assert.Equal(2, h.All(Of TinSurface)().Count)
        End Using
    End Sub

    <Fact>
    Public Sub LaunchSectionSurfaceEditor_opens_the_editor_and_its_buttons_work()
        Using h As New Host()
            h.Run("BCLaunchSectionSurfaceEditor")
            ' Before any section based surface exists, the editor refuses to open.
            Assert.Equal("No section based surface available in the current drawing. Please use the Make Section Surfaces command to create section based surfaces.", h.Messages.Single())
            ' EG gets its section based copy through the dialog; FG stays as it is.
            h.Run("BCCreateSectionSurfaces")
            Dim d = Host.OpenForm(Of CreateXSsurfaces)()
            Dim list = Host.Ctl(Of CheckedListBox)(d, "clbSurfaces")
            ' Unchecking index 1 (FG) leaves only EG checked. With no prefix typed, the copy is
            ' named EG-Section Based.
            list.SetItemChecked(1, False)
            Host.Ctl(Of Button)(d, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            h.Run("BCLaunchSectionSurfaceEditor")
            Dim f = Host.OpenForm(Of FormEditSectionSurfaces)()
            ' The editor opens on the first station, 50, and zooms to its section view from
            ' (0,-200) to (60,-175). Next moves 70 units right for station 100.
            Assert.Equal("0+050.00m", Host.Ctl(Of ComboBox)(f, "ComboBoxStation").Text)
            Assert.Equal({0.0, -200, 60, -175}, Autodesk.AutoCAD.Interop.AcadApplication.LastZoomWindow)
            Host.Ctl(Of Button)(f, "ButtonNext").PerformClick()
            Assert.Equal("0+100.00m", Host.Ctl(Of ComboBox)(f, "ComboBoxStation").Text)
            Assert.Equal({70.0, -200, 130, -175}, Autodesk.AutoCAD.Interop.AcadApplication.LastZoomWindow)
            Host.Ctl(Of Button)(f, "ButtonBack").PerformClick()
            ' Back returns to station 50, whose window starts at x = 0.
            Assert.Equal(0.0, Autodesk.AutoCAD.Interop.AcadApplication.LastZoomWindow(0))
            Host.Ctl(Of ToolStripButton)(f, "m_btnRefresh").PerformClick()
            ' Refresh keeps all three stations in the combo.
            Assert.Equal(3, Host.Ctl(Of ComboBox)(f, "ComboBoxStation").Items.Count)
            ' The UCS follows the section view (offset -30 and elevation 90 at its lower left corner 0,-200) until toggled off.
            Dim ucs = h.Doc.Editor.CurrentUserCoordinateSystem
            ' The UCS origin is the corner minus offset and elevation: (0 - (-30), -200 - 90) =
            ' (30, -290). So drawing x = 30 + offset and y = -290 + elevation.
            Assert.Equal({30.0, -290.0}, {ucs(0, 3), ucs(1, 3)})
            Host.Ctl(Of ToolStripButton)(f, "m_btnUCS").PerformClick()
            ' Toggling the UCS button off restores the world UCS.
            Assert.True(h.Doc.Editor.CurrentUserCoordinateSystem = Autodesk.AutoCAD.Geometry.Matrix3d.Identity)
            ' These buttons send commands rather than acting at once. RunSent runs them so their
            ' output reaches Printed.
            For Each b In {"m_btnEventViewer", "m_btnSectionSources", "m_btnSampleLineGroupProps"}
                Host.Ctl(Of ToolStripButton)(f, b).PerformClick()
            Next
            h.RunSent()
            Assert.Contains("Event Viewer", h.Printed)
            Assert.Contains("Section Sources of sample line group SLG-1:", h.Printed)
            ' SL-3 is the sample line at station 150 and has two sections, one per sampled
            ' surface.
            Assert.Contains("SL-3" & vbTab & "station 150.00" & vbTab & "sections: 2", h.Printed)
            Assert.Contains("EG-Section Based" & vbTab & "sampled: True" & vbTab & "style: Existing Ground", h.Printed)
            ' While the editor is open, both the command and the dialog refuse to make copies.
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "Q-")
            Assert.Equal("Please close the Section Surface Editor.", h.Messages.Last())
            list.SetItemChecked(list.Items.IndexOf("FG"), True)
            Host.Ctl(Of Button)(d, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            ' The dialog's refusal shows two messages in a row, the editor warning first.
            Assert.Equal({"Please close the Section Surface Editor.", "Unable to create SSE object."}, h.Messages.Skip(h.Messages.Count - 2))
            d.Close()
            Host.Ctl(Of Button)(f, "ButtonClose").PerformClick()
            Host.Pump()
            Assert.Null(Host.OpenForm(Of FormEditSectionSurfaces)())
            Assert.Null(h.Surface("Q-EG-Section Based"))
            ' After the editor closes, neither refused run has left a copy behind.
            Assert.Null(h.Surface("FG-Section Based"))
        End Using
    End Sub

    <Fact>
    Public Sub TalveRiaIsLoaded_answers_T()
        Using h As New Host()
            h.Run("(TalveRiaIsLoaded)")
            ' The lisp function prints T, checked at the end of the trimmed output.
            Assert.EndsWith("T", h.Printed.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub Section_view_snap_is_tagged_off_and_on_again()
        Using h As New Host()
            h.Run("DISABLESECTIONVIEWSNAP")
            ' DISABLESECTIONVIEWSNAP tags every section view with BC_DISABLE_SNAP xdata, and
            ' ENABLESECTIONVIEWSNAP removes the tag from each one.
            Assert.All(h.All(Of SectionView)(), Sub(v) Assert.NotNull(v.GetXDataForApplication("BC_DISABLE_SNAP")))
            h.Run("ENABLESECTIONVIEWSNAP")
            Assert.All(h.All(Of SectionView)(), Sub(v) Assert.Null(v.GetXDataForApplication("BC_DISABLE_SNAP")))
        End Using
    End Sub

    ''' <summary>The editor on section based copies P-EG and P-FG, with a tab chosen.</summary>
    Private Shared Function OpenEditor(ByVal h As Host, ByVal tab As FormEditSectionSurfaces.OperationTabIndex) As FormEditSectionSurfaces
        ' P-EG and P-FG copies are made first, so the editor has section based surfaces to open
        ' on.
        h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "P-")
        h.Run("BCLaunchSectionSurfaceEditor")
        Dim f = Host.OpenForm(Of FormEditSectionSurfaces)()
        f.TabControlOperations.SelectedIndex = tab
        ' Pump lets the tab change handlers run before the form is returned.
        Host.Pump()
        Return f
    End Function

    <Fact>
    Public Sub Copy_with_an_unreadable_vertical_offset_says_so_and_copies_nothing()
        Using h As New Host()
            Dim f = OpenEditor(h, FormEditSectionSurfaces.OperationTabIndex.CopySurface)
            Dim c = f.ControlCopySurface
            ' A lone minus sign is left in the box while typing; a left offset typed after it enables Copy again.
            c.m_txtVO.Text = "-"
            c.m_txtHO_Left.Text = "1"
            Assert.True(c.ButtonCopy.Enabled)
            ' Clearing HostInput lets the last assert see whether the copy queued anything.
            HostInput.Clear()
            c.ButtonCopy.PerformClick()
            Host.Pump()
            ' The vertical offset "-" fails to parse, and the parse error text is shown as the
            ' only message.
            Assert.Equal("Input string was not in a correct format.", h.Messages.Single())
            ' A copy would have sent its regen.
            Dim sent As String = Nothing
            ' TryRead must not yield a non-null input, since no copy ran and so no regen was sent.
            Assert.False(HostInput.TryRead(sent) AndAlso sent IsNot Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub Repair_needs_no_edge_and_no_other_boundary_while_Trim_and_Extend_need_an_edge()
        Using h As New Host()
            Dim f = OpenEditor(h, FormEditSectionSurfaces.OperationTabIndex.Extend)
            Dim c = f.ControlBatchExtendAcrossSections
            ' With neither edge checked, Extend and Trim stay disabled.
            c.CheckBoxEditLeft.Checked = False
            c.CheckBoxEditRight.Checked = False
            Assert.False(c.ButtonExtend.Enabled OrElse c.ButtonTrim.Enabled)
            ' Picking the source surface as the destination enables Repair.
            f.cbDestinationSurface.SelectedIndex = f.cbSourceSurface.SelectedIndex
            Host.Pump()
            Assert.True(c.ButtonRepair.Enabled)
            c.ButtonRepair.PerformClick()
            Host.Pump()
            ' Repair asks for confirmation, naming the source surface after two line feeds.
            Assert.StartsWith("Please confirm repair to surface:" & vbLf & vbLf & f.cbSourceSurface.Text, h.Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub Tabular_editor_pick_takes_a_drawing_point_with_the_section_view_UCS_off()
        Using h As New Host()
            Dim f = OpenEditor(h, FormEditSectionSurfaces.OperationTabIndex.Edit)
            ' With the section view UCS off, the picked point is read in world coordinates.
            f.m_btnUCS.PerformClick()
            ' EGS's 2D polylines sit on the layer named by Format2DPolylineLayerName. The one
            ' whose first vertex lies in x 0..60 belongs to the view at station 50.
            Dim line = h.All(Of Polyline)().Single(Function(p) p.Layer = UtilitySectionSurface.Format2DPolylineLayerName(EGS) AndAlso p.GetPoint2dAt(0).X >= 0 AndAlso p.GetPoint2dAt(0).X <= 60)
            ' The handle answers the tabular editor's polyline pick.
            HostInput.Enqueue(line.Handle.ToString())
            f.ControlEditInSection.ButtonTabularEditor.PerformClick()
            Host.Pump()
            Dim t = Host.OpenForm(Of ControlEditInSection_TabularEditor)()
            Dim g = t.DataGridViewVertices
            ' Row 3, column 1 is made current, so the pick edits that vertex.
            g.CurrentCell = g.Rows(3).Cells(1)
            ' The view at 50 has offset -30 and elevation 90 at its lower left corner 0,-200.
            HostInput.Clear()
            ' World point 45,-189 in that view gives offset 45 - 30 = 15 and elevation -189 + 290
            ' = 101.
            HostInput.Enqueue("45,-189")
            t.ButtonPick.PerformClick()
            Host.Pump()
            Assert.Equal(15.0, CDbl(g.Rows(3).Cells(1).Value), 6)
            Assert.Equal(101.0, CDbl(g.Rows(3).Cells(2).Value), 6)
            ' The polyline's vertex 3 moves to the picked point as well as the grid row.
            Assert.Equal(New Autodesk.AutoCAD.Geometry.Point2d(45, -189), CType(line.ObjectId.GetObject(OpenMode.ForRead), Polyline).GetPoint2dAt(3))
        End Using
    End Sub

    <Fact>
    Public Sub Older_tabular_editor_loads_the_chosen_surface_once_and_inserts_into_an_empty_table()
        Using h As New Host()
            Dim f = OpenEditor(h, FormEditSectionSurfaces.OperationTabIndex.Edit)
            Dim t As New AcSectionSurfaceEditor.TabularEditor()
            t.SurfaceName = "P-FG-Section Based"
            t.Editor = f.Editor
            ' Uses the station of the editor's current section.
            t.CurrentStation = f.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Station
            t.Show()
            Host.Pump()
            Dim g = Host.Ctl(Of DataGridView)(t, "DataGridView1")
            Dim cb = Host.Ctl(Of ComboBox)(t, "surfaceComboBox")
            Assert.Equal("P-FG-Section Based", cb.Text)
            ' P-FG's first point has elevation 100.6. Switching the combo to EGS reloads the table
            ' with 102.5, so the table follows the chosen surface.
            Assert.Equal(100.6, t.StationDataPoints(0).Elevation, 6)
            cb.Text = EGS
            Host.Pump()
            Assert.Equal(102.5, t.StationDataPoints(0).Elevation, 6)
            Assert.Equal(3, g.Columns.Count)
            ' Button2 removes the current row, so deleting from the last row down empties the
            ' table.
            Do While g.Rows.Count > 0
                g.CurrentCell = g.Rows(g.Rows.Count - 1).Cells(1)
                Host.Ctl(Of Button)(t, "Button2").PerformClick()
            Loop
            Host.Ctl(Of Button)(t, "insertButton").PerformClick()
            ' Insert on an empty table makes one row and a polyline with one vertex.
            Assert.Equal(1, g.Rows.Count)
            Assert.Equal(1, CType(t.Polyline.ObjectId.GetObject(OpenMode.ForRead), Polyline).NumberOfVertices)
            t.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Preview_delay_Set_with_an_empty_box_keeps_the_delay()
        Using d As New ProgressDlg()
            d.Show()
            d.setDelay = 2.5
            d.m_txtDelay.Text = ""
            d.m_btnSet.PerformClick()
            ' With an empty box, Set leaves the delay at 2.5 and writes it back into the box.
            Assert.Equal("2.5", d.m_txtDelay.Text)
            Assert.Equal(2.5, d.setDelay)
        End Using
    End Sub

    <Fact>
    Public Sub Section_based_names_follow_the_suffix_and_station_format()
        ' The name gets the "-Section Based" suffix. P-EG-Section Based counts as section based,
        ' while plain EG does not.
        Assert.Equal("EG-Section Based", UtilitySectionSurface.FormatSectionBasedSurfaceName("EG"))
        Assert.True(UtilitySectionSurface.IsSectionBasedSurfaceName("P-EG-Section Based"))
        Assert.False(UtilitySectionSurface.IsSectionBasedSurfaceName("EG"))
        ' Breakline names join surface and station with "|", with 50.0 written as 000050.000.
        Assert.Equal("P-EG-Section Based|000050.000", UtilitySectionSurface.FormatSectionBasedBreaklineName(50.0, "P-EG-Section Based"))
    End Sub
End Class
