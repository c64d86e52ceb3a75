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
        Me.components = New System.ComponentModel.Container()
        Me.m_lblTask = New System.Windows.Forms.Label()
        Me.m_btnCancel = New System.Windows.Forms.Button()
        Me.m_btnReverse = New System.Windows.Forms.Button()
        Me.m_btnPause = New System.Windows.Forms.Button()
        Me.m_btnForward = New System.Windows.Forms.Button()
        Me.m_txtDelay = New System.Windows.Forms.TextBox()
        Me.m_lblSeconds = New System.Windows.Forms.Label()
        Me.m_tb = New System.Windows.Forms.TrackBar()
        Me.m_btnSet = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.m_tb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_lblTask
        '
        Me.m_lblTask.AutoSize = True
        Me.m_lblTask.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_lblTask.Location = New System.Drawing.Point(12, 9)
        Me.m_lblTask.Name = "m_lblTask"
        Me.m_lblTask.Size = New System.Drawing.Size(38, 13)
        Me.m_lblTask.TabIndex = 5
        Me.m_lblTask.Text = "station"
        '
        'm_btnCancel
        '
        Me.m_btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_btnCancel.Location = New System.Drawing.Point(293, 60)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(89, 24)
        Me.m_btnCancel.TabIndex = 4
        Me.m_btnCancel.Text = "Exit"
        Me.ToolTip.SetToolTip(Me.m_btnCancel, "exit preview")
        Me.m_btnCancel.UseVisualStyleBackColor = True
        '
        'm_btnReverse
        '
        Me.m_btnReverse.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_btnReverse.Location = New System.Drawing.Point(12, 60)
        Me.m_btnReverse.Name = "m_btnReverse"
        Me.m_btnReverse.Size = New System.Drawing.Size(26, 24)
        Me.m_btnReverse.TabIndex = 7
        Me.m_btnReverse.Text = "<"
        Me.ToolTip.SetToolTip(Me.m_btnReverse, "go reverse")
        Me.m_btnReverse.UseVisualStyleBackColor = True
        '
        'm_btnPause
        '
        Me.m_btnPause.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_btnPause.Location = New System.Drawing.Point(44, 60)
        Me.m_btnPause.Name = "m_btnPause"
        Me.m_btnPause.Size = New System.Drawing.Size(26, 24)
        Me.m_btnPause.TabIndex = 8
        Me.m_btnPause.Text = "| |"
        Me.ToolTip.SetToolTip(Me.m_btnPause, "pause")
        Me.m_btnPause.UseVisualStyleBackColor = True
        '
        'm_btnForward
        '
        Me.m_btnForward.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_btnForward.Location = New System.Drawing.Point(76, 60)
        Me.m_btnForward.Name = "m_btnForward"
        Me.m_btnForward.Size = New System.Drawing.Size(26, 24)
        Me.m_btnForward.TabIndex = 0
        Me.m_btnForward.Text = ">"
        Me.ToolTip.SetToolTip(Me.m_btnForward, "go forward")
        Me.m_btnForward.UseVisualStyleBackColor = True
        '
        'm_txtDelay
        '
        Me.m_txtDelay.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_txtDelay.Location = New System.Drawing.Point(108, 63)
        Me.m_txtDelay.Name = "m_txtDelay"
        Me.m_txtDelay.ShortcutsEnabled = False
        Me.m_txtDelay.Size = New System.Drawing.Size(52, 20)
        Me.m_txtDelay.TabIndex = 1
        Me.m_txtDelay.Text = "1.0"
        Me.m_txtDelay.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip.SetToolTip(Me.m_txtDelay, "delay between 0.1 and 10.0 seconds")
        '
        'm_lblSeconds
        '
        Me.m_lblSeconds.AutoSize = True
        Me.m_lblSeconds.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_lblSeconds.Location = New System.Drawing.Point(166, 66)
        Me.m_lblSeconds.Name = "m_lblSeconds"
        Me.m_lblSeconds.Size = New System.Drawing.Size(47, 13)
        Me.m_lblSeconds.TabIndex = 2
        Me.m_lblSeconds.Text = "seconds"
        '
        'm_tb
        '
        Me.m_tb.AutoSize = False
        Me.m_tb.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_tb.Location = New System.Drawing.Point(5, 28)
        Me.m_tb.Maximum = 100
        Me.m_tb.Minimum = 1
        Me.m_tb.Name = "m_tb"
        Me.m_tb.Size = New System.Drawing.Size(384, 23)
        Me.m_tb.TabIndex = 0
        Me.m_tb.TickStyle = System.Windows.Forms.TickStyle.None
        Me.ToolTip.SetToolTip(Me.m_tb, "drag to station")
        Me.m_tb.Value = 50
        '
        'm_btnSet
        '
        Me.m_btnSet.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_btnSet.Location = New System.Drawing.Point(219, 60)
        Me.m_btnSet.Name = "m_btnSet"
        Me.m_btnSet.Size = New System.Drawing.Size(40, 24)
        Me.m_btnSet.TabIndex = 3
        Me.m_btnSet.Text = "Set"
        Me.ToolTip.SetToolTip(Me.m_btnSet, "set delay value")
        Me.m_btnSet.UseVisualStyleBackColor = True
        '
        'ProgressDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 95)
        Me.ControlBox = False
        Me.Controls.Add(Me.m_btnSet)
        Me.Controls.Add(Me.m_lblSeconds)
        Me.Controls.Add(Me.m_txtDelay)
        Me.Controls.Add(Me.m_btnForward)
        Me.Controls.Add(Me.m_btnPause)
        Me.Controls.Add(Me.m_btnReverse)
        Me.Controls.Add(Me.m_btnCancel)
        Me.Controls.Add(Me.m_lblTask)
        Me.Controls.Add(Me.m_tb)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(410, 134)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(410, 134)
        Me.Name = "ProgressDlg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Preview Section Views"
        CType(Me.m_tb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents m_lblTask As System.Windows.Forms.Label
    Friend WithEvents m_btnCancel As System.Windows.Forms.Button
    Friend WithEvents m_btnReverse As System.Windows.Forms.Button
    Friend WithEvents m_btnPause As System.Windows.Forms.Button
    Friend WithEvents m_btnForward As System.Windows.Forms.Button
    Friend WithEvents m_txtDelay As System.Windows.Forms.TextBox
    Friend WithEvents m_lblSeconds As System.Windows.Forms.Label
    Friend WithEvents m_tb As System.Windows.Forms.TrackBar
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents m_btnSet As System.Windows.Forms.Button
    Friend WithEvents Timer As System.Windows.Forms.Timer
End Class
