' Dialog that lists the vertices of a section-based breakline polyline as offset/elevation rows in
' a grid and writes each change straight back to the polyline. Callers set the section view,
' alignment, sample line and polyline IDs, call ValidateObjects and, when it returns True,
' SetDataGrid. Two parallel binding lists hold, at the same index as the polyline vertex, the
' section offset/elevation shown in the grid and the model-space X/Y, and the section view
' converts between the two in both directions. Insert, delete, cell edits and point picks keep
' both lists and the polyline in step by index, and a transient vertex glyph marks the current row
' in the drawing.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Entity = Autodesk.AutoCAD.DatabaseServices.Entity
Imports Polyline = Autodesk.AutoCAD.DatabaseServices.Polyline

Public Class ControlEditInSection_TabularEditor
    ''' <summary>
    ''' Supplies the EditForm and SectionManager used throughout; it must be set before
    ''' ValidateObjects runs or the form loads.
    ''' </summary>
    Private m_editor As Editor
    ''' <summary>
    ''' Rows shown in the grid; index i matches polyline vertex i and _xyList(i).
    ''' </summary>
    Private _bindingList As BindingList(Of StationOffsetVertex)
    ''' <summary>
    ''' Model-space X/Y for each row, kept in step with _bindingList by inserts, deletes and edits;
    ''' it is not bound to the grid.
    ''' </summary>
    Private _xyList As BindingList(Of ModelSpaceXYVertex)
    Private _currentStation As Double
    Private _surfaceName As String
    ''' <summary>
    ''' True while LoadDataGrid rebuilds the grid, so CellEnter and CellValueChanged ignore the
    ''' events the rebuild raises.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' Transient marker drawn at the current vertex; created once in the constructor and disposed
    ''' in FormClosing.
    ''' </summary>
    Private _glyph As VertexGlyph
    ''' <summary>
    ''' Key into SectionManager's polyline dictionary: the surface name, a pipe, then the value
    ''' GetAnySSI returns for the formatted station string.
    ''' </summary>
    Private _skey As String
    Private _polylineId As ObjectId
    ''' <summary>
    ''' Last opened polyline; the loading and editing methods reopen it from _polylineId inside
    ''' their own transactions and overwrite this field.
    ''' </summary>
    Private _polylineEnt As Polyline
    Private _alignmentId As ObjectId
    Private _alignmentEnt As Alignment
    Private _sectionviewId As ObjectId
    Private _sectionviewEnt As SectionView
    Private _samplelineId As ObjectId
    Private _samplelineEnt As SampleLine

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _glyph = New VertexGlyph()
    End Sub
    ''' <summary>
    ''' Exposes the cached entity, not the ID; the grid load and the edits reopen the polyline from
    ''' PolyLineID, so setting this alone does not change which polyline is edited.
    ''' </summary>
    Public Property Polyline As Polyline
        Get
            Return _polylineEnt
        End Get
        Set(ByVal value As Polyline)
            _polylineEnt = value
        End Set
    End Property

    Public Property SectionViewID As ObjectId
        Get
            Return _sectionviewId
        End Get
        Set(ByVal value As ObjectId)
            _sectionviewId = value
        End Set
    End Property

    Public Property SampleLineID As ObjectId
        Get
            Return _samplelineId
        End Get
        Set(ByVal value As ObjectId)
            _samplelineId = value
        End Set
    End Property

    Public Property PolyLineID As ObjectId
        Get
            Return _polylineId
        End Get
        Set(ByVal value As ObjectId)
            _polylineId = value
        End Set
    End Property

    Public Property AlignmentID As ObjectId
        Get
            Return _alignmentId
        End Get
        Set(ByVal value As ObjectId)
            _alignmentId = value
        End Set
    End Property

    Public Property SurfaceName As String
        Get
            Return Me._surfaceName
        End Get
        Set(ByVal value As String)
            Me._surfaceName = value
        End Set
    End Property

    Public Property Editor As Editor
        Get
            Return m_editor
        End Get
        Set(ByVal value As Editor)
            m_editor = value
        End Set
    End Property

    Public Property CurrentStation As Double
        Get
            Return _currentStation
        End Get
        Set(ByVal value As Double)
            _currentStation = value
        End Set
    End Property

    Public WriteOnly Property CurrentStationValue As String
        Set(ByVal Value As String)
            LabelCurrentStationValue.Text = Value
        End Set
    End Property

    Public WriteOnly Property CurrentSurfaceValue As String
        Set(ByVal Value As String)
            LabelCurrentSurfaceValue.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens the four objects from the stored IDs, derives the surface name from the polyline's
    ''' layer, fills the station and surface labels and builds _skey. Returns True only when the
    ''' layer maps to a surface and SectionManager already holds a polyline under _skey, in which
    ''' case that polyline replaces _polylineEnt. A layer that maps to no surface, a missing key or
    ''' an exception before the match returns False.
    ''' </summary>
    Public Function ValidateObjects() As Boolean

        Dim cancel As Boolean = False
        Try
            Using trans As Transaction = DocumentTransactionManager.StartTransaction()

                _alignmentEnt = DirectCast(trans.GetObject(_alignmentId, OpenMode.ForRead), Alignment)
                _samplelineEnt = DirectCast(trans.GetObject(_samplelineId, OpenMode.ForRead), SampleLine)
                _sectionviewEnt = DirectCast(trans.GetObject(_sectionviewId, OpenMode.ForRead), SectionView)
                _polylineEnt = DirectCast(trans.GetObject(_polylineId, OpenMode.ForRead), Polyline)

                Dim surfaceName As String = ""
                If UtilitySectionSurface.GetSectionBasedSurfaceName(_polylineEnt.Layer, surfaceName) Then

                    _surfaceName = surfaceName
                    _currentStation = _samplelineEnt.Station
                    ' The station string is built with station equations and then formatted with
                    ' its unit; it is both shown in the label and used to build the key.
                    Dim TagAndStationString As String = Me.Editor.FormatStationNameWithUnit(_alignmentEnt.GetStationStringWithEquations(_currentStation))
                    _skey = _surfaceName & "|" & Me.Editor.SectionManager.GetAnySSI(TagAndStationString)
                    Me.CurrentSurfaceValue = _surfaceName
                    Me.CurrentStationValue = TagAndStationString

                    If Me.Editor.SectionManager.GetPolyLineDictionary.ContainsKey(_skey) Then
                        _polylineEnt = m_editor.SectionManager.GetPolyLineDictionary(_skey)
                        cancel = True
                    End If
                End If

            End Using
        Catch
            ' On failure the cached alignment, sample line and section view are cleared, while the
            ' polyline field keeps whatever was last assigned.
            _alignmentEnt = Nothing
            _samplelineEnt = Nothing
            _sectionviewEnt = Nothing
        End Try

        Return cancel

    End Function

    ''' <summary>
    ''' Public entry point for rebuilding the grid; call it after ValidateObjects has returned True.
    ''' </summary>
    Public Sub SetDataGrid()
        LoadDataGrid()
    End Sub

    ''' <summary>
    ''' Moves the glyph to the row's stored model-space X/Y, so _xyList must already hold the row's
    ''' updated coordinates.
    ''' </summary>
    Private Sub SetGlyph(ByRef RowIndex As Integer, ByRef ErasePrevious As Boolean)
        SetGlyphXY(_xyList(RowIndex).X, _xyList(RowIndex).Y, ErasePrevious)
    End Sub

    Private Sub SetGlyphXY(ByRef X As Double, ByRef Y As Double, ByRef ErasePrevious As Boolean)
       
        _glyph.SetLocation(New Point3d(X, Y, 0.0))

        ' Erasing first removes the previous marker; RowEnter passes False because RowLeave has
        ' already erased it. The mode and the value 128 match the other erase calls here, so they
        ' remove what this adds.
        If ErasePrevious = True Then TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectShortTerm, 128, New IntegerCollection())
        TransientManager.CurrentTransientManager.AddTransient(_glyph, TransientDrawingMode.DirectShortTerm, 128, New IntegerCollection())
        ' Update UI to show the transient
        Application.UpdateScreen()

    End Sub


    ''' <summary>
    ''' Clears the wait display that FormClosing turned on; for other close reasons it stays on.
    ''' </summary>
    Private Sub ControlEditInSection_TabularEditor_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If (e.CloseReason = CloseReason.UserClosing) Then
            Me.Editor.EditForm.SetWaitDisplay(False, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Erases the glyph from the drawing and disposes it, hides this form and shows the edit form
    ''' with a wait message before the close completes.
    ''' </summary>
    Private Sub ControlEditInSection_TabularEditor_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectShortTerm, 128, New IntegerCollection())
        _glyph.Dispose()
        Me.Visible = False
        Me.Editor.EditForm.SetWaitDisplay(True, "closing tabular editor", False)
        Me.Editor.EditForm.Visible = True

    End Sub

    Private Sub ControlEditInSection_TabularEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        DataGridViewVertices.Select() 'seems to prevent immediate loss of focus when form is activated
        ' Opens at the edit form's top-left corner.
        Me.Left = Me.Editor.EditForm.Left
        Me.Top = Me.Editor.EditForm.Top

    End Sub

    ''' <summary>
    ''' Duplicates the selected row at its own index, so the copy sits above it and the original
    ''' moves down one. Example: with 4 rows and the third selected (index 2), the copy becomes row
    ''' 3 and the original row 4, both lists are renumbered 1 to 5, and a polyline vertex with zero
    ''' bulge and widths is added at index 2 at the same X/Y.
    ''' </summary>
    Private Sub InsertNewItem()

        Dim bindingList As BindingList(Of StationOffsetVertex) = DirectCast(DataGridViewVertices.DataSource, BindingList(Of StationOffsetVertex))
        Dim item As New StationOffsetVertex
        Dim geoitem As New ModelSpaceXYVertex
        Dim insertIndex As Integer = DataGridViewVertices.SelectedCells(0).RowIndex
        ' add a copy of the current point
        ' updating the glyph will find the correct location and elevation
        item.Elevation = bindingList(insertIndex).Elevation
        item.Offset = bindingList(insertIndex).Offset
        bindingList.Insert(insertIndex, item)
        ' Number is 1-based and has to be reassigned for every row after an insert at any
        ' position.
        Dim Count As Integer = 1
        For Each member As StationOffsetVertex In bindingList
            member.Number = Count
            Count += 1
        Next

        geoitem.X = _xyList(insertIndex).X
        geoitem.Y = _xyList(insertIndex).Y
        _xyList.Insert(insertIndex, geoitem)
        Count = 1
        For Each member As ModelSpaceXYVertex In _xyList
            member.Number = Count
            Count += 1
        Next
        DataGridViewVertices.Refresh()

        ' The polyline is changed after both lists, at the same index, so vertex and row numbering
        ' stay aligned.
        Dim trans As Transaction = DocumentTransactionManager.StartTransaction
        Dim p2d As New Point2d(geoitem.X, geoitem.Y)
        _polylineEnt = DirectCast(trans.GetObject(_polylineId, OpenMode.ForWrite), Polyline)
        _polylineEnt.AddVertexAt(insertIndex, p2d, 0.0, 0.0, 0.0)
        trans.Commit()
        trans.Dispose()

        ' The count is read from the polyline itself.
        ToolStripStatusLabelCount.Text = "Total Items: " & _polylineEnt.NumberOfVertices.ToString
        ' Update UI to show the changes.
        Application.UpdateScreen()

    End Sub

    ''' <summary>
    ''' Both flag values give the same result: fixed three decimals in the current culture, so
    ''' 12.34567 becomes 12.346.
    ''' </summary>
    Public Function FormatToAmbientSettings(ByVal value As Double, ByVal isDistance As Boolean) As String
         Return value.ToString("F3")
    End Function

    ''' <summary>
    ''' Removes the selected row from both lists and the matching vertex from the polyline, then
    ''' moves the glyph to the row that now holds the deleted index.
    ''' </summary>
    Private Sub DeleteItem()

        ' A full-grid selection is ignored without a message.
        If DataGridViewVertices.AreAllCellsSelected(True) Then
            Exit Sub
        End If

        If DataGridViewVertices.GetCellCount(DataGridViewElementStates.Selected) <> 1 Then
            ShowMessageOkStop("Please select one cell/row.")
            Exit Sub
        End If
        ' With fewer than three rows, deleting would leave the polyline with under two vertices.
        If DataGridViewVertices.Rows.Count < 3 Then
            ShowMessageOkStop("Removing the last two vertices is not permitted.")

            Exit Sub
        End If

        TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectShortTerm, 128, New IntegerCollection())


        Dim deleteIndex As Integer = DataGridViewVertices.SelectedCells(0).RowIndex
        Dim columnIndex As Integer = DataGridViewVertices.SelectedCells(0).ColumnIndex
        Dim bindingList As BindingList(Of StationOffsetVertex) = DirectCast(DataGridViewVertices.DataSource, BindingList(Of StationOffsetVertex))
        ' remove current point
        bindingList.RemoveAt(deleteIndex)
        _xyList.RemoveAt(deleteIndex)

        ' Numbers are reassigned from 1 so they close the gap left by the removed row.
        Dim Count As Integer = 1
        For Each member As StationOffsetVertex In bindingList
            member.Number = Count
            Count += 1
        Next
        Count = 1
        For Each member As ModelSpaceXYVertex In _xyList
            member.Number = Count
            Count += 1
        Next
        DataGridViewVertices.Refresh()

        Dim trans As Transaction = DocumentTransactionManager.StartTransaction
        _polylineEnt = DirectCast(trans.GetObject(_polylineId, OpenMode.ForWrite), Polyline)
        _polylineEnt.RemoveVertexAt(deleteIndex)
        trans.Commit()
        trans.Dispose()

        ' After deleting the last row the index points past the end, so it steps back one; with 5
        ' rows and index 4 deleted, 4 rows remain and the index becomes 3. Selecting the other
        ' data column first makes the second assignment a real change, so the original column is
        ' reselected on the new last row.
        If deleteIndex = DataGridViewVertices.Rows.Count Then
            deleteIndex = DataGridViewVertices.Rows.Count - 1
            DataGridViewVertices.CurrentCell = DataGridViewVertices.Item(If(columnIndex = 2, 1, 2), deleteIndex)
            DataGridViewVertices.CurrentCell = DataGridViewVertices.Item(columnIndex, deleteIndex)
        End If

        ' Uses the updated _xyList, so the glyph lands on the vertex that moved into this index.
        SetGlyph(deleteIndex, True)

        ToolStripStatusLabelCount.Text = "Total Items: " & _bindingList.Count.ToString
    End Sub

    ''' <summary>
    ''' Columns are added in a fixed order: 0 is the read-only row number, 1 the offset and 2 the
    ''' elevation. CellEnter, CellFormatting, DeleteItem and PickPoints rely on these indexes.
    ''' </summary>
    Private Sub LoadColumnHeaders()

        Dim xyCol As New NonSelectableDataGridViewTextColumn
        With xyCol
            .Width = 32
            .ReadOnly = True
            .DataPropertyName = "Number"
        End With
        DataGridViewVertices.Columns.Add(xyCol)

        Dim stationOffsetCol As New DataGridViewTextBoxColumn
        With stationOffsetCol
            .HeaderText = "Station Offset (m)"
            .Name = "OFFSET"
            .DataPropertyName = "Offset"
            .Width = 122
        End With
        DataGridViewVertices.Columns.Add(stationOffsetCol)

        Dim elevCol As New DataGridViewTextBoxColumn
        With elevCol
            .HeaderText = "Elevation (m)"
            .Name = "ELEVATION"
            .DataPropertyName = "Elevation"
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End With
        DataGridViewVertices.Columns.Add(elevCol)

        DataGridViewVertices.AllowUserToResizeColumns = True
    End Sub

    ''' <summary>
    ''' Rebuilds both lists from the polyline: each vertex's X/Y is read and converted by the
    ''' section view into offset and elevation, and both entries get the same 1-based number.
    ''' </summary>
    Private Sub LoadDataGrid()

        _loading = True
        DataGridViewVertices.SuspendLayout()
        ' Rows.Clear is not allowed on a data-bound grid, so the data source is detached first.
        DataGridViewVertices.DataSource = Nothing
        DataGridViewVertices.Rows.Clear()
        DataGridViewVertices.Columns.Clear()
        _bindingList = New BindingList(Of StationOffsetVertex)()
        _xyList = New BindingList(Of ModelSpaceXYVertex)()

        Dim item As StationOffsetVertex
        Dim geoitem As ModelSpaceXYVertex

        Dim trans As Transaction = DocumentTransactionManager.StartTransaction()
        _sectionviewEnt = DirectCast(trans.GetObject(_sectionviewId, OpenMode.ForRead), SectionView)
        _polylineEnt = DirectCast(trans.GetObject(_polylineId, OpenMode.ForRead), Polyline)
        ' The loop counts from 1 for the row number, while the vertex index is i - 1.
        For i As Integer = 1 To _polylineEnt.NumberOfVertices
            item = New StationOffsetVertex
            geoitem = New ModelSpaceXYVertex
            Dim p2d As Point2d = _polylineEnt.GetPoint2dAt(i - 1)

            With geoitem
                .X = p2d.X
                .Y = p2d.Y
            End With

            With _sectionviewEnt
                ' Offset and Elevation are filled through the by-reference arguments.
                .FindOffsetAndElevationAtXY(geoitem.X, geoitem.Y, item.Offset, item.Elevation)
            End With

            item.Number = i
            geoitem.Number = i
            _bindingList.Add(item)
            _xyList.Add(geoitem)
        Next
        trans.Commit()
        trans.Dispose()

        ' Column generation is turned off before binding so only the three columns from
        ' LoadColumnHeaders appear.
        DataGridViewVertices.AutoGenerateColumns = False
        DataGridViewVertices.DataSource = _bindingList
        LoadColumnHeaders()
        ' Starts on the first row's offset cell, skipping the number column.
        DataGridViewVertices.CurrentCell = DataGridViewVertices.Item(1, 0)
        DataGridViewVertices.ResumeLayout()
        _loading = False
        ToolStripStatusLabelCount.Text = "Total Items: " & _bindingList.Count.ToString
    End Sub

    Private Sub moveCellTo(ByVal dgCurrent As DataGridView, ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        dgCurrent.CurrentCell = dgCurrent.Rows(rowIndex).Cells(columnIndex)
    End Sub

    ''' <summary>
    ''' Keeps focus off the number column by moving to the offset cell of the same row.
    ''' </summary>
    Private Sub DataGridViewVertices_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewVertices.CellEnter
        If _loading Then
            Exit Sub
        End If

        If e.ColumnIndex <> 0 Then
            Exit Sub
        End If

        ' BeginInvoke so that the focus change takes place after the cell enter event has finished
        ' otherwise we end up in an infinite loop (e.RowIndex doesn't see to update yet)
        BeginInvoke(New MethodInvoker(Sub()
                                          moveCellTo(Me.DataGridViewVertices, e.RowIndex, 1)
                                      End Sub))
    End Sub

    ''' <summary>
    ''' Displays offset and elevation from the bound item rather than the raw cell value, using
    ''' FormatToAmbientSettings; other columns and out-of-range rows keep default formatting.
    ''' </summary>
    Private Sub DataGridViewVertices_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridViewVertices.CellFormatting

        If e.Value Is Nothing Then
            Return
        End If

        If e.RowIndex >= DataGridViewVertices.Rows.Count Then
            Exit Sub
        End If

        If e.ColumnIndex < 1 Or e.ColumnIndex > 2 Then
            Exit Sub
        End If

        Try
            Dim bindingList As BindingList(Of StationOffsetVertex) = DirectCast(DataGridViewVertices.DataSource, BindingList(Of StationOffsetVertex))
            Dim item As StationOffsetVertex = bindingList(e.RowIndex)
            If e.ColumnIndex = 2 Then
                e.Value = FormatToAmbientSettings(item.Elevation, False)   ' elevation
            Else
                e.Value = FormatToAmbientSettings(item.Offset, True)   ' offset
            End If

            e.FormattingApplied = True
        Catch ex As FormatException
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Right-click makes the clicked cell current, so the context menu's Insert and Delete act on
    ''' that row through SelectedCells(0).
    ''' </summary>
    Private Sub DataGridViewVertices_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewVertices.CellMouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) AndAlso e.RowIndex >= 0 Then
            DataGridViewVertices.CurrentCell = DataGridViewVertices(e.ColumnIndex, e.RowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Fires for typed edits and for the cell writes in PickPoints. Converts the row's offset and
    ''' elevation back to model-space X/Y, writing them into _xyList by reference, moves the
    ''' polyline vertex at the same index and redraws the glyph there.
    ''' </summary>
    Private Sub DataGridViewVertices_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewVertices.CellValueChanged

        If _loading Then
            Exit Sub
        End If

        Dim rowindex As Integer = e.RowIndex

        Using trans As Transaction = DocumentTransactionManager.StartTransaction()
            _sectionviewEnt = DirectCast(trans.GetObject(_sectionviewId, OpenMode.ForRead), SectionView)
            _polylineEnt = DirectCast(trans.GetObject(_polylineId, OpenMode.ForWrite), Polyline)

            Dim bindingList As BindingList(Of StationOffsetVertex) = DirectCast(DataGridViewVertices.DataSource, BindingList(Of StationOffsetVertex))
            ' 1. first off find the X and Y values from the offset and elevation
            With _sectionviewEnt
                .FindXYAtOffsetAndElevation(bindingList(rowindex).Offset,
                                            bindingList(rowindex).Elevation,
                                            _xyList(rowindex).X,
                                            _xyList(rowindex).Y)
            End With
            ' 2. now set the vertex point to these XY values
            _polylineEnt.SetPointAt(rowindex, New Point2d(_xyList(rowindex).X, _xyList(rowindex).Y))
            trans.Commit()
        End Using

        ' 3. set the glyph to this location
        SetGlyph(rowindex, True)
    End Sub


    ''' <summary>
    ''' The Delete and Insert keys run the same actions as the buttons and menu items.
    ''' </summary>
    Private Sub DataGridViewVertices_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DataGridViewVertices.KeyDown

        If e.KeyCode = Keys.Delete Then
            DeleteItem()
        End If
        If e.KeyCode = Keys.Insert Then
            InsertNewItem()
        End If

    End Sub

    ''' <summary>
    ''' Draws without erasing because RowLeave has already removed the previous glyph.
    ''' </summary>
    Private Sub DataGridViewVertices_RowEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridViewVertices.RowEnter
        SetGlyph(e.RowIndex, False)

    End Sub

    Private Sub DataGridViewVertices_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewVertices.RowLeave
        ' the screen isn't updated completely when the form (self) is closing,
        ' so we have too clean up the mess here
        ' VertexGlyph has to clean up the last transient it's own
        TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectShortTerm, 128, New IntegerCollection())

    End Sub

    Private Sub ButtonInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonInsert.Click
        InsertNewItem()
    End Sub

    Private Sub InsertToolMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertToolStripMenuItem.Click
        InsertNewItem()
    End Sub
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteToolStripMenuItem.Click
        DeleteItem()
    End Sub
    ''' <summary>
    ''' Pick fills only the current row; Picks continues down the following rows.
    ''' </summary>
    Private Sub PickToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PickToolStripMenuItem.Click
        PickPoints(False)
    End Sub
    Private Sub PicksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PicksToolStripMenuItem.Click
        PickPoints(True)
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDelete.Click
        DeleteItem()
    End Sub

    Private Sub ButtonPick_Click(sender As Object, e As EventArgs) Handles ButtonPick.Click
        PickPoints(False)
    End Sub
    Private Sub ButtonPicks_Click(sender As Object, e As EventArgs) Handles ButtonPicks.Click
        PickPoints(True)
    End Sub

    ''' <summary>
    ''' Switches the editor to another polyline picked in the drawing. Its layer must map to a
    ''' surface and its xrecord must yield the section view, alignment and sample line; only then
    ''' are the four IDs replaced and the grid rebuilt. If ValidateObjects then returns False, the
    ''' form closes.
    ''' </summary>
    Private Sub ButtonPickPoly_Click(sender As Object, e As EventArgs) Handles ButtonPickPoly.Click
        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

        ' These locals shadow the properties of the same names, so the assignments below use Me to
        ' reach the properties.
        Dim AlignmentID As ObjectId
        Dim SampleLineID As ObjectId
        Dim SectionViewID As ObjectId
        Dim acadEntity As Autodesk.AutoCAD.Interop.Common.AcadEntity = Nothing
        Dim entity As Entity = Nothing
        Dim cancel As String = Me.Editor.EditForm.SelectSurfacePolylineOrBreakline(False, acadEntity, entity)
        If entity Is Nothing Then
            Return
        End If

        Dim surfaceName As String = ""
        If Not UtilitySectionSurface.GetSectionBasedSurfaceName(entity.Layer, surfaceName) Then
            ShowMessageOkStop("This polyline is not a valid breakline at this station, layer not recognized.")
            Return
        End If

        If Not Me.Editor.SectionManager.GetEditXRecord(DirectCast(entity, Polyline),
                                                   SectionViewID,
                                                   AlignmentID,
                                                   SampleLineID) Then
            ShowMessageOkStop("This polyline is not a valid breakline at this station, no xrecord data found.")
            Return
        End If

        Me.SectionViewID = SectionViewID
        Me.AlignmentID = AlignmentID
        Me.SampleLineID = SampleLineID
        Me.PolyLineID = entity.ObjectId

        If ValidateObjects() Then
            Me.SetDataGrid()
        Else
            ShowMessageOkStop("Unable to validate polyline, tabular editor will exit.")
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Writes the picked point's offset and elevation in the section view into the offset and
    ''' elevation cells. Each cell write raises CellValueChanged. The loop ends on cancel or an empty response, after one
    ''' pick when Multiple is False, or after the last row.
    ''' </summary>
    Private Sub PickPoints(Multiple As Boolean)

        Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()

        Dim ptres As PromptPointResult = Nothing
        Dim ptopts As PromptPointOptions

        ' Shows the glyph on the selected row before the first prompt.
        SetGlyph(DataGridViewVertices.SelectedCells(0).RowIndex, True)

        ptopts = New PromptPointOptions(vbLf & "Pick point: ")
        ' AllowNone lets Enter end the loop with a None status, just as Cancel does.
        ptopts.AllowNone = True
        ptres = DocumentEditor.GetPoint(ptopts)
        ' Return if the user cancels
        While ptres.Status = PromptStatus.OK

            Dim rowIndex As Integer = DataGridViewVertices.SelectedCells(0).RowIndex
            Dim columnIndex As Integer = DataGridViewVertices.SelectedCells(0).ColumnIndex

            Dim pickOffset As Double
            Dim pickElevation As Double
            ' The picked point is in the current UCS; the section view works in world coordinates.
            Dim pickPoint As Point3d = ptres.Value.TransformBy(DocumentEditor.CurrentUserCoordinateSystem)
            Using trans As Transaction = DocumentTransactionManager.StartTransaction()
                _sectionviewEnt = DirectCast(trans.GetObject(_sectionviewId, OpenMode.ForRead), SectionView)
                _sectionviewEnt.FindOffsetAndElevationAtXY(pickPoint.X, pickPoint.Y, pickOffset, pickElevation)
            End Using

            ' Each write raises CellValueChanged, so the vertex moves twice: first with the new
            ' offset and the old elevation, then with both new values.
            With DataGridViewVertices.Rows(rowIndex).Cells(1)
                .Value = pickOffset
            End With
            With DataGridViewVertices.Rows(rowIndex).Cells(2)
                .Value = pickElevation
            End With
            ' Example with 3 rows, Multiple True, starting on row index 1: after the pick rowIndex
            ' is 2, the current cell moves there and another point is requested; after that pick
            ' rowIndex is 3, equal to the row count, so the loop ends.
            rowIndex = rowIndex + 1
            If Multiple.Equals(False) Or rowIndex.Equals(DataGridViewVertices.Rows.Count) Then
                Exit While
            Else
                ' Moving the current cell raises RowLeave and RowEnter, which move the glyph to
                ' the next row while the same column stays selected.
                DataGridViewVertices.CurrentCell = DataGridViewVertices.Rows(rowIndex).Cells(columnIndex)
            End If
            ptres = DocumentEditor.GetPoint(ptopts)
        End While

    End Sub

End Class
