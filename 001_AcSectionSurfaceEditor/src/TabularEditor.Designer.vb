<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TabularEditor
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
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.insertButton = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.surfaceComboBox = New System.Windows.Forms.ComboBox()
        Me.LabelCurrentSurface = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.totalCountToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.ComboBoxStations = New System.Windows.Forms.ComboBox()
        Me.LabelCurrentStation = New System.Windows.Forms.Label()
        Me.LabelCurrentStationValue = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelCurrentSurfaceValue = New System.Windows.Forms.Label()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToOrderColumns = True
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DataGridView1.GridColor = System.Drawing.SystemColors.Control
        Me.DataGridView1.Location = New System.Drawing.Point(12, 41)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 32
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.ShowEditingIcon = False
        Me.DataGridView1.Size = New System.Drawing.Size(518, 311)
        Me.DataGridView1.TabIndex = 9
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertToolStripMenuItem, Me.DeleteToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(108, 48)
        '
        'InsertToolStripMenuItem
        '
        Me.InsertToolStripMenuItem.Name = "InsertToolStripMenuItem"
        Me.InsertToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.InsertToolStripMenuItem.Text = "Insert"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'insertButton
        '
        Me.insertButton.Location = New System.Drawing.Point(12, 12)
        Me.insertButton.Name = "insertButton"
        Me.insertButton.Size = New System.Drawing.Size(75, 23)
        Me.insertButton.TabIndex = 7
        Me.insertButton.Text = "Insert"
        Me.insertButton.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(93, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Delete"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'surfaceComboBox
        '
        Me.surfaceComboBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.surfaceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.surfaceComboBox.FormattingEnabled = True
        Me.surfaceComboBox.Location = New System.Drawing.Point(123, 70)
        Me.surfaceComboBox.Name = "surfaceComboBox"
        Me.surfaceComboBox.Size = New System.Drawing.Size(239, 21)
        Me.surfaceComboBox.TabIndex = 6
        Me.surfaceComboBox.Visible = False
        '
        'LabelCurrentSurface
        '
        Me.LabelCurrentSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCurrentSurface.AutoSize = True
        Me.LabelCurrentSurface.Location = New System.Drawing.Point(214, 24)
        Me.LabelCurrentSurface.Name = "LabelCurrentSurface"
        Me.LabelCurrentSurface.Size = New System.Drawing.Size(84, 13)
        Me.LabelCurrentSurface.TabIndex = 5
        Me.LabelCurrentSurface.Text = "Source Surface:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.totalCountToolStripStatusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 363)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(542, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'totalCountToolStripStatusLabel
        '
        Me.totalCountToolStripStatusLabel.Name = "totalCountToolStripStatusLabel"
        Me.totalCountToolStripStatusLabel.Size = New System.Drawing.Size(121, 17)
        Me.totalCountToolStripStatusLabel.Text = "ToolStripStatusLabel1"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(330, 42)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(32, 23)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = ">"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(123, 42)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(32, 23)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "<"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'ComboBoxStations
        '
        Me.ComboBoxStations.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxStations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStations.FormattingEnabled = True
        Me.ComboBoxStations.Location = New System.Drawing.Point(161, 43)
        Me.ComboBoxStations.Name = "ComboBoxStations"
        Me.ComboBoxStations.Size = New System.Drawing.Size(163, 21)
        Me.ComboBoxStations.TabIndex = 3
        Me.ComboBoxStations.Visible = False
        '
        'LabelCurrentStation
        '
        Me.LabelCurrentStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCurrentStation.AutoSize = True
        Me.LabelCurrentStation.Location = New System.Drawing.Point(218, 9)
        Me.LabelCurrentStation.Name = "LabelCurrentStation"
        Me.LabelCurrentStation.Size = New System.Drawing.Size(80, 13)
        Me.LabelCurrentStation.TabIndex = 0
        Me.LabelCurrentStation.Text = "Current Station:"
        '
        'LabelCurrentStationValue
        '
        Me.LabelCurrentStationValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCurrentStationValue.AutoSize = True
        Me.LabelCurrentStationValue.Location = New System.Drawing.Point(304, 9)
        Me.LabelCurrentStationValue.Name = "LabelCurrentStationValue"
        Me.LabelCurrentStationValue.Size = New System.Drawing.Size(92, 13)
        Me.LabelCurrentStationValue.TabIndex = 1
        Me.LabelCurrentStationValue.Text = "_currentAlignment"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.surfaceComboBox)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.ComboBoxStations)
        Me.Panel1.Location = New System.Drawing.Point(477, 137)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(420, 178)
        Me.Panel1.TabIndex = 10
        Me.Panel1.Visible = False
        '
        'LabelCurrentSurfaceValue
        '
        Me.LabelCurrentSurfaceValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelCurrentSurfaceValue.AutoSize = True
        Me.LabelCurrentSurfaceValue.Location = New System.Drawing.Point(304, 24)
        Me.LabelCurrentSurfaceValue.Name = "LabelCurrentSurfaceValue"
        Me.LabelCurrentSurfaceValue.Size = New System.Drawing.Size(92, 13)
        Me.LabelCurrentSurfaceValue.TabIndex = 11
        Me.LabelCurrentSurfaceValue.Text = "_currentAlignment"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Column1WASHERE"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'TabularEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 385)
        Me.Controls.Add(Me.LabelCurrentSurfaceValue)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.LabelCurrentSurface)
        Me.Controls.Add(Me.LabelCurrentStationValue)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.insertButton)
        Me.Controls.Add(Me.LabelCurrentStation)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(558, 423)
        Me.Name = "TabularEditor"
        Me.ShowIcon = False
        Me.Text = "Tabular Editor"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents insertButton As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents InsertToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents surfaceComboBox As ComboBox
    Friend WithEvents LabelCurrentSurface As Label
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents totalCountToolStripStatusLabel As ToolStripStatusLabel
    Friend WithEvents Button1 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents ComboBoxStations As ComboBox
    Friend WithEvents LabelCurrentStation As Label
    Friend WithEvents LabelCurrentStationValue As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LabelCurrentSurfaceValue As Label
End Class
