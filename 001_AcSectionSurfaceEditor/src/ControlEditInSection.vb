' Provides the in-section editing panel of a FormEditSectionSurfaces window: on load it takes its
' parent form and the current section surface info, fills the destination surface combo box and
' enables buttons according to whether the section has unapplied modifications. Adding a selected
' polyline and applying edits both create an operation through the editor's OperationManager,
' perform it, then send a regen command to the document. The tabular editor path first gathers
' station data from the destination surface's breaklines inside a database transaction, then hands
' the stored section polyline to a TabularEditor that takes the place of the hidden ancestor
' window. Most members dereference m_parent without checking it, so they rely on the Load handler
' having run.
Imports System.ComponentModel
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Public Class ControlEditInSection
    ''' <summary>
    ''' Set only in the Load handler, so it stays Nothing in the designer; EnableChildren is the
    ''' only member that checks for that.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    Private m_formNewSurface As FormNewSurface = Nothing

    Private m_align As AeccAlignment = Nothing
    Private m_ssi As SectionSurfaceInfo = Nothing
    ''' <summary>
    ''' Returns early in design mode, where there is no FormEditSectionSurfaces parent; otherwise
    ''' the CType throws if the hosting form is of another type.
    ''' </summary>
    Private Sub ControlEditInSection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If DesignMode Then
            Return
        End If

        m_parent = CType(ParentForm, FormEditSectionSurfaces)

        m_ssi = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo
        m_align = m_ssi.Alignment

        ' Created once and reused, so each New Surface click shows the same dialog instance again.
        m_formNewSurface = New FormNewSurface(m_parent)

        InitializeChildren()
    End Sub
    Friend Sub InitializeChildren()
        ' The index array pairs with the combo box array one to one; here the single combo box
        ' starts at index 0, while UpdateSurfaceComboBoxes passes the current selection instead.
        m_parent.LoadSurfaceComboBoxes(New ComboBox() {ComboBoxDestinationSurface}, New Integer(0) {0})

        EnableChildren()
    End Sub
    Private Sub EnableEditOptionControls()
        ' Edit controls are usable only while the section has no unapplied modifications and a
        ' destination surface is chosen, so after an edit the user must apply before adding more.
        Dim enable As Boolean = Not m_parent.Editor.SectionManager.SectionModified AndAlso _
            (ComboBoxDestinationSurface.SelectedIndex >= 0)
        LabelDestinationSurface.Enabled = enable
        ComboBoxDestinationSurface.Enabled = enable
        ButtonDestinationSurface.Enabled = enable
        ButtonAdd.Enabled = enable
    End Sub

    Private Sub EnableApplyOptionControls()
        ' The exact opposite condition of the edit controls: Apply is enabled only while the
        ' section is modified.
        Dim enable As Boolean = m_parent.Editor.SectionManager.SectionModified
        ButtonApply.Enabled = enable
    End Sub

    Public Sub EnableChildren()
        If m_parent IsNot Nothing Then
            EnableEditOptionControls()
            EnableApplyOptionControls()
        End If
    End Sub

    Private Function ValidateEditOptionControls(ByVal surfaceComboBox As ComboBox) As Boolean
        If Not m_parent.ValidateComboBox(surfaceComboBox, "No destination surface selected", _
                "Please select a destination surface.") Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks run in order (parent form, base controls, destination combo box) and stop at the
    ''' first failure, so a parent failure skips the combo box message.
    ''' </summary>
    Public Overrides Function ValidateChildren() As Boolean
        If Not m_parent.ValidateChildren() Then
            Return False
        End If

        If Not MyBase.ValidateChildren() Then
            Return False
        End If

        If Not ValidateEditOptionControls(ComboBoxDestinationSurface) Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Any change of destination re-evaluates which controls are enabled.
    ''' </summary>
    Private Sub ComboBoxDestinationSurface_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxDestinationSurface.SelectedIndexChanged
        EnableChildren()
    End Sub

    Private Sub ButtonDestinationSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDestinationSurface.Click
        m_parent.SelectSurfaceName(False, ComboBoxDestinationSurface)
    End Sub
    Private Sub ButtonAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAdd.Click
        ' Calls the override above, so a missing destination surface stops the add before any
        ' polyline is fetched.
        If Not Me.ValidateChildren Then
            Return
        End If

        Dim result As DialogResult = DialogResult.No

        Dim selectedPolyline As Polyline = m_parent.GetSelectedPolyline()
        ' Nothing selected ends the click silently, without a message.
        If selectedPolyline Is Nothing Then Return
        Dim options As EditOption = New EditOption()

        options.Initialize()

        Dim addOperation As OperationAddToSection

        ' If this surface has a surface style with breaklines and a boundary, it is section based
        Dim surfaceName As String = String.Empty
        ' A polyline whose layer maps to a section-based surface gets that surface as its source;
        ' any other polyline has no source surface.
        If UtilitySectionSurface.GetSectionBasedSurfaceName(selectedPolyline.Layer, surfaceName) Then
            options.SourceSurface = surfaceName
        Else
            ' Can only add surface agnostic breaklines to section based surfaces
            options.SourceSurface = String.Empty
        End If

        options.TargetSurface = String.Empty
        options.DestinationSurface = ComboBoxDestinationSurface.Text

        ' Matching names mean the polyline already sits on the destination surface's layer; the
        ' prompt defaults to No, and only a Yes clears the source so the polyline is added without
        ' one.
        If (options.SourceSurface = options.DestinationSurface) Then
            Dim caption As String = "Add Selected Polyline"
            Dim message As String = "Selected polyline is on the layer of the destination surface." & ControlChars.CrLf & ControlChars.CrLf & _
                "If this is a new polyline do you want to add it to the destination surface?"
            result = System.Windows.Forms.MessageBox.Show(m_parent, message, caption, MessageBoxButtons.YesNo, _
                MessageBoxIcon.Error, MessageBoxDefaultButton.Button2)

            If (result <> DialogResult.Yes) Then
                Return
            End If

            options.SourceSurface = ""
        End If

        ' Create operation:
        addOperation = CType(m_parent.Editor.OperationManager.CreateOperation(OperationId.AddToSection), OperationAddToSection)

        ' Initialize operation for AddBreaklineDataToSection if successful then PerformOperation:
        If addOperation.Initialize(selectedPolyline, options) Then
            ' The operation is performed only when Initialize accepts the polyline and options,
            ' otherwise nothing changes and no regen is sent.
            m_parent.Editor.OperationManager.PerformOperation(addOperation)
            Dim doc As Autodesk.AutoCAD.Interop.IAcadDocument = m_parent.Editor.Document
            ' The trailing space ends the command as Enter would, so the drawing is regenerated to
            ' show the new breakline.
            doc.SendCommand("_regen ")
        End If
    End Sub

    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        ' Same validation as Add, so applying also requires a destination surface to be selected.
        If Not ValidateChildren() Then Return

        Dim operation As OperationApplyEditsInSection = _
            DirectCast(m_parent.Editor.OperationManager.CreateOperation(OperationId.ApplyEditsInSection), OperationApplyEditsInSection)
        m_parent.Editor.OperationManager.PerformOperation(operation)
        Dim doc As Autodesk.AutoCAD.Interop.IAcadDocument = m_parent.Editor.Document
        doc.SendCommand("_regen ")
    End Sub
    ''' <summary>
    ''' Returns station data keyed by station rounded to 3 decimals, built from the vertices of
    ''' every 3D polyline in the destination surface's breaklines whose alignment station lies
    ''' within 0.0005 of currentStation. For example, with currentStation 100.0 a vertex at station
    ''' 100.0003 passes and is stored under key 100.0, while one at 100.0006 is dropped. Elevation
    ''' comes from the surface at the vertex XY, not from the vertex Z.
    ''' </summary>
    Public Function GetExportDataEx(ByVal currentStation As Double) As Dictionary(Of Double, StationData)

        Dim dictionaryStationDataDictionaries As Dictionary(Of Double, StationData) = Nothing
        Dim sampleLine As AeccSampleLine = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine
        dictionaryStationDataDictionaries = New Dictionary(Of Double, StationData)()

        ' The Finally disposes the transaction on every path; Commit is reached only if the whole
        ' loop succeeds.
        Dim tm As TransactionManager = Main.DocumentTransactionManager
        Dim tr As Transaction = tm.StartTransaction()
        Try

        Dim destinationSurfaceName As String = ComboBoxDestinationSurface.Text
        Dim destinationSurface As AeccTinSurface = m_parent.Editor.Surfaces.Item(destinationSurfaceName)
        Dim dictionaryBreaklines As SortedDictionary(Of Double, AeccSurfaceBreakline) = m_parent.Editor.SurfaceBreaklineManager.GetSortedSurfaceBreaklines(destinationSurface)
        Dim listStationData As IList(Of StationData) = New List(Of StationData)
        ' there is one breakline per section
        For Each breakline As AeccSurfaceBreakline In dictionaryBreaklines.Values

            Dim entities() As Object = CType(breakline.BreaklineEntities, Object())

            For Each entity As Autodesk.AutoCAD.Interop.Common.AcadEntity In entities
                ' index starts at 1
                Dim index As Integer = 1

                Dim dbObj As DBObject = tr.GetObject(DBObject.FromAcadObject(entity), OpenMode.ForRead)
                Dim breaklinePolyline As Polyline3d = _
                    TryCast(dbObj, Polyline3d)

                ' at this point we have a breakline
                ' assume it is the correct breakline based on station
                If (breaklinePolyline IsNot Nothing) Then

                    Dim station As Double = 0.0

                    ' to keep track of the stations and vertices
                    ' each breakline has one or more polylines
                    ' each section has one or more breaklines
                    Dim currentStationData As StationData = New StationData()
                    ' Numbering restarts at 1 for each polyline and advances only for vertices
                    ' that fall on the current station.
                    Dim vertexIndex As Integer = 1

                    For Each item As Object In breaklinePolyline
                        Dim vertexId As ObjectId = DirectCast(item, ObjectId)
                        Dim dbObjectVertex As DBObject = tr.GetObject(vertexId, OpenMode.ForRead)
                        Dim vertex As PolylineVertex3d = TryCast(dbObjectVertex, PolylineVertex3d)
                        If (vertex IsNot Nothing) Then
                            Dim elevation As Double = 0.0
                            Dim offset As Double = 0.0

                            ' Projects the vertex onto the current alignment to get its station
                            ' and offset.
                            m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.Alignment.StationOffset(vertex.Position.X, vertex.Position.Y, station, offset)
                            If Math.Abs(station - currentStation) < 0.0005 Then
                                elevation = destinationSurface.FindElevationAtXY(vertex.Position.X, vertex.Position.Y)

                                Dim sdp As StationDataPoint = New StationDataPoint(0, offset, elevation, destinationSurface.Name, 0)
                                sdp.Count = vertexIndex
                                vertexIndex += 1

                                Dim dblKey As Double = Math.Round(station, 3)
                                currentStationData.Station = dblKey
                                ' A key already present from an earlier polyline receives the new
                                ' point, so all polylines at the same rounded station merge into
                                ' one StationData, and their Count values can repeat.
                                If dictionaryStationDataDictionaries.ContainsKey(currentStationData.Station) Then
                                    Dim stationDataSaved As StationData = dictionaryStationDataDictionaries(currentStationData.Station)
                                    stationDataSaved.StationDataPoints.Add(sdp)
                                Else
                                    currentStationData.StationDataPoints.Add(sdp)
                                    dictionaryStationDataDictionaries.Add(currentStationData.Station, currentStationData)
                                End If
                            End If
                        End If
                    Next 'foreach item object value
                    listStationData.Add(currentStationData)
                End If 'if object is 3d Polyline
            Next 'for each entity in breakline.BreaklineEntities
        Next 'for each breakline in the dictionary of breaklines
        tr.Commit()
        Finally
            tr.Dispose()
        End Try

        Return dictionaryStationDataDictionaries
    End Function
    Private Sub ButtonTabularEditor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTabularEditor.Click
        ' Leaves the panel unchanged when the parent reports that editing cannot be exited.
        If Not m_parent.CanContinueToExitEditing Then
            Return
        End If

        ' The station comes from the current sample line.
        Dim currentStation As Double = CType(m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine, AeccSampleLine).Station
        Dim dictDictDataValueStation As Dictionary(Of Double, StationData) = GetExportDataEx(currentStation)

        ' need to get the values of the item points
        Dim listStationOffsets As BindingList(Of StationOffsetVertex) = New BindingList(Of StationOffsetVertex)()
        Dim valueSection As String = m_parent.Editor.SectionManager.SSI
        ' The key joins surface name and section value with a bar; only section-based surfaces
        ' have an entry, so other surfaces return here without opening the editor.
        Dim key As String = ComboBoxDestinationSurface.Text & "|" & valueSection
        ' only for section-based surfaces
        If Not m_parent.Editor.SectionManager.GetPolyLineDictionary.ContainsKey(key) Then

            Return
        End If

        Dim sectionPolyline As Polyline = m_parent.Editor.SectionManager.GetPolyLineDictionary(key)
        Dim editorForm As TabularEditor = New TabularEditor()
        editorForm.SurfaceName = ComboBoxDestinationSurface.Text
        editorForm.Polyline = sectionPolyline
        editorForm.Editor = Me.m_parent.Editor
        editorForm.CurrentStation = currentStation
        editorForm.CurrentStationValue = m_parent.ComboBoxStation.Text
        editorForm.CurrentSurfaceValue = ComboBoxDestinationSurface.Text
        ' Hides the third ancestor container, gives the tabular editor the same size and shows it
        ' with that container as owner.
        Me.Parent.Parent.Parent.Visible = False
        editorForm.Size = Me.Parent.Parent.Parent.Size
        editorForm.Show(Me.Parent.Parent.Parent)

    End Sub

    Private Sub m_btnNewSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnNewSurface.Click
        ' On OK the list is reloaded, then the new surface is selected by name, which overrides
        ' the index kept by the reload.
        If m_formNewSurface.ShowDialog() = DialogResult.OK Then
            UpdateSurfaceComboBoxes()
            ComboBoxDestinationSurface.SelectedItem = m_formNewSurface.NewSurface.Name
        End If
    End Sub

    Public Sub UpdateSurfaceComboBoxes()
        ' Reloads the list while passing the current selection index, so the position rather than
        ' the name of the chosen surface is kept.
        m_parent.LoadSurfaceComboBoxes(New ComboBox() {ComboBoxDestinationSurface}, New Integer(0) {ComboBoxDestinationSurface.SelectedIndex})
    End Sub
End Class
