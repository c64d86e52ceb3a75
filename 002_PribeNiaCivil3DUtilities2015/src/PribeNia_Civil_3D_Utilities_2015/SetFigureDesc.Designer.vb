Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetFigureDesc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SetFigureDesc))
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.rbDrawingAll = New System.Windows.Forms.RadioButton()
        Me.rbSelect = New System.Windows.Forms.RadioButton()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.btnWriteDescription = New System.Windows.Forms.Button()
        Me.cbCode = New System.Windows.Forms.CheckBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSelect = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.Location = New System.Drawing.Point(353, 84)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(100, 24)
        Me.btnHelp.TabIndex = 14
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(353, 114)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 24)
        Me.btnClose.TabIndex = 15
        Me.btnClose.Text = "Close"
        '
        'rbDrawingAll
        '
        Me.rbDrawingAll.AutoSize = True
        Me.rbDrawingAll.Location = New System.Drawing.Point(12, 28)
        Me.rbDrawingAll.Name = "rbDrawingAll"
        Me.rbDrawingAll.Size = New System.Drawing.Size(121, 17)
        Me.rbDrawingAll.TabIndex = 7
        Me.rbDrawingAll.Text = "All figures in drawing"
        Me.rbDrawingAll.UseVisualStyleBackColor = True
        '
        'rbSelect
        '
        Me.rbSelect.AutoSize = True
        Me.rbSelect.Location = New System.Drawing.Point(12, 51)
        Me.rbSelect.Name = "rbSelect"
        Me.rbSelect.Size = New System.Drawing.Size(101, 17)
        Me.rbSelect.TabIndex = 8
        Me.rbSelect.Text = "Selected figures"
        Me.rbSelect.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(139, 47)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(126, 25)
        Me.btnSelect.TabIndex = 9
        Me.btnSelect.Text = "Select >"
        '
        'btnWriteDescription
        '
        Me.btnWriteDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWriteDescription.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnWriteDescription.Location = New System.Drawing.Point(12, 114)
        Me.btnWriteDescription.Name = "btnWriteDescription"
        Me.btnWriteDescription.Size = New System.Drawing.Size(169, 24)
        Me.btnWriteDescription.TabIndex = 13
        Me.btnWriteDescription.Text = "Update Description(s)"
        '
        'cbCode
        '
        Me.cbCode.AutoSize = True
        Me.cbCode.Checked = True
        Me.cbCode.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCode.Enabled = False
        Me.cbCode.Location = New System.Drawing.Point(279, 30)
        Me.cbCode.Name = "cbCode"
        Me.cbCode.Size = New System.Drawing.Size(179, 17)
        Me.cbCode.TabIndex = 11
        Me.cbCode.Text = "Code extracted from figure name"
        Me.ttForm.SetToolTip(Me.cbCode, " e.g. extract EP from 1EP201 or 1EP201Z1)")
        Me.cbCode.UseVisualStyleBackColor = True
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(276, 9)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(133, 13)
        Me.lblSource.TabIndex = 10
        Me.lblSource.Text = "Source of new description:"
        '
        'lblSelect
        '
        Me.lblSelect.AutoSize = True
        Me.lblSelect.Location = New System.Drawing.Point(10, 9)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(121, 13)
        Me.lblSelect.TabIndex = 4
        Me.lblSelect.Text = "Figure selection options:"
        '
        'SetFigureDesc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(465, 150)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.lblSource)
        Me.Controls.Add(Me.cbCode)
        Me.Controls.Add(Me.btnWriteDescription)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.rbSelect)
        Me.Controls.Add(Me.rbDrawingAll)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SetFigureDesc"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Figure Descriptions"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHelp As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents rbDrawingAll As RadioButton
    Friend WithEvents rbSelect As RadioButton
    Friend WithEvents btnSelect As Button
    Friend WithEvents btnWriteDescription As Button
    Friend WithEvents ttForm As ToolTip
    Friend WithEvents cbCode As CheckBox
    Friend WithEvents lblSource As Label
    Friend WithEvents lblSelect As Label
End Class
End Namespace
