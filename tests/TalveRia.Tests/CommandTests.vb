Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.DatabaseServices
Imports TalveRia
Imports Autodesk.AutoCAD.Runtime

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The plug-in's commands run from the host runner on the drawing made by Host.</summary>
Public Class CommandTests
    Private Const EGS As String = "P-EG-Section Based"

    <Fact>
    Public Sub CreateSectionSurfaces_dialog_makes_section_based_copies_of_the_checked_surfaces()
        Using h As New Host()
            h.Run("BCCreateSectionSurfaces")
            Dim f = Host.OpenForm(Of CreateXSsurfaces)()
            Assert.Equal({"EG", "FG"}, Host.Ctl(Of CheckedListBox)(f, "clbSurfaces").CheckedItems.Cast(Of Object)().Select(Function(o) o.ToString()))
            Dim list = Host.Ctl(Of CheckedListBox)(f, "clbSurfaces")
            list.SetItemChecked(0, False) : list.SetItemChecked(1, False)
            Host.Ctl(Of Button)(f, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            Assert.Equal("Cannot continue, this operation requires at least one selected TIN surface, one alignment and one sample line group.", h.Messages.Single())
            list.SetItemChecked(0, True)
            HostInput.Enqueue("")
            Host.Ctl(Of Button)(f, "btnAlign").PerformClick()
            HostInput.Enqueue(h.HandleOf("Centerline"))
            Host.Ctl(Of Button)(f, "btnAlign").PerformClick()
            Assert.Equal("SLG-1", Host.Ctl(Of ComboBox)(f, "cbGroups").Text)
            Host.Ctl(Of TextBox)(f, "txtPrefix").Text = "D-"
            Host.Ctl(Of Button)(f, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            Dim s = h.Surface("D-EG-Section Based")
            Assert.NotNull(s)
            Assert.Null(h.Surface("D-FG-Section Based"))
            Assert.Equal(3, s.BreaklinesDefinition.Count)
            ' The group samples the copy instead of EG; FG stays sampled.
            Dim g = h.All(Of SampleLineGroup)().Single()
            Assert.Equal({"D-EG-Section Based", "FG"}, g.GetSectionSources().Cast(Of SectionSource)().Select(Function(x) CType(x.SourceId.GetObject(OpenMode.ForRead), TinSurface).Name).OrderBy(Function(n) n))
            Assert.Equal("_No Display", h.Surface("EG").StyleName)
            Host.Ctl(Of Button)(f, "btnClose").PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub CreateSectionSurfacesOld_takes_alignment_and_prefix_from_the_command_line()
        Using h As New Host()
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "P-")
            For Each name In {EGS, "P-FG-Section Based"}
                Dim s = h.Surface(name)
                Assert.Equal({"000050.000", "000100.000", "000150.000"}, Enumerable.Range(0, s.BreaklinesDefinition.Count).Select(Function(i) s.BreaklinesDefinition(i).Description.Split("|"c)(1)))
            Next
            ' Each section now samples a copy, and the copy has the source's elevations along the sample line.
            Assert.True(h.All(Of Section)().All(Function(x) CType(x.SurfaceId.GetObject(OpenMode.ForRead), TinSurface).Name.EndsWith("-Section Based")))
            Assert.Equal(h.Surface("EG").FindElevationAtXY(100, 12.5), h.Surface(EGS).FindElevationAtXY(100, 12.5), 6)
        End Using
    End Sub

    <Fact>
    Public Sub CreateSectionSurfacesOld_refuses_a_missing_pick_a_wrong_object_and_a_reserved_character()
        Using h As New Host()
            h.Run("BCCreateSectionSurfacesOld", "")
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("EG"))
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "A/B")
            Assert.Equal({"No alignment selected.", "The selected object is not an alignment. Please select an alignment.",
                          "The following characters are not valid in section surface names: <>/\"":;=|,*?`"}, h.Messages)
            Assert.Equal(2, h.All(Of TinSurface)().Count)
        End Using
    End Sub

    <Fact>
    Public Sub LaunchSectionSurfaceEditor_opens_the_editor_and_its_buttons_work()
        Using h As New Host()
            h.Run("BCLaunchSectionSurfaceEditor")
            Assert.Equal("No section based surface available in the current drawing. Please use the Make Section Surfaces command to create section based surfaces.", h.Messages.Single())
            ' EG gets its section based copy through the dialog; FG stays as it is.
            h.Run("BCCreateSectionSurfaces")
            Dim d = Host.OpenForm(Of CreateXSsurfaces)()
            Dim list = Host.Ctl(Of CheckedListBox)(d, "clbSurfaces")
            list.SetItemChecked(1, False)
            Host.Ctl(Of Button)(d, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            h.Run("BCLaunchSectionSurfaceEditor")
            Dim f = Host.OpenForm(Of FormEditSectionSurfaces)()
            Assert.Equal("0+050.00m", Host.Ctl(Of ComboBox)(f, "ComboBoxStation").Text)
            Assert.Equal({0.0, -200, 60, -175}, Autodesk.AutoCAD.Interop.AcadApplication.LastZoomWindow)
            Host.Ctl(Of Button)(f, "ButtonNext").PerformClick()
            Assert.Equal("0+100.00m", Host.Ctl(Of ComboBox)(f, "ComboBoxStation").Text)
            Assert.Equal({70.0, -200, 130, -175}, Autodesk.AutoCAD.Interop.AcadApplication.LastZoomWindow)
            Host.Ctl(Of Button)(f, "ButtonBack").PerformClick()
            Assert.Equal(0.0, Autodesk.AutoCAD.Interop.AcadApplication.LastZoomWindow(0))
            Host.Ctl(Of ToolStripButton)(f, "m_btnRefresh").PerformClick()
            Assert.Equal(3, Host.Ctl(Of ComboBox)(f, "ComboBoxStation").Items.Count)
            ' The UCS follows the section view (offset -30 and elevation 90 at its lower left corner 0,-200) until toggled off.
            Dim ucs = h.Doc.Editor.CurrentUserCoordinateSystem
            Assert.Equal({30.0, -290.0}, {ucs(0, 3), ucs(1, 3)})
            Host.Ctl(Of ToolStripButton)(f, "m_btnUCS").PerformClick()
            Assert.True(h.Doc.Editor.CurrentUserCoordinateSystem = Autodesk.AutoCAD.Geometry.Matrix3d.Identity)
            For Each b In {"m_btnEventViewer", "m_btnSectionSources", "m_btnSampleLineGroupProps"}
                Host.Ctl(Of ToolStripButton)(f, b).PerformClick()
            Next
            h.RunSent()
            Assert.Contains("Event Viewer", h.Printed)
            Assert.Contains("Section Sources of sample line group SLG-1:", h.Printed)
            Assert.Contains("SL-3" & vbTab & "station 150.00" & vbTab & "sections: 2", h.Printed)
            Assert.Contains("EG-Section Based" & vbTab & "sampled: True" & vbTab & "style: Existing Ground", h.Printed)
            h.Run("BCCreateSectionSurfacesOld", h.HandleOf("Centerline"), "Q-")
            Assert.Equal("Please close the Section Surface Editor.", h.Messages.Last())
            list.SetItemChecked(list.Items.IndexOf("FG"), True)
            Host.Ctl(Of Button)(d, "btnCreateSurfaces").PerformClick()
            Host.Pump()
            Assert.Equal({"Please close the Section Surface Editor.", "Unable to create SSE object."}, h.Messages.Skip(h.Messages.Count - 2))
            d.Close()
            Host.Ctl(Of Button)(f, "ButtonClose").PerformClick()
            Host.Pump()
            Assert.Null(Host.OpenForm(Of FormEditSectionSurfaces)())
            Assert.Null(h.Surface("Q-EG-Section Based"))
            Assert.Null(h.Surface("FG-Section Based"))
        End Using
    End Sub

    <Fact>
    Public Sub TalveRiaIsLoaded_answers_T()
        Using h As New Host()
            h.Run("(TalveRiaIsLoaded)")
            Assert.EndsWith("T", h.Printed.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub Section_view_snap_is_tagged_off_and_on_again()
        Using h As New Host()
            h.Run("DISABLESECTIONVIEWSNAP")
            Assert.All(h.All(Of SectionView)(), Sub(v) Assert.NotNull(v.GetXDataForApplication("BC_DISABLE_SNAP")))
            h.Run("ENABLESECTIONVIEWSNAP")
            Assert.All(h.All(Of SectionView)(), Sub(v) Assert.Null(v.GetXDataForApplication("BC_DISABLE_SNAP")))
        End Using
    End Sub

    <Fact>
    Public Sub Section_based_names_follow_the_suffix_and_station_format()
        Assert.Equal("EG-Section Based", UtilitySectionSurface.FormatSectionBasedSurfaceName("EG"))
        Assert.True(UtilitySectionSurface.IsSectionBasedSurfaceName("P-EG-Section Based"))
        Assert.False(UtilitySectionSurface.IsSectionBasedSurfaceName("EG"))
        Assert.Equal("P-EG-Section Based|000050.000", UtilitySectionSurface.FormatSectionBasedBreaklineName(50.0, "P-EG-Section Based"))
    End Sub
End Class
