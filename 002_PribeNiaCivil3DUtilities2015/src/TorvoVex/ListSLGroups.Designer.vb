Namespace TorvoVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListSLGroups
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ListSLGroups))
        Dim ListViewItem26 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"0", "100+00.000", "-30.000", "30.000"}, -1)
        Dim ListViewItem27 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem28 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem29 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem30 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem31 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem32 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem33 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem34 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem35 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim ListViewItem36 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Me.gbAlignment = New System.Windows.Forms.GroupBox()
        Me.cbGroups = New System.Windows.Forms.ComboBox()
        Me.cbAlign = New System.Windows.Forms.ComboBox()
        Me.btnAlign = New System.Windows.Forms.Button()
        Me.btnClipboard = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.gbSelect = New System.Windows.Forms.GroupBox()
        Me.lvStations = New System.Windows.Forms.ListView()
        Me.Stations = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbAlignment.SuspendLayout()
        Me.gbSelect.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbAlignment
        '
        Me.gbAlignment.Controls.Add(Me.cbGroups)
        Me.gbAlignment.Controls.Add(Me.cbAlign)
        Me.gbAlignment.Controls.Add(Me.btnAlign)
        Me.gbAlignment.Location = New System.Drawing.Point(12, 8)
        Me.gbAlignment.Name = "gbAlignment"
        Me.gbAlignment.Size = New System.Drawing.Size(200, 79)
        Me.gbAlignment.TabIndex = 0
        Me.gbAlignment.TabStop = False
        Me.gbAlignment.Text = "Alignments and Sample Line Groups"
        '
        'cbGroups
        '
        Me.cbGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbGroups.FormattingEnabled = True
        Me.cbGroups.Location = New System.Drawing.Point(10, 47)
        Me.cbGroups.Name = "cbGroups"
        Me.cbGroups.Size = New System.Drawing.Size(180, 21)
        Me.cbGroups.Sorted = True
        Me.cbGroups.TabIndex = 2
        '
        'cbAlign
        '
        Me.cbAlign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAlign.FormattingEnabled = True
        Me.cbAlign.Location = New System.Drawing.Point(49, 20)
        Me.cbAlign.Name = "cbAlign"
        Me.cbAlign.Size = New System.Drawing.Size(141, 21)
        Me.cbAlign.Sorted = True
        Me.cbAlign.TabIndex = 1
        '
        'btnAlign
        '
        Me.btnAlign.Image = My.Resources.Resources.GenericPickObject
        Me.btnAlign.Location = New System.Drawing.Point(10, 19)
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Size = New System.Drawing.Size(31, 23)
        Me.btnAlign.TabIndex = 0
        Me.btnAlign.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnAlign.UseVisualStyleBackColor = True
        '
        'btnClipboard
        '
        Me.btnClipboard.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClipboard.Location = New System.Drawing.Point(56, 92)
        Me.btnClipboard.Name = "btnClipboard"
        Me.btnClipboard.Size = New System.Drawing.Size(156, 25)
        Me.btnClipboard.TabIndex = 2
        Me.btnClipboard.Text = "Copy to Clipboard"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(513, 251)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(97, 25)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        '
        'btnRefresh
        '
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.Location = New System.Drawing.Point(12, 92)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(38, 25)
        Me.btnRefresh.TabIndex = 1
        '
        'gbSelect
        '
        Me.gbSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSelect.Controls.Add(Me.lvStations)
        Me.gbSelect.Location = New System.Drawing.Point(223, 8)
        Me.gbSelect.Name = "gbSelect"
        Me.gbSelect.Size = New System.Drawing.Size(387, 232)
        Me.gbSelect.TabIndex = 3
        Me.gbSelect.TabStop = False
        Me.gbSelect.Text = "Sample Line Group Stations"
        '
        'lvStations
        '
        Me.lvStations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvStations.BackColor = System.Drawing.Color.SkyBlue
        Me.lvStations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Stations, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvStations.FullRowSelect = True
        Me.lvStations.GridLines = True
        Me.lvStations.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem26, ListViewItem27, ListViewItem28, ListViewItem29, ListViewItem30, ListViewItem31, ListViewItem32, ListViewItem33, ListViewItem34, ListViewItem35, ListViewItem36})
        Me.lvStations.Location = New System.Drawing.Point(12, 21)
        Me.lvStations.MultiSelect = False
        Me.lvStations.Name = "lvStations"
        Me.lvStations.Size = New System.Drawing.Size(363, 199)
        Me.lvStations.TabIndex = 10
        Me.lvStations.UseCompatibleStateImageBehavior = False
        Me.lvStations.View = System.Windows.Forms.View.Details
        '
        'Stations
        '
        Me.Stations.Text = "Stations"
        Me.Stations.Width = 0
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Stations"
        Me.ColumnHeader1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader1.Width = 115
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Left Offset"
        Me.ColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader2.Width = 115
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Right Offset"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ColumnHeader3.Width = 112
        '
        'ListSLGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(622, 285)
        Me.Controls.Add(Me.gbSelect)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnClipboard)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gbAlignment)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(638, 518)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(638, 300)
        Me.Name = "ListSLGroups"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sample Line Group Stations"
        Me.gbAlignment.ResumeLayout(False)
        Me.gbSelect.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnAlign As Button
    Friend WithEvents gbAlignment As GroupBox
    Friend WithEvents btnClipboard As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents cbAlign As ComboBox
    Friend WithEvents btnRefresh As Button
    Friend WithEvents cbGroups As ComboBox
    Friend WithEvents gbSelect As GroupBox
    Friend WithEvents lvStations As ListView
    Friend WithEvents Stations As ColumnHeader
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
End Class
End Namespace
