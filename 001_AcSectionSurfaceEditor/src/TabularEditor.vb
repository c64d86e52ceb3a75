' Shows the vertices of one surface's section-based breakline at the current station as an
' editable Offset/Elevation grid, and carries inserts, deletes and value edits over to a 2D
' polyline drawn in the section view. Loading runs Load, then LoadSurfaceComboBoxes, then the
' combo's SelectedIndexChanged, then LoadDataGrid, which rebuilds the binding list from the
' breakline and looks up the matching polyline. Insert, delete and cell edits change the
' binding-list row and the polyline vertex at the same index, so row order and vertex order must
' stay aligned. A transient glyph marks the selected row's position in the section view; it is
' erased on row leave and on close.
Option Explicit On
Option Infer On
Imports System.ComponentModel

Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Runtime.InteropServices.Marshal
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports AeccDbMgd = Autodesk.AECC.Interop.Land
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.Internal.Utils
Imports System.Text

''' <summary>
''' Editor must be set before the form loads, because loading reads the section manager through it;
''' SurfaceName may be set beforehand to preselect that surface in the combo.
''' </summary>
Public Class TabularEditor
    'standard initialization
    Sub New()
        InitializeComponent()
        ' One glyph is created per form and reused for every row; it is moved with SetLocation and
        ' disposed only in FormClosing.
        _glyph = New VertexGlyph
    End Sub

    Private _bindingList As BindingList(Of StationOffsetVertex)
    Public Property StationDataPoints As BindingList(Of StationOffsetVertex)
        Get
            Return _bindingList
        End Get
        Set(ByVal value As BindingList(Of StationOffsetVertex))
            _bindingList = value
        End Set
    End Property

    ''' <summary>
    ''' Vertex i of this polyline stands for row i of the grid. Each edit reopens it by Id for write
    ''' inside its own transaction and keeps the reopened object in this field.
    ''' </summary>
    Private _polyline As Polyline
    Public Property Polyline As Polyline
        Get
            Return _polyline
        End Get
        Set(ByVal value As Polyline)
            _polyline = value
        End Set
    End Property

    ''' <summary>
    ''' The one key for the combo preselection, the polyline dictionary lookup, the breakline name
    ''' and the TIN surface lookup in LoadDataGrid.
    ''' </summary>
    Private _surfaceName As String
    Public Property SurfaceName As String
        Get
            Return _surfaceName
        End Get
        Set(ByVal value As String)
            _surfaceName = value
        End Set
    End Property
    Private m_editor As TalveRia.Editor
    Public Property Editor As TalveRia.Editor
        Get
            Return m_editor
        End Get
        Set(ByVal value As TalveRia.Editor)
            m_editor = value
        End Set
    End Property
    ''' <summary>
    ''' Every conversion from offset and elevation to drawing XY uses this station. LoadDataGrid
    ''' also passes the field itself as the station argument of StationOffset, so it holds whatever
    ''' that call leaves there.
    ''' </summary>
    Private _currentStation As Double
    Public Property CurrentStation As Double
        Get
            Return _currentStation
        End Get
        Set(ByVal value As Double)
            _currentStation = value
        End Set
    End Property
    Public WriteOnly Property CurrentStationValue As String
        Set(value As String)
            LabelCurrentStationValue.Text = value
        End Set
    End Property
    Public WriteOnly Property CurrentSurfaceValue As String
        Set(value As String)
            LabelCurrentSurfaceValue.Text = value
        End Set
    End Property
    Private Sub Form1_Load(sender As System.Object,
                           e As System.EventArgs) _
                           Handles MyBase.Load
        Dim surfaceCombos = _
            New ComboBox() {surfaceComboBox}
        Dim currentAlignmentSelected As Integer() = {0}

        ' The grid is not filled here directly: setting SelectedIndex inside LoadSurfaceComboBoxes
        ' raises SelectedIndexChanged, which calls LoadDataGrid.
        LoadSurfaceComboBoxes()
    End Sub
    ''' <summary>
    ''' Lists only surface-based sections; selecting the given surface (else index 0) needs at least
    ''' one of them and fires SelectedIndexChanged, which loads the grid.
    ''' </summary>
    Public Sub LoadSurfaceComboBoxes()
        Dim sections As AeccDbMgd.AeccSections
        sections =
            m_editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections

        ' Clearing first lets repeated calls rebuild the list without duplicate surface names.
        surfaceComboBox.Items.Clear()

        For Each acadSection As AeccDbMgd.AeccSection In sections
            If m_editor.SectionManager.IsSectionSurfaceBased(acadSection) Then
                surfaceComboBox.Items.Add(acadSection.Surface.Name)
            End If
        Next

        'select the given surface, else the first item in combo box
        surfaceComboBox.SelectedIndex = Math.Max(surfaceComboBox.Items.IndexOf(SurfaceName), 0)
    End Sub
    ''' <summary>
    ''' Inserts a row above the selected row, then adds a polyline vertex at the same index, so both
    ''' sequences stay in step.
    ''' </summary>
    Private Sub InsertNewItem()
        Dim bindingList As BindingList(Of StationOffsetVertex) = Me.DataGridView1.DataSource
        Dim newItem As New StationOffsetVertex
        Dim offset As Double
        Dim station As Double

        ' The new row goes above the selected one; an empty table has no selected cell and gets
        ' its first row at 0.
        Dim selectedIndex As Integer = 0
        If Me.DataGridView1.SelectedCells.Count > 0 Then selectedIndex = Me.DataGridView1.SelectedCells.Item(0).RowIndex

        ' The new row copies the selected row's offset and elevation, so its vertex starts on top
        ' of its neighbour until edited; an empty list keeps the defaults of StationOffsetVertex.
        If bindingList.Count > 0 Then
            newItem.Elevation = bindingList.Item(selectedIndex).Elevation
            newItem.Offset = bindingList.Item(selectedIndex).Offset
        End If
        bindingList.Insert(selectedIndex, newItem)

        ' Row numbers are rebuilt from 1 after every insert. For example, inserting above row 2 of
        ' 3 gives 1,2,3,4, and the old row 2 becomes 3.
        Dim i As Integer = 1
        For Each item As StationOffsetVertex In bindingList
            item.Number = i
            i += 1
        Next

        Me.DataGridView1.Refresh()

        Dim transaction As Transaction = DocumentTransactionManager.StartTransaction()
        _polyline = transaction.GetObject(_polyline.Id, OpenMode.ForWrite)
        Dim x As Double = 0
        Dim y As Double = 0

        Dim aeccAlignment As AeccDbMgd.AeccAlignment
        offset = 0
        station = 0
        x = 0
        y = 0
        aeccAlignment = m_editor.GetAlignment(m_editor.EditForm.ComboBoxAlignment.Text)
        ' Both calls write into x and y; the section-view call runs second, so its result is the
        ' point used: section-view coordinates for this station, offset and elevation.
        aeccAlignment.PointLocation(Me._currentStation, bindingList.Item(selectedIndex).Offset, x, y)
        m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.FindXYAtStationOffsetAndElevation(Me._currentStation, bindingList.Item(selectedIndex).Offset, bindingList.Item(selectedIndex).Elevation, x, y)

        Dim loc As Point2d = New Point2d(x, y)

        ' Zero bulge and zero widths keep the new segments straight and thin.
        _polyline.AddVertexAt(selectedIndex, loc, 0.0, 0, 0)
        transaction.Commit()
        transaction.Dispose()

        ' The count is taken from the polyline, which should equal the row count when the two stay
        ' aligned.
        Me.totalCountToolStripStatusLabel.Text = "Total Items: " & _polyline.NumberOfVertices.ToString

        AcadApp.UpdateScreen()
    End Sub
    ''' <summary>
    ''' Replaces the displayed text of offset and elevation cells with values rounded to the
    ''' drawing's ambient precision, reading from the bound item rather than from e.Value.
    ''' </summary>
    Private Sub DataGridView1_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles DataGridView1.CellFormatting
        If e.Value IsNot Nothing Then
            ' A FormatException is swallowed, so that cell keeps its default, unformatted text.
            Try
                Dim vertex As StationOffsetVertex
                Dim bindingList As BindingList(Of StationOffsetVertex) = Me.DataGridView1.DataSource

                ' The guard skips row indexes past the end of the list, such as a new-row
                ' placeholder.
                If e.RowIndex < bindingList.Count Then
                    vertex = bindingList.Item(e.RowIndex)

                    ' Columns are matched by the Name values set in LoadColumnHeaders, not by
                    ' their header text.
                    If DataGridView1.Columns(e.ColumnIndex).Name.ToUpper = "ELEVATION" Then
                        e.Value = FormatToAmbientSettings(vertex.Elevation, False)
                        e.FormattingApplied = True
                    ElseIf DataGridView1.Columns(e.ColumnIndex).Name.ToUpper = "OFFSET" Then
                        e.Value = FormatToAmbientSettings(vertex.Offset, True)
                        e.FormattingApplied = True
                    End If
                End If

            Catch ex As FormatException

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Formats with a fixed-point pattern built from the Civil ambient precision; for example,
    ''' precision 3 turns 12.34567 into "F3" and gives "12.346".
    ''' </summary>
    Public Function FormatToAmbientSettings(ByVal value As Double, isDistance As Boolean) As String
        Dim format As String = value.ToString
        Dim precision As Integer = 4

        If isDistance Then
            ' Offsets use the distance precision and elevations use the elevation precision; the
            ' initial 4 is always overwritten.
            precision = m_editor.CivilDocument.Settings.SectionViewSettings.AmbientSettings.DistanceSettings.Precision.Value
        Else
            precision = m_editor.CivilDocument.Settings.SectionViewSettings.AmbientSettings.ElevationSettings.Precision.Value
        End If

        Return value.ToString("F" & precision.ToString)
    End Function
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        DeleteItem()
    End Sub
    ''' <summary>
    ''' Delete and Insert on the grid run the same paths as the buttons and menu items.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteItem()
        End If
        If e.KeyCode = Keys.Insert Then
            InsertNewItem()
        End If
    End Sub
    ''' <summary>
    ''' Removes the row of the first selected cell and the polyline vertex at the same index, then
    ''' renumbers the rows.
    ''' </summary>
    Private Sub DeleteItem()
        Dim cellCount As Integer = Me.DataGridView1.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount > 0 Then
            ' When every cell is selected, nothing is removed.
            If Me.DataGridView1.AreAllCellsSelected(True) Then
                Exit Sub
            End If
            'delete the polyline vertice

            Dim selectedIndex As Integer = Me.DataGridView1.SelectedCells.Item(0).RowIndex
            Dim bindingList As BindingList(Of StationOffsetVertex) = Me.DataGridView1.DataSource
            bindingList.RemoveAt(selectedIndex)

            Dim i As Integer = 1
            For Each item As StationOffsetVertex In bindingList
                item.Number = i
                i += 1
            Next

            Me.DataGridView1.Refresh()

            Dim transaction As Transaction = DocumentTransactionManager.StartTransaction()
            _polyline = transaction.GetObject(_polyline.Id, OpenMode.ForWrite)
            _polyline.RemoveVertexAt(selectedIndex)
            transaction.Commit()
            transaction.Dispose()

            AcadApp.UpdateScreen()

            ' Counts from _bindingList, which is the same list LoadDataGrid bound as DataSource.
            Me.totalCountToolStripStatusLabel.Text = "Total Items: " & _bindingList.Count.ToString
        End If
    End Sub
    ''' <summary>
    ''' Builds the three bound columns by hand, because AutoGenerateColumns is switched off before
    ''' the list is bound.
    ''' </summary>
    Private Sub LoadColumnHeaders()
        Dim IDColumn As NonSelectableDataGridViewTextColumn = New NonSelectableDataGridViewTextColumn()
        IDColumn.Width = 32
        IDColumn.ReadOnly = True

        'Map this column to the ID property of the bound Item object
        IDColumn.DataPropertyName = "Number"

        'Add the column to the DataGridView
        DataGridView1.Columns.Add(IDColumn)

        Dim OffsetColumn As New DataGridViewTextBoxColumn
        OffsetColumn.HeaderText = "Station Offset (m)"
        ' "OFFSET" and "ELEVATION" are the exact names that CellFormatting matches.
        OffsetColumn.Name = "OFFSET"
        OffsetColumn.DataPropertyName = "Offset"
        OffsetColumn.Width = 122
        'add the column to the DataGridView
        DataGridView1.Columns.Add(OffsetColumn)

        Dim ElevationColumn As New DataGridViewTextBoxColumn
        ElevationColumn.HeaderText = "Elevation (m)"
        ElevationColumn.Name = "ELEVATION"
        ElevationColumn.DataPropertyName = "Elevation"
        ElevationColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DataGridView1.Columns.Add(ElevationColumn)


        DataGridView1.AllowUserToResizeColumns = True

    End Sub
    ''' <summary>
    ''' True while LoadDataGrid binds data, so CellValueChanged ignores the changes that binding
    ''' raises.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' Rebuilds the table from the breakline of SurfaceName at the current station and fetches the
    ''' section-view polyline that matches it.
    ''' </summary>
    Private Sub LoadDataGrid()
        _loading = True

        m_editor.SectionManager.LoadCurrentSectionSurfaces()

        DataGridView1.SuspendLayout()

        _bindingList = New BindingList(Of StationOffsetVertex)

        Dim SSI As String = m_editor.SectionManager.CurrentSSI
        ' The polyline dictionary key is the surface name and the current SSI joined by a bar:
        ' surface S with SSI K gives "S|K".
        Dim polyLineName As String = SurfaceName & "|" & SSI
        _polyline = m_editor.SectionManager.GetPolyLineDictionary.Item(polyLineName)

        Dim transaction As Transaction = DocumentTransactionManager.StartTransaction()

        Dim breaklineName As String = UtilitySectionSurface.FormatSectionBasedBreaklineName(Me._currentStation, SurfaceName)
        Dim breakline As Acad3DPolyline = Nothing
        Dim aeccTinSurface As AeccDbMgd.AeccTinSurface = m_editor.Surfaces.Item(SurfaceName)

        ' The breakline argument goes in as Nothing and is filled by the call; the code after this
        ' reads its Coordinates.
        Dim breaklineIndex As Integer = m_editor.SurfaceBreaklineManager.GetSurfaceBreakline(aeccTinSurface, breaklineName, breakline)

        Dim elevationArray() As Double = Nothing
        Dim vertexCount As Integer = 0
        Dim count As Integer = 0

        Dim coordinates As Double()
        coordinates = breakline.Coordinates
        If coordinates Is Nothing Then
            vertexCount = 0
            count = 0
        Else
            ' Coordinates is a flat X,Y,Z array; 12 doubles make 4 vertices. A null array leaves
            ' the count at 0, and the vertex loop is skipped.
            vertexCount = coordinates.Length / 3
            count = 2 * vertexCount
        End If

        If count > 0 Then
            ReDim elevationArray(0 To count - 1)

            Dim offset As Double = 0
            Dim out_elevation As Double = 0
            Dim station As Double = 0
            Dim stationFixCheck As Double = 0

            Dim vertexNumber As Integer = 0
            Dim newVertexNumber As Integer = 1
            Dim currentIndex As Integer = 0

            ' The COM breakline is opened as a managed object so its vertex ObjectIds can be
            ' enumerated inside this transaction.
            Dim obj As DBObject = transaction.GetObject(DBObject.FromAcadObject(breakline), OpenMode.ForRead)
            If TypeOf obj Is Polyline3d Then

                Dim pl As Polyline3d = obj
                For Each objid As ObjectId In pl
                    Dim obj2 As DBObject = transaction.GetObject(objid, OpenMode.ForRead)

                    If TypeOf obj2 Is PolylineVertex3d Then
                        Dim vertex As PolylineVertex3d = obj2
                        out_elevation = 0
                        offset = 0

                        Dim aeccAlignment As AeccDbMgd.AeccAlignment
                        aeccAlignment = m_editor.SectionManager.CurrentSectionSurfaceInfo.Alignment
                        ' Offset is read back from its argument after the call, and the station
                        ' lands in _currentStation.
                        aeccAlignment.StationOffset(vertex.Position.X, vertex.Position.Y, Me._currentStation, offset)

                        ' Elevation is sampled from the TIN surface at the vertex's XY rather than
                        ' taken from the vertex Z.
                        out_elevation = aeccTinSurface.FindElevationAtXY(vertex.Position.X, vertex.Position.Y)

                        'get rid of the ugly 1.999999999, 2.00000001 station values
                        stationFixCheck = Math.Round(Me._currentStation, 6)
                        If stationFixCheck = Math.Round(Me._currentStation, 6) Then
                            Dim item As StationOffsetVertex = New StationOffsetVertex
                            item.Elevation = out_elevation
                            item.Offset = offset
                            item.Number = newVertexNumber
                            newVertexNumber += 1
                            _bindingList.Add(item)
                            Dim sb As StringBuilder = New StringBuilder
                            sb.Append(aeccTinSurface.Name & ",")
                            sb.Append(Me._currentStation.ToString & ",")
                            sb.Append(item.Offset.ToString & ",")
                            sb.Append(item.Elevation.ToString & ",")
                            sb.Append(item.Number.ToString)
                        End If
                    End If
                Next
            End If

            m_editor.PerformanceTracker.CheckTimer("ManagerPolyline.Generate2dCoordinates")
        End If

        transaction.Commit()
        transaction.Dispose()

        ' Turning off autogeneration before binding, then clearing and re-adding columns, leaves
        ' exactly the three hand-built columns.
        DataGridView1.AutoGenerateColumns = False

        DataGridView1.DataSource = _bindingList
        ' A reload replaces the columns of the last load instead of adding three more.
        DataGridView1.Columns.Clear()
        LoadColumnHeaders()

        ' Focus starts on the offset cell of the first row, past the read-only Number column.
        DataGridView1.CurrentCell = DataGridView1(1, 0)

        DataGridView1.ResumeLayout()

        _loading = False

        Me.totalCountToolStripStatusLabel.Text = "Total Items: " & _bindingList.Count.ToString
    End Sub

    Private _glyph As VertexGlyph
    ''' <summary>
    ''' Moves the edited row's polyline vertex to the new station/offset/elevation point and shows
    ''' the glyph at the same spot.
    ''' </summary>
    Private Sub DataGridView1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        ' Skips the change events raised while LoadDataGrid binds data.
        If _loading Then Exit Sub
        Dim offset As Double = 0
        Dim aeccAlignment As AeccDbMgd.AeccAlignment

        Dim bindingList As BindingList(Of StationOffsetVertex) = Me.DataGridView1.DataSource

        ' The polyline vertex is chosen by the first selected cell's row, and the glyph by
        ' e.RowIndex; the two agree while the edited cell is the selected one.
        Dim selectedIndex As Integer = Me.DataGridView1.SelectedCells.Item(0).RowIndex
        Dim transaction As Transaction = DocumentTransactionManager.StartTransaction()
        _polyline = transaction.GetObject(_polyline.Id, OpenMode.ForWrite)
        Dim x As Double = 0
        Dim y As Double = 0
        Dim elevation As Double = 0
        Dim offsetUpdate As Double = 0
        offset = 0
        Dim elevationUpdate As Double = 0
        x = 0
        y = 0
        'update elevation and polyline
        If e.ColumnIndex = 1 Then
            elevationUpdate = bindingList.Item(selectedIndex).Elevation
        Else
            offsetUpdate = bindingList.Item(selectedIndex).Offset
        End If

        aeccAlignment = m_editor.GetAlignment(m_editor.EditForm.ComboBoxAlignment.Text)
        aeccAlignment.PointLocation(Me._currentStation, bindingList.Item(selectedIndex).Offset, x, y)
        m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.FindXYAtStationOffsetAndElevation(Me._currentStation, bindingList.Item(selectedIndex).Offset, bindingList.Item(selectedIndex).Elevation, x, y)
        Dim loc As Point2d = New Point2d(x, y)
        ' SetPointAt replaces the vertex at the row's index in place, so the vertex count and the
        ' row numbers stay the same.
        _polyline.SetPointAt(selectedIndex, loc)

        'set the vertex location
        x = 0
        y = 0
        aeccAlignment.PointLocation(Me._currentStation, bindingList.Item(e.RowIndex).Offset, x, y)
        m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.FindXYAtStationOffsetAndElevation(Me._currentStation, bindingList.Item(e.RowIndex).Offset, bindingList.Item(e.RowIndex).Elevation, x, y)

        Dim location As Point3d = New Point3d(x, y, 0)

        _glyph.SetLocation(location)

        transaction.Commit()
        transaction.Dispose()


        ' Earlier glyph draws in the same mode and subdrawing mode are erased before the glyph is
        ' added again at its new location.
        TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectTopmost,
                                                                 128,
                                                                 New IntegerCollection())


        TransientManager.CurrentTransientManager.AddTransient(_glyph, TransientDrawingMode.DirectTopmost, 128,
                                                              New IntegerCollection())
        AcadApp.UpdateScreen()

    End Sub
    ''' <summary>
    ''' Entering a row places the glyph at that row's section-view point; RowLeave erases it first,
    ''' so only one glyph shows at a time.
    ''' </summary>
    Private Sub DataGridView1_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        Dim bindingList As BindingList(Of StationOffsetVertex) = Me.DataGridView1.DataSource

        Dim aeccAlignment As AeccDbMgd.AeccAlignment
        aeccAlignment = m_editor.GetAlignment(m_editor.EditForm.ComboBoxAlignment.Text)
        Dim x As Double = 0
        Dim y As Double = 0
        aeccAlignment.PointLocation(Me._currentStation, bindingList.Item(e.RowIndex).Offset, x, y)
        m_editor.SectionManager.CurrentSectionSurfaceInfo.SectionView.FindXYAtStationOffsetAndElevation(Me._currentStation, bindingList.Item(e.RowIndex).Offset, bindingList.Item(e.RowIndex).Elevation, x, y)

        Dim location As Point3d = New Point3d(x, y, 0)

        _glyph.SetLocation(location)

        TransientManager.CurrentTransientManager.AddTransient(_glyph, TransientDrawingMode.DirectTopmost, 128,
                                                                New IntegerCollection())
        AcadApp.UpdateScreen()
    End Sub
    ''' <summary>
    ''' Clears the glyph of the row being left, before RowEnter draws it for the next row.
    ''' </summary>
    Private Sub DataGridView1_RowLeave(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.RowLeave
        TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectTopmost,
                                                                 128,
                                                                 New IntegerCollection())
    End Sub

    ''' <summary>
    ''' Erases the glyph before disposing it, then shows the parent edit form again.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        TransientManager.CurrentTransientManager.EraseTransients(TransientDrawingMode.DirectTopmost,
                                                                 128,
                                                                 New IntegerCollection())
        _glyph.Dispose()
        Me.Editor.EditForm.Visible = True
    End Sub
    ''' <summary>
    ''' Moves focus from the read-only Number column to the offset cell of the same row.
    ''' </summary>
    Private Sub DataGridView1_CellEnter(sender As Object, e As DataGridViewCellEventArgs)
        If DataGridView1.SelectedCells.Item(0).ColumnIndex = 0 Then
            DataGridView1.CurrentCell = DataGridView1(1, DataGridView1.SelectedCells.Item(0).RowIndex)

        End If
    End Sub
    Private Sub surfaceComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles surfaceComboBox.SelectedIndexChanged
        ' Any surface change rebuilds the whole table from the chosen surface's breakline.
        SurfaceName = surfaceComboBox.Text
        LoadDataGrid()
    End Sub
    ''' <summary>
    ''' The Insert button and the Insert menu item share InsertNewItem; the Delete menu item and
    ''' Button2 share DeleteItem.
    ''' </summary>
    Private Sub insertButton_Click(sender As System.Object, e As System.EventArgs) Handles insertButton.Click
        InsertNewItem()
    End Sub
    Private Sub InsertToolMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertToolStripMenuItem.Click
        InsertNewItem()
    End Sub
    Private Sub DeleteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        DeleteItem()
    End Sub

End Class
