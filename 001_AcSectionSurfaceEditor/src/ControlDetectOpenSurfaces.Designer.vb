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
        Me.ButtonSourceSurface = New System.Windows.Forms.Button
        Me.LabelSourceSurface = New System.Windows.Forms.Label
        Me.ComboBoxSourceSurface = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'LabelSurfaceNames
        '
        Me.LabelSurfaceNames.AutoSize = True
        Me.LabelSurfaceNames.Location = New System.Drawing.Point(6, 74)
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
        Me.TreeViewSurfaceNames.Location = New System.Drawing.Point(8, 95)
        Me.TreeViewSurfaceNames.Name = "TreeViewSurfaceNames"
        Me.TreeViewSurfaceNames.Size = New System.Drawing.Size(447, 385)
        Me.TreeViewSurfaceNames.TabIndex = 5
        '
        'ButtonDetect
        '
        Me.ButtonDetect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonDetect.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ButtonDetect.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonDetect.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonDetect.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDetect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonDetect.Location = New System.Drawing.Point(178, 36)
        Me.ButtonDetect.Name = "ButtonDetect"
        Me.ButtonDetect.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonDetect.Size = New System.Drawing.Size(250, 24)
        Me.ButtonDetect.TabIndex = 3
        Me.ButtonDetect.Text = "&Detect Open Surfaces"
        Me.ButtonDetect.UseVisualStyleBackColor = False
        '
        'ButtonSourceSurface
        '
        Me.ButtonSourceSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSourceSurface.AutoSize = True
        Me.ButtonSourceSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonSourceSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonSourceSurface.Location = New System.Drawing.Point(434, 8)
        Me.ButtonSourceSurface.Name = "ButtonSourceSurface"
        Me.ButtonSourceSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonSourceSurface.TabIndex = 2
        Me.ButtonSourceSurface.UseVisualStyleBackColor = True
        '
        'LabelSourceSurface
        '
        Me.LabelSourceSurface.AutoSize = True
        Me.LabelSourceSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSourceSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSourceSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSourceSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSourceSurface.Location = New System.Drawing.Point(6, 12)
        Me.LabelSourceSurface.Name = "LabelSourceSurface"
        Me.LabelSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSourceSurface.Size = New System.Drawing.Size(124, 14)
        Me.LabelSourceSurface.TabIndex = 0
        Me.LabelSourceSurface.Text = "Original ground surface:"
        Me.LabelSourceSurface.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxSourceSurface
        '
        Me.ComboBoxSourceSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ComboBoxSourceSurface.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxSourceSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxSourceSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSourceSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxSourceSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxSourceSurface.Location = New System.Drawing.Point(178, 8)
        Me.ComboBoxSourceSurface.Name = "ComboBoxSourceSurface"
        Me.ComboBoxSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxSourceSurface.Size = New System.Drawing.Size(250, 22)
        Me.ComboBoxSourceSurface.TabIndex = 1
        '
        'ControlDetectOpenSurfaces
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.ButtonSourceSurface)
        Me.Controls.Add(Me.LabelSourceSurface)
        Me.Controls.Add(Me.ComboBoxSourceSurface)
        Me.Controls.Add(Me.TreeViewSurfaceNames)
        Me.Controls.Add(Me.ButtonDetect)
        Me.Controls.Add(Me.LabelSurfaceNames)
        Me.Name = "ControlDetectOpenSurfaces"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelSurfaceNames As System.Windows.Forms.Label
    Public WithEvents ButtonDetect As System.Windows.Forms.Button
    Public WithEvents TreeViewSurfaceNames As System.Windows.Forms.TreeView
    Friend WithEvents ButtonSourceSurface As System.Windows.Forms.Button
    Public WithEvents LabelSourceSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxSourceSurface As System.Windows.Forms.ComboBox
End Class
