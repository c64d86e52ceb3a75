Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CorridorEdit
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
        Me.cbCorridor = New System.Windows.Forms.ComboBox()
        Me.cbAssembly = New System.Windows.Forms.ComboBox()
        Me.cbSubassembly = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cbCorridor
        '
        Me.cbCorridor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCorridor.FormattingEnabled = True
        Me.cbCorridor.Location = New System.Drawing.Point(12, 25)
        Me.cbCorridor.Name = "cbCorridor"
        Me.cbCorridor.Size = New System.Drawing.Size(332, 21)
        Me.cbCorridor.TabIndex = 0
        '
        'cbAssembly
        '
        Me.cbAssembly.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAssembly.FormattingEnabled = True
        Me.cbAssembly.Location = New System.Drawing.Point(12, 68)
        Me.cbAssembly.Name = "cbAssembly"
        Me.cbAssembly.Size = New System.Drawing.Size(332, 21)
        Me.cbAssembly.TabIndex = 1
        '
        'cbSubassembly
        '
        Me.cbSubassembly.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSubassembly.FormattingEnabled = True
        Me.cbSubassembly.Location = New System.Drawing.Point(12, 111)
        Me.cbSubassembly.Name = "cbSubassembly"
        Me.cbSubassembly.Size = New System.Drawing.Size(175, 21)
        Me.cbSubassembly.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Corridor | Baseline:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Region | Assembly:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "SubAssemblies:"
        '
        'CorridorEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 228)
        Me.Controls.Add(Me.cbSubassembly)
        Me.Controls.Add(Me.cbAssembly)
        Me.Controls.Add(Me.cbCorridor)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CorridorEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BC Corridor Quick Edit Commands"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbCorridor As System.Windows.Forms.ComboBox
    Friend WithEvents cbAssembly As System.Windows.Forms.ComboBox
    Friend WithEvents cbSubassembly As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
End Namespace
