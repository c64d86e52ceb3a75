<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressDlg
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
        Me.m_lblTask = New System.Windows.Forms.Label()
        Me.m_pb = New System.Windows.Forms.ProgressBar()
        Me.m_btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'm_lblTask
        '
        Me.m_lblTask.AutoSize = True
        Me.m_lblTask.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.m_lblTask.Location = New System.Drawing.Point(0, 0)
        Me.m_lblTask.Name = "m_lblTask"
        Me.m_lblTask.Size = New System.Drawing.Size(103, 13)
        Me.m_lblTask.TabIndex = 0
        Me.m_lblTask.Text = "Progress of task:"
        '
        'm_pb
        '
        Me.m_pb.Location = New System.Drawing.Point(0, 21)
        Me.m_pb.Name = "m_pb"
        Me.m_pb.Size = New System.Drawing.Size(394, 24)
        Me.m_pb.TabIndex = 1
        '
        'm_btnCancel
        '
        Me.m_btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_btnCancel.Location = New System.Drawing.Point(0, 44)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(394, 24)
        Me.m_btnCancel.TabIndex = 2
        Me.m_btnCancel.Text = "Stop"
        Me.m_btnCancel.UseVisualStyleBackColor = True
        '
        'ProgressDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(394, 68)
        Me.ControlBox = False
        Me.Controls.Add(Me.m_btnCancel)
        Me.Controls.Add(Me.m_pb)
        Me.Controls.Add(Me.m_lblTask)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProgressDlg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Progerss"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents m_lblTask As System.Windows.Forms.Label
    Friend WithEvents m_pb As System.Windows.Forms.ProgressBar
    Friend WithEvents m_btnCancel As System.Windows.Forms.Button
End Class
