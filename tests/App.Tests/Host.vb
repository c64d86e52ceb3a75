Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles

''' <summary>The host runner for the tests: a drawing made through the API, the plug-in NETLOADed once, commands run
''' with their replies, and the plug-in's message boxes and file dialogs answered as a user would.</summary>
Public Module Host
    ''' <summary>
    ''' Temporary folder that holds everything the tests write: the drawing, the survey working
    ''' folder and the files the tests build. Open creates it again each time, so deleting it
    ''' between runs is harmless.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "app002-tests")
    ''' <summary>
    ''' Rewritten on every Open, because MakeDrawing saves over it. Tests derive side files from
    ''' this path with Path.ChangeExtension, so "site.dwg" becomes, for example,
    ''' "site.grid.info.txt" in the same folder.
    ''' </summary>
    Public ReadOnly Property DrawingFile As String = Path.Combine(Folder, "site.dwg")
    ''' <summary>
    ''' Module-level flag that persists across tests in the same process. After the first Open it
    ''' keeps the plug-in from being NETLOADed a second time.
    ''' </summary>
    Private loaded As Boolean

    ''' <summary>Makes the test drawing, opens it as the active document and loads the plug-in (once).</summary>
    Public Function Open() As Document
        ' The folder must exist before MakeDrawing saves into it. CreateDirectory does nothing
        ' when the folder is already there.
        Directory.CreateDirectory(Folder)
        ' Points the survey working folder inside Folder. The survey test writes its database
        ' under Folder/Survey and opens it by name alone, so it relies on this setting.
        Autodesk.AECC.Interop.UiSurvey.AeccSurveyApplication.WorkingFolder = Path.Combine(Folder, "Survey")
        ' The drawing is rebuilt from scratch on every Open. Each test therefore starts from the
        ' same objects, whatever an earlier test changed or added.
        MakeDrawing(DrawingFile)
        Dim doc = HostRunner.OpenDrawing(DrawingFile)
        ' The plug-in is loaded only after a drawing is active, and only on the first call. Later
        ' tests reuse the loaded commands and their shared state.
        If Not loaded Then HostRunner.NetLoad(GetType(PribeNia_Civil_3D_Utilities_2015.Main).Assembly.Location) : loaded = True
        ' Drops replies and dialog answers an earlier test left unused. It also empties Seen, so
        ' Seen.Last() and Seen.Single() only see the dialogs of the current test.
        HostInput.Clear()
        Dialogs.Reset()
        Return doc
    End Function

    ''' <summary>Runs a command (or a LISP expression) with the replies to its prompts.</summary>
    Public Sub Run(command As String, ParamArray replies() As String)
        ' Clearing first keeps leftover replies from a previous command from being read as answers
        ' to this one's prompts.
        HostInput.Clear()
        HostInput.Enqueue(replies)
        ' The timer must be running before Execute. A modal dialog opened by the command blocks
        ' Execute until it closes, and only the timer's ticks can answer it.
        Dialogs.Start()
        HostRunner.Execute(command)
    End Sub

    ''' <summary>
    ''' Queries the active document's whole database on each call, so the result reflects changes a
    ''' command just made. Callers use First or Single, which throw when no object matches.
    ''' </summary>
    Public Function Objects(Of T As DBObject)() As List(Of T)
        Return Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.AllObjects.OfType(Of T)().ToList()
    End Function

    ''' <summary>
    ''' Commands that show a modeless form return while it stays open. This finds the first open
    ''' form of that type, or Nothing, so a form left open by an earlier test would be found
    ''' instead.
    ''' </summary>
    Public Function OpenForm(Of T As Form)() As T
        Return System.Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Searches nested containers too. Index (0) throws when no control has that name, and CType
    ''' throws when the control is not a T.
    ''' </summary>
    Public Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(f As Form, name As String)
        Ctl(Of Button)(f, name).PerformClick()
    End Sub

    ''' <summary>
    ''' Builds the fixed drawing the tests depend on. Its coordinates, names and styles are the
    ''' inputs that the expected values in JobTests are worked out from.
    ''' </summary>
    Public Sub MakeDrawing(file As String)
        ' The first argument builds the default tables (so the block table and model space exist),
        ' and the second means no document is attached.
        Dim db As New Database(True, True)
        Dim old = HostApplicationServices.WorkingDatabase
        ' The new database stays the working one for the whole build. The Finally restores the
        ' previous one even when a step throws, so a failed build does not leave later code on
        ' this unsaved database.
        HostApplicationServices.WorkingDatabase = db
        Try
            Using tr = db.TransactionManager.StartTransaction()
                Dim bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                Dim ms = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                ' alignment CL: a line east, then a left arc; alignment Spur has no sample lines
                Dim cl = CType(tr.GetObject(Alignment.Create(db, "CL", "", "0", "", ""), OpenMode.ForWrite), Alignment)
                ' The first element runs due east from the origin, 100 units long. Points beside
                ' it such as P1 (10,5) therefore have a bearing of 0 along the alignment.
                cl.Entities.AddFixedLine(New Point3d(0, 0, 0), New Point3d(100, 0, 0))
                ' Arc through a mid point at 45 degrees on a circle of radius 50 centred at
                ' (100,50): 100 + 50·sin45 = 135.355 and 50 − 50·cos45 = 14.645. It is a quarter
                ' turn to the left, ending due north at (150,50).
                cl.Entities.AddFixedCurve(New Point3d(100, 0, 0), New Point3d(135.35533905932738, 14.644660940672622, 0), New Point3d(150, 50, 0))
                Dim spur = CType(tr.GetObject(Alignment.Create(db, "Spur", "", "0", "", ""), OpenMode.ForWrite), Alignment)
                spur.Entities.AddFixedLine(New Point3d(0, 100, 0), New Point3d(0, 200, 0))
                ' The only sample line group belongs to CL. This is why the sample line listing
                ' offers CL alone.
                Dim slg = SampleLineGroup.Create("SLG1", cl.ObjectId)
                ' The listing test expects both sample lines to show as -15.000/12.000. The left
                ' value appears there as negative.
                SampleLine.Create("SL-20", slg, 20, 15, 12)
                SampleLine.Create("SL-60", slg, 60, 15, 12)
                ' COGO points: three near CL, P4 far from both alignments
                Dim pts = {New Point3d(10, 5, 1), New Point3d(20, -5, 2), New Point3d(40, 5, 3), New Point3d(-50, 30, 4)}
                For i = 0 To pts.Length - 1
                    ' Point numbers 1 to 4 and names P1 to P4 follow the array order. The rotation
                    ' expectations are worked from P1 (10,5), P2 (20,-5) and P3 (40,5).
                    ms.AppendEntity(New CogoPoint With {.PointNumber = CUInt(i + 1), .PointName = "P" & (i + 1), .Location = pts(i)})
                Next
                ' survey figures (non-planar), a feature line, a polyline and a 3D polyline
                Dim f1 As New SurveyFigure With {.Name = "EP1", .Layer = "V-EP"}
                ' Names and descriptions here feed the figure tests. EP1, 1BC22 and 123 are
                ' expected to get the descriptions EP, BC and ***, and 1BC22's "old" description
                ' and four vertices appear in the survey database update.
                f1.SetPoints(New Point3dCollection({New Point3d(0, 10, 10), New Point3d(10, 10, 11), New Point3d(20, 20, 10), New Point3d(30, 20, 12)}))
                Dim f2 As New SurveyFigure With {.Name = "1BC22", .Description = "old"}
                f2.SetPoints(New Point3dCollection({New Point3d(0, -10, 5), New Point3d(10, -10, 6), New Point3d(20, -15, 5), New Point3d(30, -10, 7)}))
                Dim f3 As New SurveyFigure With {.Name = "123"}
                f3.SetPoints(New Point3dCollection({New Point3d(0, -30, 5), New Point3d(10, -30, 6), New Point3d(20, -35, 5), New Point3d(30, -30, 7)}))
                ms.AppendEntity(f1) : ms.AppendEntity(f2) : ms.AppendEntity(f3)
                Dim fl As New FeatureLine With {.Name = "FL1"}
                ' FL1 is the only feature line. The cut and fill label test expects a label on it
                ' but none on the 2D polyline.
                fl.AddPoints(New Point3dCollection({New Point3d(0, 40, 1), New Point3d(20, 40, 2), New Point3d(40, 45, 1)}))
                ms.AppendEntity(fl)
                Dim pl As New Polyline
                pl.AddVertexAt(0, New Point2d(0, 60), 0, 0, 0) : pl.AddVertexAt(1, New Point2d(20, 60), 0, 0, 0)
                ms.AppendEntity(pl)
                ' Open (not closed) 3D polyline running due east. The label test looks for a
                ' bearing label starting with 90°00'00" with no figure name.
                ms.AppendEntity(New Polyline3d(Poly3dType.SimplePoly, New Point3dCollection({New Point3d(0, 70, 1), New Point3d(10, 70, 3)}), False))
                ' corridors: Road uses Typical twice (listed once), Ramp uses Ramp Asm
                Dim typical = CType(tr.GetObject(Assembly.Create(db, "Typical", New Point3d(0, -100, 0)), OpenMode.ForWrite), Assembly)
                ' Three subassemblies in this order. The corridor edit list expects "Left -
                ' LaneOutside", "Right - LaneOutside", "NoSide - Crown".
                typical.AddSubassembly("LaneOutside", SubassemblySideType.Left)
                typical.AddSubassembly("LaneOutside", SubassemblySideType.Right)
                typical.AddSubassembly("Crown", SubassemblySideType.None)
                Dim ramp = CType(tr.GetObject(Assembly.Create(db, "Ramp Asm", New Point3d(20, -100, 0)), OpenMode.ForWrite), Assembly)
                ramp.AddSubassembly("Shoulder", SubassemblySideType.Right)
                Dim civil = CivilDocument.GetCivilDocument(db)
                Dim road = CType(tr.GetObject(civil.CorridorCollection.Add("Road"), OpenMode.ForWrite), Corridor)
                Dim bl = road.Baselines.Add("BL1", cl.ObjectId)
                ' Two regions on BL1 both use Typical, yet the assembly list is expected to show
                ' only "R1 | Typical".
                bl.BaselineRegions.Add("R1", typical.ObjectId, 0, 50)
                bl.BaselineRegions.Add("R2", typical.ObjectId, 50, 100)
                Dim rc = CType(tr.GetObject(civil.CorridorCollection.Add("Ramp"), OpenMode.ForWrite), Corridor)
                rc.Baselines.Add("BL2", spur.ObjectId).BaselineRegions.Add("R1", ramp.ObjectId, 0, 100)
                ' styles
                Dim ls = civil.Styles.LabelStyles
                ' "PR Cut" is the style the cut and fill label test expects on the new label.
                ls.GeneralLineLabelStyles.Add("PR Cut and Fill") : ls.GeneralLineLabelStyles.Add("EX Azimuth") : ls.GeneralLineLabelStyles.Add("PR Cut")
                ls.GeneralCurveLabelStyles.Add("EX Radius Length Delta")
                ls.PointLabelStyles.LabelStyles.Add("Elevation")
                ' Name starts with world-oriented labels, while Elevation does not. After the 2D
                ' export preparation, Elevation is expected to be world-oriented too.
                CType(tr.GetObject(ls.PointLabelStyles.LabelStyles.Add("Name"), OpenMode.ForWrite), LabelStyle).Orientation = OrientationReferenceType.WorldCoordinateSystem
                ' Both expressions start with the factor 0.100. The leader scale tests expect that
                ' factor to be replaced, for example by 5 or 2.5.
                ls.ProfileLabelStyles.CurveLabelStyles.Expressions.Add("Grade In to Angle (10:1)", "", "({Grade In}*0.100)*(180/PI)")
                ls.ProfileLabelStyles.CurveLabelStyles.Expressions.Add("Grade Out to Angle (10:1)", "", "({Grade Out}*0.100)*(180/PI)")
                ' Each block holds one circle of radius 0.5. The export preparation test expects
                ' TREE-c3d to hold exactly one entity.
                For Each b In {"TREE", "MH", "MH-c3d", "x01"}
                    Dim btr As New BlockTableRecord With {.Name = b}
                    bt.Add(btr)
                    btr.AppendEntity(New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5))
                Next
                ' Each entry is "style name|block name". Split always gives two parts, even for
                ' "Plain|", whose empty block part leaves that style's marker unchanged.
                For Each ps In {"Tree|TREE", "Manhole|MH-c3d", "Cross|x01", "Plain|"}
                    Dim p = ps.Split("|"c)
                    Dim st = CType(tr.GetObject(civil.Styles.PointStyles.Add(p(0)), OpenMode.ForWrite), PointStyle)
                    ' In a single-line If, every statement after Then (including the one after the
                    ' colon) runs only when the condition holds.
                    If p(1) <> "" Then st.MarkerType = PointMarkerDisplayType.UseBlockSymbolForMarker : st.MarkerSymbolName = p(1)
                Next
                ' The transaction is committed before SaveAs, so the saved file contains the
                ' objects built above.
                tr.Commit()
            End Using
            db.SaveAs(file, DwgVersion.Current)
        Finally
            HostApplicationServices.WorkingDatabase = old
        End Try
    End Sub
End Module

''' <summary>Answers the modal dialogs the plug-in opens (message boxes, file dialogs, input boxes, its own dialogs):
''' each answer is a button text, "file:path" for a file dialog or "text:value" for an input box. The texts of the
''' dialogs seen are kept.</summary>
Public Module Dialogs
    ''' <summary>
    ''' One answer is consumed per modal dialog, in the order queued. Tests queue them with Answer
    ''' before or between Run calls.
    ''' </summary>
    Public ReadOnly Answers As New Queue(Of String)
    ''' <summary>
    ''' One entry per answered dialog, in the form "title: text -&gt; answer". Tests search it for
    ''' message texts.
    ''' </summary>
    Public ReadOnly Seen As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread. It fires while a modal dialog runs its
    ''' own message loop, which lets Tick answer dialogs that block Execute.
    ''' </summary>
    Private WithEvents timer As Timer
    Private ReadOnly known As New HashSet(Of Form)

    Public Sub Reset()
        Answers.Clear() : Seen.Clear()
    End Sub

    ''' <summary>
    ''' Successive calls append, so answers for several dialogs can be queued in one call or in
    ''' several.
    ''' </summary>
    Public Sub Answer(ParamArray items() As String)
        For Each i In items : Answers.Enqueue(i) : Next
    End Sub

    Public Sub Start()
        known.Clear()
        For Each f As Form In System.Windows.Forms.Application.OpenForms : known.Add(f) : Next
        ' Created once with a 100 ms interval and started again on every Run.
        If timer Is Nothing Then timer = New Timer With {.Interval = 100}
        timer.Start()
    End Sub

    ''' <summary>
    ''' Depth-first list of every descendant control, each parent before its children. The form
    ''' passed in is not part of the list.
    ''' </summary>
    Private Function All(c As Control) As IEnumerable(Of Control)
        Dim l As New List(Of Control)
        For Each x As Control In c.Controls : l.Add(x) : l.AddRange(All(x)) : Next
        Return l
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles timer.Tick
        ' OpenForms lists forms in opening order, so the last visible modal one is the innermost
        ' dialog. Modeless forms are skipped; the tests drive those directly.
        Dim top = System.Windows.Forms.Application.OpenForms.OfType(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal)
        ' With no modal dialog open, nothing is dequeued. Queued answers wait for the next dialog.
        If top Is Nothing Then Exit Sub
        Dim text = top.Text & ": " & String.Join(" ", All(top).Where(Function(c) TypeOf c Is System.Windows.Forms.Label).Select(Function(c) c.Text))
        ' A form of this type keeps its message in a non-public field rather than in a Label, so
        ' the message is read by reflection. If the field is absent, the message part becomes
        ' empty.
        If top.GetType().Name = "MessageBoxForm" Then text = top.Text & ": " & CStr(top.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(top))
        ' An unexpected dialog takes "Cancel". This presses a Cancel button, or closes the dialog
        ' when it has none.
        Dim a = If(Answers.Count > 0, Answers.Dequeue(), "Cancel")
        Seen.Add(text & " -> " & a)
        ' "click:name" presses a button found by control name, not by text, and leaves the dialog
        ' open. This drives a dialog's own buttons, as in "click:btnSave" for the settings dialog.
        If a.StartsWith("click:") Then
            Dim b = CType(top.Controls.Find(a.Substring(6), True)(0), Button)
            top.BeginInvoke(New Action(Sub() b.PerformClick()))
            Exit Sub
        ElseIf a.StartsWith("file:") Then
            ' The path goes into the second combo box whose type name lacks "Dir". ElementAt(1)
            ' throws when the dialog has fewer than two such combo boxes.
            Dim cb = All(top).OfType(Of ComboBox)().Where(Function(c) Not c.GetType().Name.Contains("Dir")).ElementAt(1)
            cb.Text = a.Substring(5)
            ' The answer becomes the Open or Save button's text, so the shared lookup below
            ' presses it.
            a = All(top).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").Text
        ElseIf a.StartsWith("text:") Then
            ' "text:2.5" puts 2.5 into the first text box and then presses OK.
            All(top).OfType(Of TextBox)().First().Text = a.Substring(5)
            a = "OK"
        End If
        ' Matching ignores "&", so a button labelled "&Yes" matches "Yes". When no button matches,
        ' the dialog is closed instead.
        Dim btn = All(top).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = a)
        ' clicked after this tick, so the dialogs the click opens are answered by the next ticks
        top.BeginInvoke(New Action(Sub() If btn IsNot Nothing Then btn.PerformClick() Else top.Close()))
    End Sub
End Module
