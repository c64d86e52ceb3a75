Imports System.Reflection
Imports Autodesk.AECC.Interop.UiSurvey
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports C3D_Description_Key_Utility
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' A stand-in drawing made for one test (key sets, keys, styles, layers, point groups and a figure prefix
''' database in a fresh survey working folder), the utility's form opened on it as PDKSCU does, and the
''' message boxes it shows: their texts are kept and each is answered in turn (OK when no answer is queued).
''' </summary>
Friend NotInheritable Class Session
    Implements IDisposable

    ''' <summary>
    ''' Holds the text of every message box answered by Clock_Tick, in the order the boxes were
    ''' shown. LastMessage reads the newest entry.
    ''' </summary>
    Friend ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Holds the answers for message boxes, used in turn. Once the queue is empty, each further box
    ''' is answered with OK.
    ''' </summary>
    Friend ReadOnly Answers As New Queue(Of DialogResult)
    Friend ReadOnly Db As Database
    Friend ReadOnly SurveyFolder As String
    Friend Form As InputForm
    ''' <summary>
    ''' Polls every 40 ms for a visible message box. Tick only fires while messages are pumped, for
    ''' example inside a modal message box's own loop or during a DoEvents call.
    ''' </summary>
    Private WithEvents Clock As New Timer With {.Interval = 40}

    Friend Sub New(Optional ByVal GeotechSet As String = "02 - Geotech", Optional ByVal AngleUnit As AngleUnitType = AngleUnitType.Degree,
                   Optional ByVal FirstAnswer As DialogResult = DialogResult.OK)
        ' The first answer is queued and the timer started before the document and form exist.
        ' This way a message box raised while the form loads is already answered.
        Answers.Enqueue(FirstAnswer)
        Clock.Start()
        Db = AcadApp.DocumentManager.Add("").Database
        Using tr = Db.TransactionManager.StartTransaction()
            Dim lt = CType(tr.GetObject(Db.LayerTableId, OpenMode.ForWrite), LayerTable)
            ' V-TOPO and V-SITE-SIGN are the only layers added here. The keys below look them up
            ' by name in this table.
            For Each n In {"V-TOPO", "V-SITE-SIGN"} : lt.Add(New LayerTableRecord With {.Name = n}) : Next
            Dim civ = CivilApplication.ActiveDocument
            Dim std = civ.Styles.PointStyles.Add("Standard")
            civ.Styles.PointStyles.Add("_<off>")
            Dim lstd = civ.Styles.LabelStyles.PointLabelStyles.LabelStyles.Add("Standard")
            Dim sets = PointDescriptionKeySetCollection.GetPointDescriptionKeySets(Db)
            ' set|description|code|layer (none: a layer that cannot be read)|marker rotation in degrees
            For Each k In {GeotechSet & "|Geotech Points|BH*|V-TOPO|0", GeotechSet & "|Geotech Points|TP*||90", "04 - EX Signs and Site|04 - Existing Signs and Site|SN*|V-SITE-SIGN|0"}
                ' Both Geotech rows name the same set, so the Contains check creates it only once
                ' and the second row just adds TP* to it. With the default names the drawing ends
                ' up with two sets holding BH*, TP* and SN*.
                Dim p = k.Split("|"c)
                If Not sets.Contains(p(0)) Then sets.Add(p(0))
                Dim ks = CType(tr.GetObject(sets(p(0)), OpenMode.ForWrite), PointDescriptionKeySet)
                ks.Description = p(1)
                With CType(tr.GetObject(ks.Add(p(2)), OpenMode.ForWrite), PointDescriptionKey)
                    .StyleId = std : .ApplyStyleId = True : .LabelStyleId = lstd : .ApplyLabelStyleId = True
                    ' An empty layer field gives ObjectId.Null while ApplyLayerId is still set to
                    ' True. So TP* carries a layer that cannot be read.
                    .LayerId = If(p(3) = "", ObjectId.Null, lt(p(3))) : .ApplyLayerId = True
                    ' Degrees are turned into radians, so TP*'s 90 becomes π/2 ≈ 1.5708. Rotation
                    ' is applied only when the field is not "0", so BH* and SN* store 0 with
                    ' ApplyFixedMarkerRotation False.
                    .FixedMarkerRotation = CDbl(p(4)) * Math.PI / 180 : .ApplyFixedMarkerRotation = p(4) <> "0"
                End With
            Next
            Dim groups = PointGroupCollection.GetPointGroups(Db)
            ' The Geotech point group shares its name with the Geotech key set. "05 - EX
            ' Structure" is a group with no key set of the same name.
            For Each g In {GeotechSet, "04 - EX Signs and Site", "05 - EX Structure"} : groups.Add(g) : Next
            tr.Commit()
        End Using
        ' Set after the commit and before the form is built, so the form sees this angle unit when
        ' it loads.
        CivilApplication.ActiveDocument.Settings.DrawingSettings.AmbientSettings.Angle.Unit.Value = AngleUnit
        ' A GUID in "N" format (32 hex digits, no hyphens) gives each session its own working
        ' folder. Tests therefore never read another session's prefix databases.
        SurveyFolder = Path.Combine(Path.GetTempPath(), "dks-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(SurveyFolder, "Figure Prefix Databases"))
        ' Writes three prefixes, EP, BLDG and FENCE, as Sample.xml under Figure Prefix Databases.
        ' Each has breakline and lot line flags, a layer, a style and a site.
        File.WriteAllText(Path.Combine(SurveyFolder, "Figure Prefix Databases", "Sample.xml"),
            "<FigurePrefixDatabase Name=""Sample""><Prefix Name=""EP"" IsBreakline=""true"" IsLotLine=""false"" Layer=""V-ROAD-EDGE"" Style=""Standard"" Site=""Survey Site""/>" &
            "<Prefix Name=""BLDG"" IsBreakline=""false"" IsLotLine=""true"" Layer=""V-BLDG"" Style=""Standard"" Site=""Survey Site""/>" &
            "<Prefix Name=""FENCE"" IsBreakline=""false"" IsLotLine=""false"" Layer=""V-SITE-FENC"" Style=""Standard"" Site=""Survey Site""/></FigurePrefixDatabase>")
        ' The working folder is set before the form is created, so the form finds Sample.xml when
        ' it starts.
        AeccSurveyApplication.WorkingFolder = SurveyFolder
        Form = New InputForm()
        Form.Show()
        ' Five passes of DoEvents let the form's load and show handlers run before the constructor
        ' returns. Any message boxes those handlers raise are answered in the meantime.
        For i = 1 To 5 : Application.DoEvents() : Next
    End Sub

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        ' ToList takes a snapshot, because setting DialogResult closes the box and changes
        ' Application.OpenForms during the loop.
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                ' Reads the box's text from its non-public msgbox_text field by reflection. If the
                ' type has no such field, GetField returns Nothing and this line throws.
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                ' Setting DialogResult closes the modal box, and the code that opened it receives
                ' this value.
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

    Friend Function Ctl(Of T)(ByVal name As String) As T
        ' Looks up controls as non-public instance properties of InputForm, so the name must match
        ' a control's exact name. An unknown name makes GetProperty return Nothing, and this line
        ' then throws a NullReferenceException.
        Return CType(GetType(InputForm).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form), T)
    End Function

    Friend Function Field(ByVal name As String) As Object
        ' Reads a non-public instance field of the form, for state that is not a control. An
        ' unknown name throws in the same way as in Ctl.
        Return GetType(InputForm).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form)
    End Function

    Friend Sub Click(ByVal button As String)
        Ctl(Of Button)(button).PerformClick()
        ' DoEvents lets whatever the click queued run before the test checks the form.
        Application.DoEvents()
    End Sub

    Friend ReadOnly Property LastMessage As String
        Get
            ' Returns Nothing when no message box has been shown.
            Return Messages.LastOrDefault()
        End Get
    End Property

    ''' <summary>Puts rows on the clipboard as Excel does: "|" becomes a tab, rows end with CRLF.</summary>
    Friend Shared Sub SetClip(ByVal ParamArray rows As String())
        ' For example, SetClip("A|B", "C") puts "A<tab>B<CRLF>C<CRLF>" on the clipboard, trailing
        ' CRLF included.
        Clipboard.SetText(String.Join(vbCrLf, rows).Replace("|", vbTab) & vbCrLf, TextDataFormat.Text)
    End Sub

    ''' <summary>The clipboard rows with "|" for each tab.</summary>
    Friend Shared Function ClipRows() As String()
        ' RemoveEmptyEntries drops the empty piece after the final CRLF, and also drops any blank
        ' row in the middle.
        Return Clipboard.GetText(TextDataFormat.Text).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) r.Replace(vbTab, "|")).ToArray()
    End Function

    Friend Function Items(ByVal combo As String) As String()
        Return Ctl(Of ComboBox)(combo).Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
    End Function

    ''' <summary>The codes of a key set, or Nothing when there is no such set.</summary>
    Friend Function Codes(ByVal setName As String) As String()
        Using tr = Db.TransactionManager.StartTransaction()
            Dim sets = PointDescriptionKeySetCollection.GetPointDescriptionKeySets(Db)
            If Not sets.Contains(setName) Then Return Nothing
            Dim ks = CType(tr.GetObject(sets(setName), OpenMode.ForRead), PointDescriptionKeySet)
            ' Codes come back in the order GetPointDescriptionKeyIds returns them.
            Return ks.GetPointDescriptionKeyIds().Cast(Of ObjectId)().Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), PointDescriptionKey).Code).ToArray()
        End Using
    End Function

    Friend Function Key(ByVal setName As String, ByVal code As String) As PointDescriptionKey
        Using tr = Db.TransactionManager.StartTransaction()
            Dim ks = CType(tr.GetObject(PointDescriptionKeySetCollection.GetPointDescriptionKeySets(Db)(setName), OpenMode.ForRead), PointDescriptionKeySet)
            Return CType(tr.GetObject(ks(code), OpenMode.ForRead), PointDescriptionKey)
        End Using
    End Function

    ''' <summary>The name of a style or layer record.</summary>
    Friend Shared Function NameOfId(ByVal id As ObjectId) As String
        Dim o = id.GetObject(OpenMode.ForRead)
        ' Style objects are tried first. Any other object is cast to SymbolTableRecord, so an id
        ' that is neither kind throws InvalidCastException.
        Return If(TypeOf o Is StyleBase, CType(o, StyleBase).Name, CType(o, SymbolTableRecord).Name)
    End Function

    Friend Function Layers() As String()
        Dim lt = CType(Db.LayerTableId.GetObject(OpenMode.ForRead), LayerTable)
        Return lt.Cast(Of ObjectId)().Select(Function(i) NameOfId(i)).ToArray()
    End Function

    Friend Function GroupQuery(ByVal name As String) As String
        Dim g = CType(PointGroupCollection.GetPointGroups(Db)(name).GetObject(OpenMode.ForRead), PointGroup)
        ' The cast assumes the group's query is a StandardPointGroupQuery. The value returned is
        ' that query's raw description include pattern.
        Return CType(g.GetQuery(), StandardPointGroupQuery).IncludeRawDescriptions
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Close runs only while the form is still open, so Dispose can follow a test that already
        ' closed it.
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Close()
        ' The timer is stopped only after DoEvents, so message boxes raised while the form closes
        ' are still answered.
        Application.DoEvents()
        Clock.Stop()
        Clock.Dispose()
    End Sub
End Class
