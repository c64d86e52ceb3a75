Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RotatePoints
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
        Me.gbMode = New System.Windows.Forms.GroupBox()
        Me.rbBatch = New System.Windows.Forms.RadioButton()
        Me.rbSingle = New System.Windows.Forms.RadioButton()
        Me.gbAlignment = New System.Windows.Forms.GroupBox()
        Me.cbMode = New System.Windows.Forms.ComboBox()
        Me.cbAuto = New System.Windows.Forms.CheckBox()
        Me.gbAdjust = New System.Windows.Forms.GroupBox()
        Me.cbAddIncr = New System.Windows.Forms.CheckBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnAlign = New System.Windows.Forms.Button()
        Me.gbInfo = New System.Windows.Forms.GroupBox()
        Me.lblAlignment = New System.Windows.Forms.LinkLabel()
        Me.lblPoint = New System.Windows.Forms.LinkLabel()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbMatch = New System.Windows.Forms.CheckBox()
        Me.gbLabel = New System.Windows.Forms.GroupBox()
        Me.txtAngle = New System.Windows.Forms.TextBox()
        Me.cbAddIncrLabel = New System.Windows.Forms.CheckBox()
        Me.cbManual = New System.Windows.Forms.CheckBox()
        Me.btnRotate = New System.Windows.Forms.Button()
        Me.gbMode.SuspendLayout()
        Me.gbAlignment.SuspendLayout()
        Me.gbAdjust.SuspendLayout()
        Me.gbInfo.SuspendLayout()
        Me.gbLabel.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMode
        '
        Me.gbMode.Controls.Add(Me.rbBatch)
        Me.gbMode.Controls.Add(Me.rbSingle)
        Me.gbMode.Location = New System.Drawing.Point(241, 12)
        Me.gbMode.Name = "gbMode"
        Me.gbMode.Size = New System.Drawing.Size(158, 69)
        Me.gbMode.TabIndex = 1
        Me.gbMode.TabStop = False
        Me.gbMode.Text = "Pick Mode"
        '
        'rbBatch
        '
        Me.rbBatch.AutoSize = True
        Me.rbBatch.Location = New System.Drawing.Point(12, 41)
        Me.rbBatch.Name = "rbBatch"
        Me.rbBatch.Size = New System.Drawing.Size(94, 17)
        Me.rbBatch.TabIndex = 1
        Me.rbBatch.TabStop = True
        Me.rbBatch.Text = "Multiple, batch"
        Me.rbBatch.UseVisualStyleBackColor = True
        '
        'rbSingle
        '
        Me.rbSingle.AutoSize = True
        Me.rbSingle.Location = New System.Drawing.Point(12, 19)
        Me.rbSingle.Name = "rbSingle"
        Me.rbSingle.Size = New System.Drawing.Size(109, 17)
        Me.rbSingle.TabIndex = 0
        Me.rbSingle.TabStop = True
        Me.rbSingle.Text = "Single, interactive"
        Me.rbSingle.UseVisualStyleBackColor = True
        '
        'gbAlignment
        '
        Me.gbAlignment.Controls.Add(Me.cbMode)
        Me.gbAlignment.Controls.Add(Me.cbAuto)
        Me.gbAlignment.Location = New System.Drawing.Point(12, 12)
        Me.gbAlignment.Name = "gbAlignment"
        Me.gbAlignment.Size = New System.Drawing.Size(223, 69)
        Me.gbAlignment.TabIndex = 0
        Me.gbAlignment.TabStop = False
        Me.gbAlignment.Text = "Marker Rotation"
        '
        'cbMode
        '
        Me.cbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMode.FormattingEnabled = True
        Me.cbMode.Items.AddRange(New Object() {"Align with alignment", "Align with previous point", "Align with next point", "Align with previous/next points"})
        Me.cbMode.Location = New System.Drawing.Point(9, 17)
        Me.cbMode.Name = "cbMode"
        Me.cbMode.Size = New System.Drawing.Size(206, 21)
        Me.cbMode.TabIndex = 2
        '
        'cbAuto
        '
        Me.cbAuto.AutoSize = True
        Me.cbAuto.Location = New System.Drawing.Point(9, 42)
        Me.cbAuto.Name = "cbAuto"
        Me.cbAuto.Size = New System.Drawing.Size(137, 17)
        Me.cbAuto.TabIndex = 1
        Me.cbAuto.Text = "Auto adjust end point(s)"
        Me.cbAuto.UseVisualStyleBackColor = True
        '
        'gbAdjust
        '
        Me.gbAdjust.Controls.Add(Me.cbAddIncr)
        Me.gbAdjust.Location = New System.Drawing.Point(405, 12)
        Me.gbAdjust.Name = "gbAdjust"
        Me.gbAdjust.Size = New System.Drawing.Size(138, 69)
        Me.gbAdjust.TabIndex = 2
        Me.gbAdjust.TabStop = False
        Me.gbAdjust.Text = "Marker Adjustment"
        '
        'cbAddIncr
        '
        Me.cbAddIncr.AutoSize = True
        Me.cbAddIncr.Location = New System.Drawing.Point(12, 19)
        Me.cbAddIncr.Name = "cbAddIncr"
        Me.cbAddIncr.Size = New System.Drawing.Size(58, 17)
        Me.cbAddIncr.TabIndex = 0
        Me.cbAddIncr.Tag = "Add 0°"
        Me.cbAddIncr.Text = "Add 0°"
        Me.cbAddIncr.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Enabled = False
        Me.btnStart.Location = New System.Drawing.Point(191, 87)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(173, 24)
        Me.btnStart.TabIndex = 4
        Me.btnStart.Text = "Start >"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnAlign
        '
        Me.btnAlign.Location = New System.Drawing.Point(12, 87)
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Size = New System.Drawing.Size(173, 24)
        Me.btnAlign.TabIndex = 3
        Me.btnAlign.Text = "Pick Alignment >"
        Me.btnAlign.UseVisualStyleBackColor = True
        '
        'gbInfo
        '
        Me.gbInfo.Controls.Add(Me.lblAlignment)
        Me.gbInfo.Controls.Add(Me.lblPoint)
        Me.gbInfo.Location = New System.Drawing.Point(12, 117)
        Me.gbInfo.Name = "gbInfo"
        Me.gbInfo.Size = New System.Drawing.Size(352, 69)
        Me.gbInfo.TabIndex = 6
        Me.gbInfo.TabStop = False
        Me.gbInfo.Text = "Info"
        '
        'lblAlignment
        '
        Me.lblAlignment.AutoSize = True
        Me.lblAlignment.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAlignment.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.lblAlignment.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.lblAlignment.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblAlignment.Location = New System.Drawing.Point(12, 19)
        Me.lblAlignment.Name = "lblAlignment"
        Me.lblAlignment.Size = New System.Drawing.Size(56, 13)
        Me.lblAlignment.TabIndex = 0
        Me.lblAlignment.Text = "Alignment:"
        '
        'lblPoint
        '
        Me.lblPoint.AutoSize = True
        Me.lblPoint.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPoint.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.lblPoint.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.lblPoint.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPoint.Location = New System.Drawing.Point(12, 42)
        Me.lblPoint.Name = "lblPoint"
        Me.lblPoint.Size = New System.Drawing.Size(104, 13)
        Me.lblPoint.TabIndex = 1
        Me.lblPoint.Tag = "Selected/Last Point:"
        Me.lblPoint.Text = "Selected/Last Point:"
        '
        'cbMatch
        '
        Me.cbMatch.AutoSize = True
        Me.cbMatch.Location = New System.Drawing.Point(12, 19)
        Me.cbMatch.Name = "cbMatch"
        Me.cbMatch.Size = New System.Drawing.Size(91, 17)
        Me.cbMatch.TabIndex = 0
        Me.cbMatch.Tag = ""
        Me.cbMatch.Text = "Match marker"
        Me.ttMain.SetToolTip(Me.cbMatch, " rotate label to match marker")
        Me.cbMatch.UseVisualStyleBackColor = True
        '
        'gbLabel
        '
        Me.gbLabel.Controls.Add(Me.txtAngle)
        Me.gbLabel.Controls.Add(Me.cbAddIncrLabel)
        Me.gbLabel.Controls.Add(Me.cbMatch)
        Me.gbLabel.Controls.Add(Me.cbManual)
        Me.gbLabel.Location = New System.Drawing.Point(370, 117)
        Me.gbLabel.Name = "gbLabel"
        Me.gbLabel.Size = New System.Drawing.Size(173, 69)
        Me.gbLabel.TabIndex = 7
        Me.gbLabel.TabStop = False
        Me.gbLabel.Text = "Label Adjustment"
        '
        'txtAngle
        '
        Me.txtAngle.Location = New System.Drawing.Point(77, 40)
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.ShortcutsEnabled = False
        Me.txtAngle.Size = New System.Drawing.Size(79, 20)
        Me.txtAngle.TabIndex = 3
        Me.txtAngle.Text = "90.000"
        '
        'cbAddIncrLabel
        '
        Me.cbAddIncrLabel.AutoSize = True
        Me.cbAddIncrLabel.Location = New System.Drawing.Point(106, 19)
        Me.cbAddIncrLabel.Name = "cbAddIncrLabel"
        Me.cbAddIncrLabel.Size = New System.Drawing.Size(58, 17)
        Me.cbAddIncrLabel.TabIndex = 1
        Me.cbAddIncrLabel.Tag = "Add 0°"
        Me.cbAddIncrLabel.Text = "Add 0°"
        Me.cbAddIncrLabel.UseVisualStyleBackColor = True
        '
        'cbManual
        '
        Me.cbManual.AutoSize = True
        Me.cbManual.Location = New System.Drawing.Point(12, 42)
        Me.cbManual.Name = "cbManual"
        Me.cbManual.Size = New System.Drawing.Size(42, 17)
        Me.cbManual.TabIndex = 2
        Me.cbManual.Text = "Set"
        Me.ttMain.SetToolTip(Me.cbManual, " set specific angle for label")
        Me.cbManual.UseVisualStyleBackColor = True
        '
        'btnRotate
        '
        Me.btnRotate.Enabled = False
        Me.btnRotate.Location = New System.Drawing.Point(370, 87)
        Me.btnRotate.Name = "btnRotate"
        Me.btnRotate.Size = New System.Drawing.Size(173, 24)
        Me.btnRotate.TabIndex = 5
        Me.btnRotate.Text = "Rotate Selected"
        Me.btnRotate.UseVisualStyleBackColor = True
        '
        'RotatePoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 196)
        Me.Controls.Add(Me.btnRotate)
        Me.Controls.Add(Me.gbLabel)
        Me.Controls.Add(Me.gbAlignment)
        Me.Controls.Add(Me.gbInfo)
        Me.Controls.Add(Me.btnAlign)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.gbAdjust)
        Me.Controls.Add(Me.gbMode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RotatePoints"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rotate Points"
        Me.gbMode.ResumeLayout(False)
        Me.gbMode.PerformLayout()
        Me.gbAlignment.ResumeLayout(False)
        Me.gbAlignment.PerformLayout()
        Me.gbAdjust.ResumeLayout(False)
        Me.gbAdjust.PerformLayout()
        Me.gbInfo.ResumeLayout(False)
        Me.gbInfo.PerformLayout()
        Me.gbLabel.ResumeLayout(False)
        Me.gbLabel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMode As System.Windows.Forms.GroupBox
    Friend WithEvents rbBatch As System.Windows.Forms.RadioButton
    Friend WithEvents rbSingle As System.Windows.Forms.RadioButton
    Friend WithEvents gbAlignment As System.Windows.Forms.GroupBox
    Friend WithEvents gbAdjust As System.Windows.Forms.GroupBox
    Friend WithEvents cbAddIncr As System.Windows.Forms.CheckBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnAlign As System.Windows.Forms.Button
    Friend WithEvents gbInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblAlignment As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPoint As System.Windows.Forms.LinkLabel
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents gbLabel As System.Windows.Forms.GroupBox
    Friend WithEvents cbAddIncrLabel As System.Windows.Forms.CheckBox
    Friend WithEvents cbMatch As System.Windows.Forms.CheckBox
    Friend WithEvents cbManual As System.Windows.Forms.CheckBox
    Friend WithEvents txtAngle As System.Windows.Forms.TextBox
    Friend WithEvents cbAuto As System.Windows.Forms.CheckBox
    Friend WithEvents btnRotate As System.Windows.Forms.Button
    Friend WithEvents cbMode As System.Windows.Forms.ComboBox
End Class
End Namespace
