Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class PointRotation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PointRotation))
        Me.cbDBList = New System.Windows.Forms.ComboBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblDBList = New System.Windows.Forms.Label()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.cmdSetSDB = New System.Windows.Forms.Button()
        Me.rbDatabaseAll = New System.Windows.Forms.RadioButton()
        Me.rbDrawingAll = New System.Windows.Forms.RadioButton()
        Me.rbSelect = New System.Windows.Forms.RadioButton()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.rbDwgDBAll = New System.Windows.Forms.RadioButton()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.cbMarker = New System.Windows.Forms.CheckBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbLabel = New System.Windows.Forms.CheckBox()
        Me.cbScale = New System.Windows.Forms.CheckBox()
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cbDBList
        '
        Me.cbDBList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDBList.FormattingEnabled = True
        Me.cbDBList.Location = New System.Drawing.Point(12, 25)
        Me.cbDBList.Name = "cbDBList"
        Me.cbDBList.Size = New System.Drawing.Size(169, 21)
        Me.cbDBList.Sorted = True
        Me.cbDBList.TabIndex = 1
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.Location = New System.Drawing.Point(414, 192)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(100, 24)
        Me.btnHelp.TabIndex = 16
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(414, 222)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 24)
        Me.btnClose.TabIndex = 17
        Me.btnClose.Text = "Close"
        '
        'lblDBList
        '
        Me.lblDBList.AutoSize = True
        Me.lblDBList.Location = New System.Drawing.Point(10, 9)
        Me.lblDBList.Name = "lblDBList"
        Me.lblDBList.Size = New System.Drawing.Size(122, 13)
        Me.lblDBList.TabIndex = 0
        Me.lblDBList.Text = "Select Survey Database"
        '
        'btnRefresh
        '
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.Location = New System.Drawing.Point(319, 23)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(38, 25)
        Me.btnRefresh.TabIndex = 3
        '
        'cmdSetSDB
        '
        Me.cmdSetSDB.Location = New System.Drawing.Point(187, 23)
        Me.cmdSetSDB.Name = "cmdSetSDB"
        Me.cmdSetSDB.Size = New System.Drawing.Size(126, 25)
        Me.cmdSetSDB.TabIndex = 2
        Me.cmdSetSDB.Text = "Open Database"
        '
        'rbDatabaseAll
        '
        Me.rbDatabaseAll.AutoSize = True
        Me.rbDatabaseAll.Location = New System.Drawing.Point(12, 85)
        Me.rbDatabaseAll.Name = "rbDatabaseAll"
        Me.rbDatabaseAll.Size = New System.Drawing.Size(125, 17)
        Me.rbDatabaseAll.TabIndex = 5
        Me.rbDatabaseAll.Text = "All points in database"
        Me.rbDatabaseAll.UseVisualStyleBackColor = True
        '
        'rbDrawingAll
        '
        Me.rbDrawingAll.AutoSize = True
        Me.rbDrawingAll.Location = New System.Drawing.Point(12, 125)
        Me.rbDrawingAll.Name = "rbDrawingAll"
        Me.rbDrawingAll.Size = New System.Drawing.Size(118, 17)
        Me.rbDrawingAll.TabIndex = 7
        Me.rbDrawingAll.Text = "All points in drawing"
        Me.rbDrawingAll.UseVisualStyleBackColor = True
        '
        'rbSelect
        '
        Me.rbSelect.AutoSize = True
        Me.rbSelect.Location = New System.Drawing.Point(12, 145)
        Me.rbSelect.Name = "rbSelect"
        Me.rbSelect.Size = New System.Drawing.Size(98, 17)
        Me.rbSelect.TabIndex = 8
        Me.rbSelect.Text = "Selected points"
        Me.rbSelect.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(187, 141)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(126, 25)
        Me.btnSelect.TabIndex = 9
        Me.btnSelect.Text = "Select >"
        '
        'rbDwgDBAll
        '
        Me.rbDwgDBAll.AutoSize = True
        Me.rbDwgDBAll.Location = New System.Drawing.Point(12, 105)
        Me.rbDwgDBAll.Name = "rbDwgDBAll"
        Me.rbDwgDBAll.Size = New System.Drawing.Size(186, 17)
        Me.rbDwgDBAll.TabIndex = 6
        Me.rbDwgDBAll.Text = "All points in database and drawing"
        Me.rbDwgDBAll.UseVisualStyleBackColor = True
        '
        'btnRestore
        '
        Me.btnRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnRestore.Location = New System.Drawing.Point(12, 222)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(215, 24)
        Me.btnRestore.TabIndex = 15
        Me.btnRestore.Text = "Restore Properties from Database"
        '
        'cbMarker
        '
        Me.cbMarker.AutoSize = True
        Me.cbMarker.Checked = True
        Me.cbMarker.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbMarker.Location = New System.Drawing.Point(414, 85)
        Me.cbMarker.Name = "cbMarker"
        Me.cbMarker.Size = New System.Drawing.Size(102, 17)
        Me.cbMarker.TabIndex = 11
        Me.cbMarker.Text = "Marker Rotation"
        Me.ttForm.SetToolTip(Me.cbMarker, " e.g. extract EP from 1EP201 or 1EP201Z1)")
        Me.cbMarker.UseVisualStyleBackColor = True
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(411, 65)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(77, 13)
        Me.lblSource.TabIndex = 10
        Me.lblSource.Text = "Save/Restore:"
        '
        'cbLabel
        '
        Me.cbLabel.AutoSize = True
        Me.cbLabel.Checked = True
        Me.cbLabel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbLabel.Location = New System.Drawing.Point(414, 105)
        Me.cbLabel.Name = "cbLabel"
        Me.cbLabel.Size = New System.Drawing.Size(95, 17)
        Me.cbLabel.TabIndex = 12
        Me.cbLabel.Text = "Label Rotation"
        Me.ttForm.SetToolTip(Me.cbLabel, " e.g. extract EP from 1EP201 or 1EP201Z1)")
        Me.cbLabel.UseVisualStyleBackColor = True
        '
        'cbScale
        '
        Me.cbScale.AutoSize = True
        Me.cbScale.Checked = True
        Me.cbScale.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbScale.Location = New System.Drawing.Point(414, 125)
        Me.cbScale.Name = "cbScale"
        Me.cbScale.Size = New System.Drawing.Size(80, 17)
        Me.cbScale.TabIndex = 13
        Me.cbScale.Text = "Point Scale"
        Me.ttForm.SetToolTip(Me.cbScale, " e.g. extract EP from 1EP201 or 1EP201Z1)")
        Me.cbScale.UseVisualStyleBackColor = True
        '
        'lblSelect
        '
        Me.lblSelect.AutoSize = True
        Me.lblSelect.Location = New System.Drawing.Point(10, 66)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(116, 13)
        Me.lblSelect.TabIndex = 4
        Me.lblSelect.Text = "Point selection options:"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSave.Location = New System.Drawing.Point(12, 192)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(215, 24)
        Me.btnSave.TabIndex = 14
        Me.btnSave.Text = "Save Properties to Database"
        '
        'PointRotation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 258)
        Me.Controls.Add(Me.cbScale)
        Me.Controls.Add(Me.cbLabel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.lblSource)
        Me.Controls.Add(Me.cbMarker)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.rbDwgDBAll)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.rbSelect)
        Me.Controls.Add(Me.rbDrawingAll)
        Me.Controls.Add(Me.rbDatabaseAll)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.cbDBList)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblDBList)
        Me.Controls.Add(Me.cmdSetSDB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PointRotation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Save Point Rotations"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbDBList As System.Windows.Forms.ComboBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblDBList As System.Windows.Forms.Label
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdSetSDB As System.Windows.Forms.Button
    Friend WithEvents rbDatabaseAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbDrawingAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelect As System.Windows.Forms.RadioButton
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents rbDwgDBAll As System.Windows.Forms.RadioButton
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents ttForm As System.Windows.Forms.ToolTip
    Friend WithEvents cbMarker As System.Windows.Forms.CheckBox
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents cbLabel As System.Windows.Forms.CheckBox
    Friend WithEvents cbScale As System.Windows.Forms.CheckBox
End Class
End Namespace
