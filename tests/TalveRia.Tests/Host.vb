Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The host runner with the plug-in NETLOADed, on a new copy of a drawing made here: alignment "Centerline" (0,0 to
''' 200,0), TIN surfaces EG and FG, sample line group SLG-1 with sample lines at 50, 100 and 150 (30 left and right)
''' sampling both surfaces, and a section view per sample line. Message boxes are answered OK and their texts kept;
''' what the commands print is kept.
''' </summary>
Friend NotInheritable Class Host
    Implements IDisposable

    ''' <summary>
    ''' Texts of the message boxes that Clock_Tick dismissed, in the order it found them; tests read
    ''' the newest one to check what the plug-in reported.
    ''' </summary>
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Doc As Autodesk.AutoCAD.ApplicationServices.Document
    ''' <summary>
    ''' Receives everything written to Console after the constructor redirects it; Printed returns
    ''' its whole content and Dispose puts OldOut back.
    ''' </summary>
    Private ReadOnly Out As New StringWriter()
    ''' <summary>
    ''' Captured when the field is initialised, before the constructor calls Console.SetOut, so it
    ''' still holds the writer that was current before this Host.
    ''' </summary>
    Private ReadOnly OldOut As TextWriter = Console.Out
    ''' <summary>
    ''' Polls every 40 ms so that modal message boxes opened while a command runs are answered and
    ''' do not block the test.
    ''' </summary>
    Private WithEvents Clock As New Timer With {.Interval = 40}
    ''' <summary>
    ''' Shared, so the plug-in is NETLOADed once per process however many Host instances are made;
    ''' it is set only after NetLoad returns, so a load that throws is tried again by the next Host.
    ''' </summary>
    Private Shared Loaded As Boolean

    Friend Sub New(Optional ByVal withSampledSurfaces As Boolean = True)
        If Not Loaded Then HostRunner.NetLoad(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TalveRia.dll")) : Loaded = True
        ' A new GUID in the name gives each Host its own drawing file, so tests never open one
        ' another's drawing.
        Dim file = Path.Combine(Path.GetTempPath(), "talveria-" & Guid.NewGuid().ToString("N") & ".xml")
        ' The drawing is built in memory, saved, and then opened, so Doc is a document read back
        ' from that file.
        MakeDrawing(withSampledSurfaces).SaveAs(file, DwgVersion.Current)
        Doc = HostRunner.OpenDrawing(file)
        ' Drops replies left queued by an earlier test so they cannot answer this test's prompts.
        HostInput.Clear()
        Console.SetOut(Out)
        Clock.Start()
    End Sub

    Private Shared Function MakeDrawing(ByVal sampled As Boolean) As Database
        Dim db As New Database(True, True)
        ' Made the working database before any object is created; the sample line group and sample
        ' line Create calls below are given no database.
        HostApplicationServices.WorkingDatabase = db
        Using tr = db.TransactionManager.StartTransaction()
            Dim alId = Alignment.Create(db, "Centerline", "", "0", "Standard", "")
            CType(tr.GetObject(alId, OpenMode.ForWrite), Alignment).Entities.AddFixedLine(New Point3d(0, 0, 0), New Point3d(200, 0, 0))
            For Each n In {"Standard", "Contours", "_No Display"}
                db.AddObject(New SurfaceStyle With {.Name = n}, db.NamedObjectsDictionaryId)
            Next
            Dim ssEG = db.AddObject(New SectionStyle With {.Name = "Existing Ground"}, db.NamedObjectsDictionaryId)
            Dim ssFG = db.AddObject(New SectionStyle With {.Name = "Finished Ground"}, db.NamedObjectsDictionaryId)
            Dim eg = CType(tr.GetObject(TinSurface.Create(db, "EG"), OpenMode.ForWrite), TinSurface)
            Dim fg = CType(tr.GetObject(TinSurface.Create(db, "FG"), OpenMode.ForWrite), TinSurface)
            ' A 13 by 7 grid from x -20 to 220 and y -60 to 60 covers the alignment and the 30
            ' wide sample lines with a margin; at x 50, y 30 EG is 100 + 1 + 1.5 = 102.5.
            For x = -20 To 220 Step 20
                For y = -60 To 60 Step 20
                    eg.AddVertex(New Point3d(x, y, 100 + 0.02 * x + 0.05 * y))
                    fg.AddVertex(New Point3d(x, y, 101 + 0.01 * x - 0.03 * Math.Abs(y)))
                Next
            Next
            Dim gId = SampleLineGroup.Create("SLG-1", alId)
            For i = 1 To 3
                SampleLine.Create("SL-" & i, gId, 50.0 * i, 30, 30)
            Next
            Dim g = CType(tr.GetObject(gId, OpenMode.ForWrite), SampleLineGroup)
            If sampled Then
                ' Index 0 is EG and index 1 is FG because of the order of Add; each style is set
                ' on the source after it is added.
                g.GetSectionSources().Add(eg.ObjectId) : g.GetSectionSources()(0).StyleId = ssEG
                g.GetSectionSources().Add(fg.ObjectId) : g.GetSectionSources()(1).StyleId = ssFG
                g.CreateSectionsAtSampleLines()
            End If
            ' Made whether or not the surfaces were sampled; the tests place this view's lower
            ' left corner, offset -30 elevation 90, at this point.
            g.SectionViewGroups.Add(New Point3d(0, -200, 0), 30, 30, 90, 115, "SVG-1")
            tr.Commit()
        End Using
        Return db
    End Function

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        ' ToList takes a snapshot, because answering a form can change OpenForms while it is being
        ' walked.
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                ' Setting DialogResult on the modal box closes it and returns OK to the code that
                ' showed it.
                f.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    ''' <summary>Runs a command line item; the lines after it are the replies to its prompts.</summary>
    Friend Sub Run(ByVal command As String, ParamArray replies As String())
        ' Replies are queued before Execute so that the command's prompts take them in order; Pump
        ' then lets the timer and queued UI work run.
        HostInput.Enqueue(replies)
        HostRunner.Execute(command)
        Pump()
    End Sub

    ''' <summary>Runs the items the plug-in sent to the command line.</summary>
    Friend Sub RunSent()
        Dim l As String = Nothing
        ' Stops at the first failed read or at a Nothing entry.
        While HostInput.TryRead(l) AndAlso l IsNot Nothing
            HostRunner.Execute(l)
        End While
    End Sub

    Friend Shared Sub Pump()
        ' About 50 ms of event processing in all, slightly more than one Clock interval.
        For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(5) : Next
    End Sub

    Friend ReadOnly Property Printed As String
        Get
            Return Out.ToString()
        End Get
    End Property

    Friend Function All(Of T As DBObject)() As List(Of T)
        Return Doc.Database.AllObjects.OfType(Of T)().ToList()
    End Function

    Friend Function Surface(ByVal name As String) As TinSurface
        Return All(Of TinSurface)().FirstOrDefault(Function(s) s.Name = name)
    End Function

    Friend Function HandleOf(ByVal name As String) As String
        ' First throws when no Civil entity has the name.
        Return All(Of Autodesk.Civil.DatabaseServices.Entity)().First(Function(e) e.Name = name).Handle.ToString()
    End Function

    ''' <summary>A form's control or tool strip item by its field name.</summary>
    Friend Shared Function Ctl(Of T)(ByVal owner As Object, ByVal name As String) As T
        ' Looked up as a property, public or not; a name that matches no property makes
        ' GetProperty return Nothing and the GetValue call fail.
        Return CType(owner.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(owner), T)
    End Function

    Friend Shared Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every open form is disposed, including the plug-in's, so none is carried over into the
        ' next test.
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        Pump()
        ' The timer stops only after Pump, so a message box raised while the forms close is still
        ' answered.
        Clock.Stop()
        Clock.Dispose()
        Console.SetOut(OldOut)
    End Sub
End Class
