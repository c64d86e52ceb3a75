Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Transform
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblSaved = New System.Windows.Forms.Label()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSaveFile = New System.Windows.Forms.Button()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(12, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(39, 13)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Label1"
        Me.ToolTip.SetToolTip(Me.lblInfo, " See accuracy info in help document ")
        '
        'lblSaved
        '
        Me.lblSaved.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSaved.AutoSize = True
        Me.lblSaved.Location = New System.Drawing.Point(387, 9)
        Me.lblSaved.Name = "lblSaved"
        Me.lblSaved.Size = New System.Drawing.Size(39, 13)
        Me.lblSaved.TabIndex = 1
        Me.lblSaved.Text = "Label1"
        Me.ToolTip.SetToolTip(Me.lblSaved, " See accuracy info in help document ")
        '
        'btnRestore
        '
        Me.btnRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore.Location = New System.Drawing.Point(449, 235)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(148, 24)
        Me.btnRestore.TabIndex = 5
        Me.btnRestore.Text = "Restore Settings"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(449, 205)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(148, 24)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Backup Settings"
        '
        'PictureBoxDummy
        '
        Me.PictureBoxDummy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxDummy.Location = New System.Drawing.Point(230, 234)
        Me.PictureBoxDummy.Name = "PictureBoxDummy"
        Me.PictureBoxDummy.Size = New System.Drawing.Size(72, 25)
        Me.PictureBoxDummy.TabIndex = 24
        Me.PictureBoxDummy.TabStop = False
        '
        'btnFile
        '
        Me.btnFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnFile.Image = My.Resources.Resources.OpenFile_16x
        Me.btnFile.Location = New System.Drawing.Point(60, 235)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(39, 24)
        Me.btnFile.TabIndex = 3
        Me.ToolTip.SetToolTip(Me.btnFile, " Load settings from file ")
        '
        'btnSaveFile
        '
        Me.btnSaveFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSaveFile.Image = My.Resources.Resources.Save_16x
        Me.btnSaveFile.Location = New System.Drawing.Point(15, 235)
        Me.btnSaveFile.Name = "btnSaveFile"
        Me.btnSaveFile.Size = New System.Drawing.Size(39, 24)
        Me.btnSaveFile.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.btnSaveFile, " Save settings to file ")
        '
        'Transform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(609, 271)
        Me.Controls.Add(Me.btnSaveFile)
        Me.Controls.Add(Me.PictureBoxDummy)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.lblSaved)
        Me.Controls.Add(Me.lblInfo)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(750, 450)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(625, 310)
        Me.Name = "Transform"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "GALDALIA Save Transformation Settings"
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblSaved As System.Windows.Forms.Label
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnSaveFile As System.Windows.Forms.Button
End Class
End Namespace
