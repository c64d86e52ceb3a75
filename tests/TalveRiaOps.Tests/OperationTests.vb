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
            Dim lines = tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & ":" & String.Join(",", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))).ToArray()
            Assert.Equal({"0+050.00m:BOTH ENDS OF: P1-FG-Section Based", "0+100.00m:BOTH ENDS OF: P1-FG-Section Based", "0+150.00m:BOTH ENDS OF: P1-FG-Section Based"}, lines)
        End Using
    End Sub
End Class
