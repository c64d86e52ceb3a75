Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports TalveRia
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' A copy of the stand-in drawing with section based surfaces (P1-EG-, P1-FG-Section Based) at stations 50, 100
''' and 150, the section surface editor made on it and its form shown, and the message boxes it shows: their
''' texts are kept and each is answered in turn (OK when no answer is queued). Modal forms of the editor
''' (FormNewSurface, DialogConfirmAction) are handled by an optional callback.
''' </summary>
Friend NotInheritable Class Session
    Implements IDisposable

    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Answers As New Queue(Of DialogResult)
    Friend OnDialog As Func(Of Form, Boolean)
    Friend ReadOnly Doc As Autodesk.AutoCAD.ApplicationServices.Document
    Friend ReadOnly Ed As TalveRia.Editor
    Friend ReadOnly Path As String
    Private WithEvents Clock As New Timer With {.Interval = 40}

    Friend Sub New()
        Path = IO.Path.Combine(IO.Path.GetTempPath(), "sse-" & Guid.NewGuid().ToString("N") & ".xml")
        File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Session).Assembly.Location), "SectionSurfaces.xml"), Path)
        Autodesk.AECC.Interop.Land.AeccEventLog.Lines.Clear()
        Doc = AcadApp.DocumentManager.Open(Path)
        Clock.Start()
        Ed = New TalveRia.Editor(New Autodesk.AECC.Interop.UiLand.AeccApplication(), Doc)
        Ed.EditForm.Show()
        Pump()
    End Sub

    Friend Shared Sub Pump()
        For i = 1 To 5 : Application.DoEvents() : Next
    End Sub

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse Not f.Modal Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            ElseIf OnDialog IsNot Nothing Then
                If OnDialog(f) Then OnDialog = Nothing
            End If
        Next
    End Sub

    Friend ReadOnly Property Form As FormEditSectionSurfaces
        Get
            Return Ed.EditForm
        End Get
    End Property

    ''' <summary>A control of the editor form or one of its tab controls, by field name.</summary>
    Friend Shared Function Ctl(Of T)(ByVal owner As Object, ByVal name As String) As T
        Dim ty = owner.GetType()
        Do While ty IsNot Nothing
            Dim p = ty.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
            Dim f = ty.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(owner), T)
            ty = ty.BaseType
        Loop
        Throw New ArgumentException(name)
    End Function

    ''' <summary>A control (tab page control) of the editor form by name.</summary>
    Friend Function Part(Of T)(ByVal name As String) As T
        Return Ctl(Of T)(Form, name)
    End Function

    Friend Shared Sub Click(ByVal owner As Object, ByVal button As String)
        Ctl(Of Button)(owner, button).PerformClick()
        Pump()
    End Sub

    Friend Sub SelectTab(ByVal index As FormEditSectionSurfaces.OperationTabIndex)
        Ctl(Of TabControl)(Form, "TabControlOperations").SelectedIndex = CInt(index)
        Pump()
    End Sub

    Friend Sub SetCombo(ByVal owner As Object, ByVal combo As String, ByVal text As String)
        Dim c = Ctl(Of ComboBox)(owner, combo)
        c.SelectedIndex = c.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToList().IndexOf(text)
        Pump()
    End Sub

    Friend ReadOnly Property LastMessage As String
        Get
            Return Messages.LastOrDefault()
        End Get
    End Property

    ''' <summary>The drawing's entities of a type.</summary>
    Friend Function All(Of T As DBObject)() As List(Of T)
        Return Doc.Database.AllObjects.OfType(Of T)().Where(Function(o) Not o.IsErased).ToList()
    End Function

    ''' <summary>The breakline of a surface at a station as offset,elevation pairs (the alignment runs east from 0,0, so offset = -Y).</summary>
    Friend Function Line(ByVal surface As String, ByVal station As Double) As String
        Dim s = CType(Ed.Surfaces.Item(surface), Autodesk.AECC.Interop.Land.AeccTinSurface)
        Dim b = s.Breaklines.Item(UtilitySectionSurface.FormatSectionBasedBreaklineName(station, surface))
        Dim v = b.BreaklineVertices
        Return String.Join(" ", Enumerable.Range(0, v.Length \ 3).Select(Function(i) (-v(3 * i + 1)).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & "," & v(3 * i + 2).ToString("0.##", Globalization.CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>Every breakline of the section based surfaces and the event log, for a look while writing a test.</summary>
    Friend Function Dump() As String
        Dim r As New List(Of String)
        For Each sn In Ed.Surfaces.Cast(Of Object)().Select(Function(x) CStr(CallByName(x, "Name", CallType.Get))).Where(Function(n) n.EndsWith("Section Based"))
            For Each st In {50.0, 100.0, 150.0}
                Try : r.Add(sn & " " & st & ": " & Line(sn, st)) : Catch ex As Exception : r.Add(sn & " " & st & ": " & ex.Message) : End Try
            Next
        Next
        Return String.Join(vbLf, r.Concat(Messages.Select(Function(m) "MSG " & m)).Concat(Autodesk.AECC.Interop.Land.AeccEventLog.Lines))
    End Function

    ''' <summary>Turns the 3D polyline of a breakline around (right to left), as a user's edit can leave it.</summary>
    Friend Sub Reverse(ByVal surface As String, ByVal station As Double)
        Dim s = CType(Ed.Surfaces.Item(surface), Autodesk.AECC.Interop.Land.AeccTinSurface)
        Dim p = CType(s.Breaklines.Item(UtilitySectionSurface.FormatSectionBasedBreaklineName(station, surface)).BreaklineEntities(0), Autodesk.AutoCAD.Interop.Common.Acad3DPolyline)
        Dim c = CType(p.Coordinates, Double())
        p.Coordinates = Enumerable.Range(0, c.Length \ 3).Reverse().SelectMany(Function(i) {c(3 * i), c(3 * i + 1), c(3 * i + 2)}).ToArray()
        s.Rebuild()
    End Sub

    ''' <summary>Chooses the tab, the surface to edit (source box), the other surface (destination box) and the station range.</summary>
    Friend Sub Choose(ByVal tab As FormEditSectionSurfaces.OperationTabIndex, ByVal source As String, ByVal destination As String, Optional ByVal stations As Integer = 2)
        SelectTab(tab)
        SetCombo(Form, "cbSourceSurface", source)
        If destination IsNot Nothing Then SetCombo(Form, "cbDestinationSurface", destination)
        Form.cbStationOptions.SelectedIndex = stations
        Pump()
    End Sub

    ''' <summary>New destination: FormNewSurface with a typed name, then Create.</summary>
    Friend Sub NewDestination(ByVal name As String)
        OnDialog = Function(f)
                       If TypeOf f IsNot FormNewSurface Then Return False
                       Dim n = CType(f, FormNewSurface)
                       n.m_cbSurfaceNames.Text = name
                       n.m_btnOK.PerformClick()
                       Return True
                   End Function
        Click(Form, "ButtonDestinationNew")
    End Sub

    ''' <summary>The edit polyline of a surface shown in the current section view.</summary>
    Friend Function EditLine(ByVal surface As String) As Polyline
        Dim sv = CType(Ed.SectionManager.CurrentSectionSurfaceInfo.SectionView, Autodesk.AECC.Interop.Land.AeccSectionView)
        Dim x0 = CType(sv.Location, Double())(0)
        Return All(Of Polyline)().Single(Function(p) p.Layer = UtilitySectionSurface.Format2DPolylineLayerName(surface) AndAlso p.GetPoint2dAt(0).X >= x0 AndAlso p.GetPoint2dAt(0).X <= x0 + 60)
    End Function

    ''' <summary>A user's edit of an edit polyline: its vertex moved up by dy (the views are not exaggerated), the host's Modified notice comes with the commit.</summary>
    Friend Sub RaiseVertex(ByVal surface As String, ByVal index As Integer, ByVal dy As Double)
        Dim p = EditLine(surface)
        Using tr = Doc.Database.TransactionManager.StartTransaction()
            Dim w = CType(tr.GetObject(p.ObjectId, OpenMode.ForWrite), Polyline)
            Dim v = w.GetPoint2dAt(index)
            w.SetPointAt(index, New Autodesk.AutoCAD.Geometry.Point2d(v.X, v.Y + dy))
            tr.Commit()
        End Using
        Pump()
    End Sub

    ''' <summary>The reply to the next command line prompt (what the program sent before, such as _regen, is dropped).</summary>
    Friend Shared Sub Reply(ByVal text As String)
        Autodesk.AutoCAD.Runtime.HostInput.Clear()
        Autodesk.AutoCAD.Runtime.HostInput.Enqueue(text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not Form.IsDisposed Then GetType(FormEditSectionSurfaces).GetMethod("ForceToClose", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Form, Nothing)
        Catch
        End Try
        Pump()
        Clock.Stop()
        Clock.Dispose()
        Try : File.Delete(Path) : Catch : End Try
    End Sub
End Class
