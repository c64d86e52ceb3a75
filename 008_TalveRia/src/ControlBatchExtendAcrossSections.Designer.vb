<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlBatchExtendAcrossSections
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
       Me.CheckBoxEditLeft = New System.Windows.Forms.CheckBox()
       Me.CheckBoxEditRight = New System.Windows.Forms.CheckBox()
       Me.GroupBoxLeftExtendOption = New System.Windows.Forms.GroupBox()
       Me.NumericUpDownLeftRatioSlope = New System.Windows.Forms.NumericUpDown()
       Me.NumericUpDownLeftPercentSlope = New System.Windows.Forms.NumericUpDown()
       Me.LabelLeftRatioSlope = New System.Windows.Forms.Label()
       Me.RadioButtonLeftRatioSlope = New System.Windows.Forms.RadioButton()
       Me.RadioButtonLeftPercentSlope = New System.Windows.Forms.RadioButton()
       Me.RadioButtonLeftSameSlope = New System.Windows.Forms.RadioButton()
       Me.RadioButtonLeftVertical = New System.Windows.Forms.RadioButton()
       Me.RadioButtonLeftHorizontal = New System.Windows.Forms.RadioButton()
       Me.GroupBoxRightExtendOption = New System.Windows.Forms.GroupBox()
       Me.NumericUpDownRightRatioSlope = New System.Windows.Forms.NumericUpDown()
       Me.NumericUpDownRightPercentSlope = New System.Windows.Forms.NumericUpDown()
       Me.LabelRightRatioSlope = New System.Windows.Forms.Label()
       Me.RadioButtonRightRatioSlope = New System.Windows.Forms.RadioButton()
       Me.RadioButtonRightPercentSlope = New System.Windows.Forms.RadioButton()
       Me.RadioButtonRightSameSlope = New System.Windows.Forms.RadioButton()
       Me.RadioButtonRightVertical = New System.Windows.Forms.RadioButton()
       Me.RadioButtonRightHorizontal = New System.Windows.Forms.RadioButton()
       Me.ButtonExtend = New System.Windows.Forms.Button()
       Me.GroupBoxExtend = New System.Windows.Forms.GroupBox()
       Me.ButtonTrim = New System.Windows.Forms.Button()
       Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
       Me.GroupBoxTrimOption = New System.Windows.Forms.GroupBox()
       Me.LabelMaxTrim = New System.Windows.Forms.Label()
       Me.NumericUpDownMaxTrim = New System.Windows.Forms.NumericUpDown()
       Me.ButtonRepair = New System.Windows.Forms.Button()
       Me.GroupBoxLeftExtendOption.SuspendLayout()
       CType(Me.NumericUpDownLeftRatioSlope, System.ComponentModel.ISupportInitialize).BeginInit()
       CType(Me.NumericUpDownLeftPercentSlope, System.ComponentModel.ISupportInitialize).BeginInit()
       Me.GroupBoxRightExtendOption.SuspendLayout()
       CType(Me.NumericUpDownRightRatioSlope, System.ComponentModel.ISupportInitialize).BeginInit()
       CType(Me.NumericUpDownRightPercentSlope, System.ComponentModel.ISupportInitialize).BeginInit()
       Me.GroupBoxExtend.SuspendLayout()
       CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
       Me.GroupBoxTrimOption.SuspendLayout()
       CType(Me.NumericUpDownMaxTrim, System.ComponentModel.ISupportInitialize).BeginInit()
       Me.SuspendLayout()
       '
       'CheckBoxEditLeft
       '
       Me.CheckBoxEditLeft.AutoSize = True
       Me.CheckBoxEditLeft.BackColor = System.Drawing.SystemColors.Control
       Me.CheckBoxEditLeft.Checked = True
       Me.CheckBoxEditLeft.CheckState = System.Windows.Forms.CheckState.Checked
       Me.CheckBoxEditLeft.Cursor = System.Windows.Forms.Cursors.Default
       Me.CheckBoxEditLeft.ForeColor = System.Drawing.SystemColors.ControlText
       Me.CheckBoxEditLeft.Location = New System.Drawing.Point(11, 25)
       Me.CheckBoxEditLeft.Name = "CheckBoxEditLeft"
       Me.CheckBoxEditLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
       Me.CheckBoxEditLeft.Size = New System.Drawing.Size(44, 17)
       Me.CheckBoxEditLeft.TabIndex = 0
       Me.CheckBoxEditLeft.Text = "Left"
       Me.CheckBoxEditLeft.UseVisualStyleBackColor = True
       '
       'CheckBoxEditRight
       '
       Me.CheckBoxEditRight.AutoSize = True
       Me.CheckBoxEditRight.BackColor = System.Drawing.SystemColors.Control
       Me.CheckBoxEditRight.Checked = True
       Me.CheckBoxEditRight.CheckState = System.Windows.Forms.CheckState.Checked
       Me.CheckBoxEditRight.Cursor = System.Windows.Forms.Cursors.Default
       Me.CheckBoxEditRight.ForeColor = System.Drawing.SystemColors.ControlText
       Me.CheckBoxEditRight.Location = New System.Drawing.Point(11, 53)
       Me.CheckBoxEditRight.Name = "CheckBoxEditRight"
       Me.CheckBoxEditRight.RightToLeft = System.Windows.Forms.RightToLeft.No
       Me.CheckBoxEditRight.Size = New System.Drawing.Size(51, 17)
       Me.CheckBoxEditRight.TabIndex = 1
       Me.CheckBoxEditRight.Text = "Right"
       Me.CheckBoxEditRight.UseVisualStyleBackColor = True
       '
       'GroupBoxLeftExtendOption
       '
       Me.GroupBoxLeftExtendOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.NumericUpDownLeftRatioSlope)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.NumericUpDownLeftPercentSlope)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.LabelLeftRatioSlope)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftRatioSlope)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftPercentSlope)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftSameSlope)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftVertical)
       Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftHorizontal)
       Me.GroupBoxLeftExtendOption.Location = New System.Drawing.Point(12, 100)
       Me.GroupBoxLeftExtendOption.Name = "GroupBoxLeftExtendOption"
       Me.GroupBoxLeftExtendOption.Size = New System.Drawing.Size(212, 145)
       Me.GroupBoxLeftExtendOption.TabIndex = 2
       Me.GroupBoxLeftExtendOption.TabStop = False
       Me.GroupBoxLeftExtendOption.Text = "Left extend options"
       '
       'NumericUpDownLeftRatioSlope
       '
       Me.NumericUpDownLeftRatioSlope.DecimalPlaces = 2
       Me.NumericUpDownLeftRatioSlope.Location = New System.Drawing.Point(146, 114)
       Me.NumericUpDownLeftRatioSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
       Me.NumericUpDownLeftRatioSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
       Me.NumericUpDownLeftRatioSlope.Name = "NumericUpDownLeftRatioSlope"
       Me.NumericUpDownLeftRatioSlope.Size = New System.Drawing.Size(54, 20)
       Me.NumericUpDownLeftRatioSlope.TabIndex = 7
       Me.NumericUpDownLeftRatioSlope.Value = New Decimal(New Integer() {1, 0, 0, 0})
       '
       'NumericUpDownLeftPercentSlope
       '
       Me.NumericUpDownLeftPercentSlope.DecimalPlaces = 2
       Me.NumericUpDownLeftPercentSlope.Increment = New Decimal(New Integer() {100, 0, 0, 0})
       Me.NumericUpDownLeftPercentSlope.Location = New System.Drawing.Point(125, 91)
       Me.NumericUpDownLeftPercentSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
       Me.NumericUpDownLeftPercentSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
       Me.NumericUpDownLeftPercentSlope.Name = "NumericUpDownLeftPercentSlope"
       Me.NumericUpDownLeftPercentSlope.Size = New System.Drawing.Size(75, 20)
       Me.NumericUpDownLeftPercentSlope.TabIndex = 5
       Me.NumericUpDownLeftPercentSlope.Value = New Decimal(New Integer() {100, 0, 0, 0})
       '
       'LabelLeftRatioSlope
       '
       Me.LabelLeftRatioSlope.AutoSize = True
       Me.LabelLeftRatioSlope.Location = New System.Drawing.Point(122, 116)
       Me.LabelLeftRatioSlope.Name = "LabelLeftRatioSlope"
       Me.LabelLeftRatioSlope.Size = New System.Drawing.Size(19, 13)
       Me.LabelLeftRatioSlope.TabIndex = 6
       Me.LabelLeftRatioSlope.Text = "1: "
       '
       'RadioButtonLeftRatioSlope
       '
       Me.RadioButtonLeftRatioSlope.AutoSize = True
       Me.RadioButtonLeftRatioSlope.Location = New System.Drawing.Point(11, 114)
       Me.RadioButtonLeftRatioSlope.Name = "RadioButtonLeftRatioSlope"
       Me.RadioButtonLeftRatioSlope.Size = New System.Drawing.Size(81, 17)
       Me.RadioButtonLeftRatioSlope.TabIndex = 4
       Me.RadioButtonLeftRatioSlope.Text = "Ratio slope:"
       Me.RadioButtonLeftRatioSlope.UseVisualStyleBackColor = True
       '
       'RadioButtonLeftPercentSlope
       '
       Me.RadioButtonLeftPercentSlope.AutoSize = True
       Me.RadioButtonLeftPercentSlope.Location = New System.Drawing.Point(11, 91)
       Me.RadioButtonLeftPercentSlope.Name = "RadioButtonLeftPercentSlope"
       Me.RadioButtonLeftPercentSlope.Size = New System.Drawing.Size(93, 17)
       Me.RadioButtonLeftPercentSlope.TabIndex = 3
       Me.RadioButtonLeftPercentSlope.Text = "Percent slope:"
       Me.RadioButtonLeftPercentSlope.UseVisualStyleBackColor = True
       '
       'RadioButtonLeftSameSlope
       '
       Me.RadioButtonLeftSameSlope.AutoSize = True
       Me.RadioButtonLeftSameSlope.Checked = True
       Me.RadioButtonLeftSameSlope.Location = New System.Drawing.Point(11, 68)
       Me.RadioButtonLeftSameSlope.Name = "RadioButtonLeftSameSlope"
       Me.RadioButtonLeftSameSlope.Size = New System.Drawing.Size(78, 17)
       Me.RadioButtonLeftSameSlope.TabIndex = 2
       Me.RadioButtonLeftSameSlope.TabStop = True
       Me.RadioButtonLeftSameSlope.Text = "Continuous"
       Me.RadioButtonLeftSameSlope.UseVisualStyleBackColor = True
       '
       'RadioButtonLeftVertical
       '
       Me.RadioButtonLeftVertical.AutoSize = True
       Me.RadioButtonLeftVertical.Location = New System.Drawing.Point(11, 45)
       Me.RadioButtonLeftVertical.Name = "RadioButtonLeftVertical"
       Me.RadioButtonLeftVertical.Size = New System.Drawing.Size(60, 17)
       Me.RadioButtonLeftVertical.TabIndex = 1
       Me.RadioButtonLeftVertical.Text = "Vertical"
       Me.RadioButtonLeftVertical.UseVisualStyleBackColor = True
       '
       'RadioButtonLeftHorizontal
       '
       Me.RadioButtonLeftHorizontal.AutoSize = True
       Me.RadioButtonLeftHorizontal.Location = New System.Drawing.Point(11, 22)
       Me.RadioButtonLeftHorizontal.Name = "RadioButtonLeftHorizontal"
       Me.RadioButtonLeftHorizontal.Size = New System.Drawing.Size(72, 17)
       Me.RadioButtonLeftHorizontal.TabIndex = 0
       Me.RadioButtonLeftHorizontal.Text = "Horizontal"
       Me.RadioButtonLeftHorizontal.UseVisualStyleBackColor = True
       '
       'GroupBoxRightExtendOption
       '
       Me.GroupBoxRightExtendOption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.NumericUpDownRightRatioSlope)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.NumericUpDownRightPercentSlope)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.LabelRightRatioSlope)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.RadioButtonRightRatioSlope)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.RadioButtonRightPercentSlope)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.RadioButtonRightSameSlope)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.RadioButtonRightVertical)
       Me.GroupBoxRightExtendOption.Controls.Add(Me.RadioButtonRightHorizontal)
       Me.GroupBoxRightExtendOption.Location = New System.Drawing.Point(237, 100)
       Me.GroupBoxRightExtendOption.Name = "GroupBoxRightExtendOption"
       Me.GroupBoxRightExtendOption.Size = New System.Drawing.Size(211, 145)
       Me.GroupBoxRightExtendOption.TabIndex = 3
       Me.GroupBoxRightExtendOption.TabStop = False
       Me.GroupBoxRightExtendOption.Text = "Right extend options"
       '
       'NumericUpDownRightRatioSlope
       '
       Me.NumericUpDownRightRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.NumericUpDownRightRatioSlope.DecimalPlaces = 2
       Me.NumericUpDownRightRatioSlope.Location = New System.Drawing.Point(146, 114)
       Me.NumericUpDownRightRatioSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
       Me.NumericUpDownRightRatioSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
       Me.NumericUpDownRightRatioSlope.Name = "NumericUpDownRightRatioSlope"
       Me.NumericUpDownRightRatioSlope.Size = New System.Drawing.Size(54, 20)
       Me.NumericUpDownRightRatioSlope.TabIndex = 7
       Me.NumericUpDownRightRatioSlope.Value = New Decimal(New Integer() {1, 0, 0, 0})
       '
       'NumericUpDownRightPercentSlope
       '
       Me.NumericUpDownRightPercentSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.NumericUpDownRightPercentSlope.DecimalPlaces = 2
       Me.NumericUpDownRightPercentSlope.Increment = New Decimal(New Integer() {100, 0, 0, 0})
       Me.NumericUpDownRightPercentSlope.Location = New System.Drawing.Point(125, 91)
       Me.NumericUpDownRightPercentSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
       Me.NumericUpDownRightPercentSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
       Me.NumericUpDownRightPercentSlope.Name = "NumericUpDownRightPercentSlope"
       Me.NumericUpDownRightPercentSlope.Size = New System.Drawing.Size(75, 20)
       Me.NumericUpDownRightPercentSlope.TabIndex = 5
       Me.NumericUpDownRightPercentSlope.Value = New Decimal(New Integer() {100, 0, 0, 0})
       '
       'LabelRightRatioSlope
       '
       Me.LabelRightRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.LabelRightRatioSlope.AutoSize = True
       Me.LabelRightRatioSlope.Location = New System.Drawing.Point(122, 116)
       Me.LabelRightRatioSlope.Name = "LabelRightRatioSlope"
       Me.LabelRightRatioSlope.Size = New System.Drawing.Size(19, 13)
       Me.LabelRightRatioSlope.TabIndex = 6
       Me.LabelRightRatioSlope.Text = "1: "
       '
       'RadioButtonRightRatioSlope
       '
       Me.RadioButtonRightRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.RadioButtonRightRatioSlope.AutoSize = True
       Me.RadioButtonRightRatioSlope.Location = New System.Drawing.Point(11, 114)
       Me.RadioButtonRightRatioSlope.Name = "RadioButtonRightRatioSlope"
       Me.RadioButtonRightRatioSlope.Size = New System.Drawing.Size(81, 17)
       Me.RadioButtonRightRatioSlope.TabIndex = 4
       Me.RadioButtonRightRatioSlope.Text = "Ratio slope:"
       Me.RadioButtonRightRatioSlope.UseVisualStyleBackColor = True
       '
       'RadioButtonRightPercentSlope
       '
       Me.RadioButtonRightPercentSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.RadioButtonRightPercentSlope.AutoSize = True
       Me.RadioButtonRightPercentSlope.Location = New System.Drawing.Point(11, 91)
       Me.RadioButtonRightPercentSlope.Name = "RadioButtonRightPercentSlope"
       Me.RadioButtonRightPercentSlope.Size = New System.Drawing.Size(93, 17)
       Me.RadioButtonRightPercentSlope.TabIndex = 3
       Me.RadioButtonRightPercentSlope.Text = "Percent slope:"
       Me.RadioButtonRightPercentSlope.UseVisualStyleBackColor = True
       '
       'RadioButtonRightSameSlope
       '
       Me.RadioButtonRightSameSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.RadioButtonRightSameSlope.AutoSize = True
       Me.RadioButtonRightSameSlope.Checked = True
       Me.RadioButtonRightSameSlope.Location = New System.Drawing.Point(11, 68)
       Me.RadioButtonRightSameSlope.Name = "RadioButtonRightSameSlope"
       Me.RadioButtonRightSameSlope.Size = New System.Drawing.Size(78, 17)
       Me.RadioButtonRightSameSlope.TabIndex = 2
       Me.RadioButtonRightSameSlope.TabStop = True
       Me.RadioButtonRightSameSlope.Text = "Continuous"
       Me.RadioButtonRightSameSlope.UseVisualStyleBackColor = True
       '
       'RadioButtonRightVertical
       '
       Me.RadioButtonRightVertical.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.RadioButtonRightVertical.AutoSize = True
       Me.RadioButtonRightVertical.Location = New System.Drawing.Point(11, 45)
       Me.RadioButtonRightVertical.Name = "RadioButtonRightVertical"
       Me.RadioButtonRightVertical.Size = New System.Drawing.Size(60, 17)
       Me.RadioButtonRightVertical.TabIndex = 1
       Me.RadioButtonRightVertical.Text = "Vertical"
       Me.RadioButtonRightVertical.UseVisualStyleBackColor = True
       '
       'RadioButtonRightHorizontal
       '
       Me.RadioButtonRightHorizontal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.RadioButtonRightHorizontal.AutoSize = True
       Me.RadioButtonRightHorizontal.Location = New System.Drawing.Point(11, 22)
       Me.RadioButtonRightHorizontal.Name = "RadioButtonRightHorizontal"
       Me.RadioButtonRightHorizontal.Size = New System.Drawing.Size(72, 17)
       Me.RadioButtonRightHorizontal.TabIndex = 0
       Me.RadioButtonRightHorizontal.Text = "Horizontal"
       Me.RadioButtonRightHorizontal.UseVisualStyleBackColor = True
       '
       'ButtonExtend
       '
       Me.ButtonExtend.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.ButtonExtend.AutoSize = True
       Me.ButtonExtend.Location = New System.Drawing.Point(352, 251)
       Me.ButtonExtend.Name = "ButtonExtend"
       Me.ButtonExtend.Size = New System.Drawing.Size(96, 26)
       Me.ButtonExtend.TabIndex = 6
       Me.ButtonExtend.Text = "&Extend"
       Me.ButtonExtend.UseVisualStyleBackColor = True
       '
       'GroupBoxExtend
       '
       Me.GroupBoxExtend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.GroupBoxExtend.Controls.Add(Me.CheckBoxEditLeft)
       Me.GroupBoxExtend.Controls.Add(Me.CheckBoxEditRight)
       Me.GroupBoxExtend.Location = New System.Drawing.Point(12, 5)
       Me.GroupBoxExtend.Name = "GroupBoxExtend"
       Me.GroupBoxExtend.Size = New System.Drawing.Size(212, 90)
       Me.GroupBoxExtend.TabIndex = 0
       Me.GroupBoxExtend.TabStop = False
       Me.GroupBoxExtend.Text = "Edge to trim or extend"
       '
       'ButtonTrim
       '
       Me.ButtonTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.ButtonTrim.AutoSize = True
       Me.ButtonTrim.Location = New System.Drawing.Point(250, 251)
       Me.ButtonTrim.Name = "ButtonTrim"
       Me.ButtonTrim.Size = New System.Drawing.Size(96, 26)
       Me.ButtonTrim.TabIndex = 5
       Me.ButtonTrim.Text = "&Trim"
       Me.ButtonTrim.UseVisualStyleBackColor = True
       '
       'PictureBoxDummy
       '
       Me.PictureBoxDummy.Location = New System.Drawing.Point(12, 302)
       Me.PictureBoxDummy.Name = "PictureBoxDummy"
       Me.PictureBoxDummy.Size = New System.Drawing.Size(72, 35)
       Me.PictureBoxDummy.TabIndex = 15
       Me.PictureBoxDummy.TabStop = False
       '
       'GroupBoxTrimOption
       '
       Me.GroupBoxTrimOption.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.GroupBoxTrimOption.Controls.Add(Me.LabelMaxTrim)
       Me.GroupBoxTrimOption.Controls.Add(Me.NumericUpDownMaxTrim)
       Me.GroupBoxTrimOption.Location = New System.Drawing.Point(237, 5)
       Me.GroupBoxTrimOption.Name = "GroupBoxTrimOption"
       Me.GroupBoxTrimOption.Size = New System.Drawing.Size(211, 90)
       Me.GroupBoxTrimOption.TabIndex = 1
       Me.GroupBoxTrimOption.TabStop = False
       Me.GroupBoxTrimOption.Text = "Trim options"
       '
       'LabelMaxTrim
       '
       Me.LabelMaxTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.LabelMaxTrim.AutoSize = True
       Me.LabelMaxTrim.Location = New System.Drawing.Point(10, 26)
       Me.LabelMaxTrim.Name = "LabelMaxTrim"
       Me.LabelMaxTrim.Size = New System.Drawing.Size(88, 13)
       Me.LabelMaxTrim.TabIndex = 0
       Me.LabelMaxTrim.Text = "Max trim percent:"
       '
       'NumericUpDownMaxTrim
       '
       Me.NumericUpDownMaxTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
       Me.NumericUpDownMaxTrim.DecimalPlaces = 2
       Me.NumericUpDownMaxTrim.Increment = New Decimal(New Integer() {1, 0, 0, 0})
       Me.NumericUpDownMaxTrim.Location = New System.Drawing.Point(125, 24)
       Me.NumericUpDownMaxTrim.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
       Me.NumericUpDownMaxTrim.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
       Me.NumericUpDownMaxTrim.Name = "NumericUpDownMaxTrim"
       Me.NumericUpDownMaxTrim.Size = New System.Drawing.Size(75, 20)
       Me.NumericUpDownMaxTrim.TabIndex = 1
       Me.NumericUpDownMaxTrim.Value = New Decimal(New Integer() {40, 0, 0, 0})
       '
       'ButtonRepair
       '
       Me.ButtonRepair.AutoSize = True
       Me.ButtonRepair.Location = New System.Drawing.Point(12, 251)
       Me.ButtonRepair.Name = "ButtonRepair"
       Me.ButtonRepair.Size = New System.Drawing.Size(96, 26)
       Me.ButtonRepair.TabIndex = 4
       Me.ButtonRepair.Text = "&Repair Surface"
       Me.ButtonRepair.UseVisualStyleBackColor = True
       '
       'ControlBatchExtendAcrossSections
       '
       Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
       Me.Controls.Add(Me.ButtonRepair)
       Me.Controls.Add(Me.GroupBoxTrimOption)
       Me.Controls.Add(Me.PictureBoxDummy)
       Me.Controls.Add(Me.ButtonTrim)
       Me.Controls.Add(Me.GroupBoxRightExtendOption)
       Me.Controls.Add(Me.GroupBoxLeftExtendOption)
       Me.Controls.Add(Me.ButtonExtend)
       Me.Controls.Add(Me.GroupBoxExtend)
       Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
       Me.Name = "ControlBatchExtendAcrossSections"
       Me.Size = New System.Drawing.Size(460, 500)
       Me.GroupBoxLeftExtendOption.ResumeLayout(False)
       Me.GroupBoxLeftExtendOption.PerformLayout()
       CType(Me.NumericUpDownLeftRatioSlope, System.ComponentModel.ISupportInitialize).EndInit()
       CType(Me.NumericUpDownLeftPercentSlope, System.ComponentModel.ISupportInitialize).EndInit()
       Me.GroupBoxRightExtendOption.ResumeLayout(False)
       Me.GroupBoxRightExtendOption.PerformLayout()
       CType(Me.NumericUpDownRightRatioSlope, System.ComponentModel.ISupportInitialize).EndInit()
       CType(Me.NumericUpDownRightPercentSlope, System.ComponentModel.ISupportInitialize).EndInit()
       Me.GroupBoxExtend.ResumeLayout(False)
       Me.GroupBoxExtend.PerformLayout()
       CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
       Me.GroupBoxTrimOption.ResumeLayout(False)
       Me.GroupBoxTrimOption.PerformLayout()
       CType(Me.NumericUpDownMaxTrim, System.ComponentModel.ISupportInitialize).EndInit()
       Me.ResumeLayout(False)
       Me.PerformLayout()

    End Sub
    Public WithEvents CheckBoxEditLeft As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxEditRight As System.Windows.Forms.CheckBox
    Public WithEvents ButtonExtend As System.Windows.Forms.Button
    Friend WithEvents GroupBoxLeftExtendOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonLeftVertical As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonLeftSameSlope As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonLeftPercentSlope As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonLeftRatioSlope As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonLeftHorizontal As System.Windows.Forms.RadioButton
    Public WithEvents LabelLeftRatioSlope As System.Windows.Forms.Label
    Friend WithEvents GroupBoxRightExtendOption As System.Windows.Forms.GroupBox
    Public WithEvents LabelRightRatioSlope As System.Windows.Forms.Label
    Public WithEvents RadioButtonRightRatioSlope As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonRightPercentSlope As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonRightSameSlope As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonRightVertical As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonRightHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDownRightPercentSlope As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownLeftPercentSlope As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownLeftRatioSlope As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownRightRatioSlope As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBoxExtend As System.Windows.Forms.GroupBox
    Public WithEvents ButtonTrim As System.Windows.Forms.Button
    Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBoxTrimOption As System.Windows.Forms.GroupBox
    Public WithEvents LabelMaxTrim As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownMaxTrim As System.Windows.Forms.NumericUpDown
    Public WithEvents ButtonRepair As System.Windows.Forms.Button

End Class
