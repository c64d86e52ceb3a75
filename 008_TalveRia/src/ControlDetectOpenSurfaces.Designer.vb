<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlDetectOpenSurfaces
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.LabelSurfaceNames = New System.Windows.Forms.Label
        Me.TreeViewSurfaceNames = New System.Windows.Forms.TreeView
        Me.ButtonDetect = New System.Windows.Forms.Button
        Me.PictureBoxDummy = New System.Windows.Forms.PictureBox
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelSurfaceNames
        '
        Me.LabelSurfaceNames.AutoSize = True
        Me.LabelSurfaceNames.Location = New System.Drawing.Point(10, 45)
        Me.LabelSurfaceNames.Name = "LabelSurfaceNames"
        Me.LabelSurfaceNames.Size = New System.Drawing.Size(237, 13)
        Me.LabelSurfaceNames.TabIndex = 4
        Me.LabelSurfaceNames.Text = "Open surfaces detected at the following stations:"
        '
        'TreeViewSurfaceNames
        '
        Me.TreeViewSurfaceNames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TreeViewSurfaceNames.Location = New System.Drawing.Point(9, 66)
        Me.TreeViewSurfaceNames.Name = "TreeViewSurfaceNames"
        Me.TreeViewSurfaceNames.Size = New System.Drawing.Size(441, 424)
        Me.TreeViewSurfaceNames.TabIndex = 5
        '
        'ButtonDetect
        '
        Me.ButtonDetect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDetect.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ButtonDetect.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonDetect.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonDetect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonDetect.Location = New System.Drawing.Point(9, 11)
        Me.ButtonDetect.Name = "ButtonDetect"
        Me.ButtonDetect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonDetect.Size = New System.Drawing.Size(441, 26)
        Me.ButtonDetect.TabIndex = 3
        Me.ButtonDetect.Text = "&Detect Open Surfaces"
        Me.ButtonDetect.UseVisualStyleBackColor = False
        '
        'PictureBoxDummy
        '
        Me.PictureBoxDummy.Location = New System.Drawing.Point(359, 43)
        Me.PictureBoxDummy.Name = "PictureBoxDummy"
        Me.PictureBoxDummy.Size = New System.Drawing.Size(62, 17)
        Me.PictureBoxDummy.TabIndex = 6
        Me.PictureBoxDummy.TabStop = False
        '
        'ControlDetectOpenSurfaces
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.PictureBoxDummy)
        Me.Controls.Add(Me.TreeViewSurfaceNames)
        Me.Controls.Add(Me.ButtonDetect)
        Me.Controls.Add(Me.LabelSurfaceNames)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ControlDetectOpenSurfaces"
        Me.Size = New System.Drawing.Size(460, 500)
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelSurfaceNames As System.Windows.Forms.Label
    Public WithEvents ButtonDetect As System.Windows.Forms.Button
    Public WithEvents TreeViewSurfaceNames As System.Windows.Forms.TreeView
    Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox

End Class
