<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlEditInSection_TabularEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DataGridViewVertices = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStripGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PickToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.PickToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PicksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonInsert = New System.Windows.Forms.Button()
        Me.ButtonDelete = New System.Windows.Forms.Button()
        Me.LabelCurrentSurface = New System.Windows.Forms.Label()
        Me.StatusStripTabularEditor = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabelCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LabelCurrentStation = New System.Windows.Forms.Label()
        Me.LabelCurrentStationValue = New System.Windows.Forms.Label()
        Me.LabelCurrentSurfaceValue = New System.Windows.Forms.Label()
        Me.ButtonPicks = New System.Windows.Forms.Button()
        Me.ButtonPick = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ButtonPickPoly = New System.Windows.Forms.Button()
        CType(Me.DataGridViewVertices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripGrid.SuspendLayout()
        Me.StatusStripTabularEditor.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridViewVertices
        '
        Me.DataGridViewVertices.AllowUserToAddRows = False
        Me.DataGridViewVertices.AllowUserToDeleteRows = False
        Me.DataGridViewVertices.AllowUserToOrderColumns = True
        Me.DataGridViewVertices.AllowUserToResizeRows = False
        Me.DataGridViewVertices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DataGridViewVertices.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridViewVertices.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridViewVertices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewVertices.ContextMenuStrip = Me.ContextMenuStripGrid
        Me.DataGridViewVertices.GridColor = System.Drawing.SystemColors.Control
        Me.DataGridViewVertices.Location = New System.Drawing.Point(12, 42)
        Me.DataGridViewVertices.MultiSelect = False
        Me.DataGridViewVertices.Name = "DataGridViewVertices"
        Me.DataGridViewVertices.RowHeadersVisible = False
        Me.DataGridViewVertices.RowHeadersWidth = 32
        Me.DataGridViewVertices.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridViewVertices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridViewVertices.ShowEditingIcon = False
        Me.DataGridViewVertices.Size = New System.Drawing.Size(519, 312)
        Me.DataGridViewVertices.TabIndex = 5
        '
        'ContextMenuStripGrid
        '
        Me.ContextMenuStripGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.PickToolStripSeparator, Me.PickToolStripMenuItem, Me.PicksToolStripMenuItem})
        Me.ContextMenuStripGrid.Name = "ContextMenuStrip1"
        Me.ContextMenuStripGrid.Size = New System.Drawing.Size(133, 98)
        '
        'InsertToolStripMenuItem
        '
        Me.InsertToolStripMenuItem.Name = "InsertToolStripMenuItem"
        Me.InsertToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.InsertToolStripMenuItem.Text = "Insert"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'PickToolStripSeparator
        '
        Me.PickToolStripSeparator.Name = "PickToolStripSeparator"
        Me.PickToolStripSeparator.Size = New System.Drawing.Size(129, 6)
        '
        'PickToolStripMenuItem
        '
        Me.PickToolStripMenuItem.Name = "PickToolStripMenuItem"
        Me.PickToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.PickToolStripMenuItem.Text = "Pick Point"
        '
        'PicksToolStripMenuItem
        '
        Me.PicksToolStripMenuItem.Name = "PicksToolStripMenuItem"
        Me.PicksToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.PicksToolStripMenuItem.Text = "Pick Points"
        '
        'ButtonInsert
        '
        Me.ButtonInsert.Location = New System.Drawing.Point(42, 12)
        Me.ButtonInsert.Name = "ButtonInsert"
        Me.ButtonInsert.Size = New System.Drawing.Size(55, 25)
        Me.ButtonInsert.TabIndex = 1
        Me.ButtonInsert.Text = "Insert"
        Me.ToolTip.SetToolTip(Me.ButtonInsert, "insert new vertex")
        Me.ButtonInsert.UseVisualStyleBackColor = True
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Location = New System.Drawing.Point(103, 12)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(55, 25)
        Me.ButtonDelete.TabIndex = 2
        Me.ButtonDelete.Text = "Delete"
        Me.ToolTip.SetToolTip(Me.ButtonDelete, "delete current vertex")
        Me.ButtonDelete.UseVisualStyleBackColor = True
        '
        'LabelCurrentSurface
        '
        Me.LabelCurrentSurface.AutoSize = True
        Me.LabelCurrentSurface.Location = New System.Drawing.Point(226, 24)
        Me.LabelCurrentSurface.Name = "LabelCurrentSurface"
        Me.LabelCurrentSurface.Size = New System.Drawing.Size(47, 13)
        Me.LabelCurrentSurface.TabIndex = 9
        Me.LabelCurrentSurface.Text = "Surface:"
        '
        'StatusStripTabularEditor
        '
        Me.StatusStripTabularEditor.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelCount})
        Me.StatusStripTabularEditor.Location = New System.Drawing.Point(0, 364)
        Me.StatusStripTabularEditor.Name = "StatusStripTabularEditor"
        Me.StatusStripTabularEditor.Size = New System.Drawing.Size(542, 22)
        Me.StatusStripTabularEditor.TabIndex = 7
        Me.StatusStripTabularEditor.Text = "StatusStrip1"
        '
        'ToolStripStatusLabelCount
        '
        Me.ToolStripStatusLabelCount.Name = "ToolStripStatusLabelCount"
        Me.ToolStripStatusLabelCount.Size = New System.Drawing.Size(114, 17)
        Me.ToolStripStatusLabelCount.Text = "ToolStripStatusLabel"
        '
        'LabelCurrentStation
        '
        Me.LabelCurrentStation.AutoSize = True
        Me.LabelCurrentStation.Location = New System.Drawing.Point(230, 9)
        Me.LabelCurrentStation.Name = "LabelCurrentStation"
        Me.LabelCurrentStation.Size = New System.Drawing.Size(43, 13)
        Me.LabelCurrentStation.TabIndex = 8
        Me.LabelCurrentStation.Text = "Station:"
        '
        'LabelCurrentStationValue
        '
        Me.LabelCurrentStationValue.AutoSize = True
        Me.LabelCurrentStationValue.Location = New System.Drawing.Point(279, 9)
        Me.LabelCurrentStationValue.Name = "LabelCurrentStationValue"
        Me.LabelCurrentStationValue.Size = New System.Drawing.Size(79, 13)
        Me.LabelCurrentStationValue.TabIndex = 10
        Me.LabelCurrentStationValue.Text = "_currentStation"
        '
        'LabelCurrentSurfaceValue
        '
        Me.LabelCurrentSurfaceValue.AutoSize = True
        Me.LabelCurrentSurfaceValue.Location = New System.Drawing.Point(279, 24)
        Me.LabelCurrentSurfaceValue.Name = "LabelCurrentSurfaceValue"
        Me.LabelCurrentSurfaceValue.Size = New System.Drawing.Size(83, 13)
        Me.LabelCurrentSurfaceValue.TabIndex = 11
        Me.LabelCurrentSurfaceValue.Text = "_currentSurface"
        '
        'ButtonPicks
        '
        Me.ButtonPicks.BackgroundImage = My.Resources.Resources.generic_pick_points
        Me.ButtonPicks.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonPicks.Location = New System.Drawing.Point(194, 12)
        Me.ButtonPicks.Name = "ButtonPicks"
        Me.ButtonPicks.Size = New System.Drawing.Size(24, 24)
        Me.ButtonPicks.TabIndex = 4
        Me.ToolTip.SetToolTip(Me.ButtonPicks, "(multiple) pick new location for current vertex")
        Me.ButtonPicks.UseVisualStyleBackColor = True
        '
        'ButtonPick
        '
        Me.ButtonPick.BackgroundImage = My.Resources.Resources.generic_pick_point
        Me.ButtonPick.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonPick.Location = New System.Drawing.Point(164, 12)
        Me.ButtonPick.Name = "ButtonPick"
        Me.ButtonPick.Size = New System.Drawing.Size(24, 24)
        Me.ButtonPick.TabIndex = 3
        Me.ToolTip.SetToolTip(Me.ButtonPick, "pick new location for current vertex")
        Me.ButtonPick.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(430, 321)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 25)
        Me.ButtonClose.TabIndex = 6
        Me.ButtonClose.Text = "&Close"
        Me.ToolTip.SetToolTip(Me.ButtonClose, "close dialog")
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'ButtonPickPoly
        '
        Me.ButtonPickPoly.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonPickPoly.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonPickPoly.Location = New System.Drawing.Point(12, 12)
        Me.ButtonPickPoly.Name = "ButtonPickPoly"
        Me.ButtonPickPoly.Size = New System.Drawing.Size(24, 24)
        Me.ButtonPickPoly.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.ButtonPickPoly, "pick new polyline for editing")
        Me.ButtonPickPoly.UseVisualStyleBackColor = True
        '
        'ControlEditInSection_TabularEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 386)
        Me.Controls.Add(Me.ButtonPickPoly)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonPicks)
        Me.Controls.Add(Me.ButtonPick)
        Me.Controls.Add(Me.LabelCurrentSurfaceValue)
        Me.Controls.Add(Me.DataGridViewVertices)
        Me.Controls.Add(Me.StatusStripTabularEditor)
        Me.Controls.Add(Me.LabelCurrentSurface)
        Me.Controls.Add(Me.LabelCurrentStationValue)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.ButtonInsert)
        Me.Controls.Add(Me.LabelCurrentStation)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(558, 423)
        Me.Name = "ControlEditInSection_TabularEditor"
        Me.ShowIcon = False
        Me.Text = "Tabular Editor"
        CType(Me.DataGridViewVertices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripGrid.ResumeLayout(False)
        Me.StatusStripTabularEditor.ResumeLayout(False)
        Me.StatusStripTabularEditor.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridViewVertices As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonInsert As System.Windows.Forms.Button
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStripGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents InsertToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelCurrentSurface As System.Windows.Forms.Label
    Friend WithEvents StatusStripTabularEditor As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabelCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LabelCurrentStation As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentStationValue As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentSurfaceValue As System.Windows.Forms.Label
    Friend WithEvents PickToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PickToolStripSeparator As ToolStripSeparator
    Friend WithEvents PicksToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ButtonPicks As Button
    Friend WithEvents ButtonPick As Button
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ButtonPickPoly As Button
End Class
