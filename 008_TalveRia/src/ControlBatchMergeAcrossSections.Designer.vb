<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlBatchMergeAcrossSections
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
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxMergeOption = New System.Windows.Forms.GroupBox()
        Me.RadioButtonDominantOne = New System.Windows.Forms.RadioButton()
        Me.RadioButtonDominantTwo = New System.Windows.Forms.RadioButton()
        Me.RadioButtonHigh = New System.Windows.Forms.RadioButton()
        Me.RadioButtonLow = New System.Windows.Forms.RadioButton()
        Me.ButtonMerge = New System.Windows.Forms.Button()
        Me.NumericUpDownLeftOffset = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDownRightOffset = New System.Windows.Forms.NumericUpDown()
        Me.GroupBoxGapTolerance = New System.Windows.Forms.GroupBox()
        Me.CheckBoxGapTolerance = New System.Windows.Forms.CheckBox()
        Me.NumericUpDownGapTolerance = New System.Windows.Forms.NumericUpDown()
        Me.MergeToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBoxOffset = New System.Windows.Forms.GroupBox()
        Me.ComboBoxRightLimit = New System.Windows.Forms.ComboBox()
        Me.ComboBoxLeftLimit = New System.Windows.Forms.ComboBox()
        Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
        Me.CheckBoxLeftLimit = New System.Windows.Forms.CheckBox()
        Me.CheckBoxRightLimit = New System.Windows.Forms.CheckBox()
        Me.GroupBoxMergeOption.SuspendLayout()
        CType(Me.NumericUpDownLeftOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownRightOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxGapTolerance.SuspendLayout()
        CType(Me.NumericUpDownGapTolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxOffset.SuspendLayout()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxMergeOption
        '
        Me.GroupBoxMergeOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonDominantOne)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonDominantTwo)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonHigh)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonLow)
        Me.GroupBoxMergeOption.Location = New System.Drawing.Point(12, 5)
        Me.GroupBoxMergeOption.Name = "GroupBoxMergeOption"
        Me.GroupBoxMergeOption.Size = New System.Drawing.Size(128, 125)
        Me.GroupBoxMergeOption.TabIndex = 1
        Me.GroupBoxMergeOption.TabStop = False
        Me.GroupBoxMergeOption.Text = "Merge priority"
        '
        'RadioButtonDominantOne
        '
        Me.RadioButtonDominantOne.AutoSize = True
        Me.RadioButtonDominantOne.Enabled = False
        Me.RadioButtonDominantOne.Location = New System.Drawing.Point(11, 24)
        Me.RadioButtonDominantOne.Name = "RadioButtonDominantOne"
        Me.RadioButtonDominantOne.Size = New System.Drawing.Size(68, 17)
        Me.RadioButtonDominantOne.TabIndex = 0
        Me.RadioButtonDominantOne.Text = "Source 1"
        Me.MergeToolTip.SetToolTip(Me.RadioButtonDominantOne, " points from source surface 1 are used where the two source surfaces overlap ")
        Me.RadioButtonDominantOne.UseVisualStyleBackColor = True
        '
        'RadioButtonDominantTwo
        '
        Me.RadioButtonDominantTwo.AutoSize = True
        Me.RadioButtonDominantTwo.Checked = True
        Me.RadioButtonDominantTwo.Location = New System.Drawing.Point(11, 47)
        Me.RadioButtonDominantTwo.Name = "RadioButtonDominantTwo"
        Me.RadioButtonDominantTwo.Size = New System.Drawing.Size(68, 17)
        Me.RadioButtonDominantTwo.TabIndex = 1
        Me.RadioButtonDominantTwo.TabStop = True
        Me.RadioButtonDominantTwo.Text = "Source 2"
        Me.MergeToolTip.SetToolTip(Me.RadioButtonDominantTwo, " points from source surface 2 are used where the two source surfaces overlap ")
        Me.RadioButtonDominantTwo.UseVisualStyleBackColor = True
        '
        'RadioButtonHigh
        '
        Me.RadioButtonHigh.AutoSize = True
        Me.RadioButtonHigh.Location = New System.Drawing.Point(11, 70)
        Me.RadioButtonHigh.Name = "RadioButtonHigh"
        Me.RadioButtonHigh.Size = New System.Drawing.Size(94, 17)
        Me.RadioButtonHigh.TabIndex = 2
        Me.RadioButtonHigh.Text = "Higher surface"
        Me.MergeToolTip.SetToolTip(Me.RadioButtonHigh, " points from the higher source surface are used where the two source surfaces over" &
        "lap ")
        Me.RadioButtonHigh.UseVisualStyleBackColor = True
        '
        'RadioButtonLow
        '
        Me.RadioButtonLow.AutoSize = True
        Me.RadioButtonLow.Location = New System.Drawing.Point(11, 93)
        Me.RadioButtonLow.Name = "RadioButtonLow"
        Me.RadioButtonLow.Size = New System.Drawing.Size(92, 17)
        Me.RadioButtonLow.TabIndex = 3
        Me.RadioButtonLow.Text = "Lower surface"
        Me.MergeToolTip.SetToolTip(Me.RadioButtonLow, " points from the lower source surface are used where the two source surfaces overla" &
        "p ")
        Me.RadioButtonLow.UseVisualStyleBackColor = True
        '
        'ButtonMerge
        '
        Me.ButtonMerge.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMerge.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonMerge.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonMerge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonMerge.Location = New System.Drawing.Point(352, 197)
        Me.ButtonMerge.Name = "ButtonMerge"
        Me.ButtonMerge.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonMerge.Size = New System.Drawing.Size(96, 26)
        Me.ButtonMerge.TabIndex = 0
        Me.ButtonMerge.Text = "&Merge"
        Me.ButtonMerge.UseVisualStyleBackColor = True
        '
        'NumericUpDownLeftOffset
        '
        Me.NumericUpDownLeftOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownLeftOffset.DecimalPlaces = 2
        Me.NumericUpDownLeftOffset.Enabled = False
        Me.NumericUpDownLeftOffset.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericUpDownLeftOffset.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDownLeftOffset.Location = New System.Drawing.Point(80, 93)
        Me.NumericUpDownLeftOffset.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownLeftOffset.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NumericUpDownLeftOffset.Name = "NumericUpDownLeftOffset"
        Me.NumericUpDownLeftOffset.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownLeftOffset.TabIndex = 2
        Me.NumericUpDownLeftOffset.Value = New Decimal(New Integer() {10, 0, 0, -2147483648})
        '
        'NumericUpDownRightOffset
        '
        Me.NumericUpDownRightOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownRightOffset.DecimalPlaces = 2
        Me.NumericUpDownRightOffset.Enabled = False
        Me.NumericUpDownRightOffset.ForeColor = System.Drawing.SystemColors.WindowText
        Me.NumericUpDownRightOffset.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDownRightOffset.Location = New System.Drawing.Point(224, 93)
        Me.NumericUpDownRightOffset.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownRightOffset.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.NumericUpDownRightOffset.Name = "NumericUpDownRightOffset"
        Me.NumericUpDownRightOffset.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownRightOffset.TabIndex = 3
        Me.NumericUpDownRightOffset.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'GroupBoxGapTolerance
        '
        Me.GroupBoxGapTolerance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxGapTolerance.Controls.Add(Me.CheckBoxGapTolerance)
        Me.GroupBoxGapTolerance.Controls.Add(Me.NumericUpDownGapTolerance)
        Me.GroupBoxGapTolerance.Location = New System.Drawing.Point(12, 136)
        Me.GroupBoxGapTolerance.Name = "GroupBoxGapTolerance"
        Me.GroupBoxGapTolerance.Size = New System.Drawing.Size(436, 55)
        Me.GroupBoxGapTolerance.TabIndex = 3
        Me.GroupBoxGapTolerance.TabStop = False
        Me.GroupBoxGapTolerance.Text = "Connect ends of source surfaces"
        '
        'CheckBoxGapTolerance
        '
        Me.CheckBoxGapTolerance.AutoSize = True
        Me.CheckBoxGapTolerance.Location = New System.Drawing.Point(11, 24)
        Me.CheckBoxGapTolerance.Name = "CheckBoxGapTolerance"
        Me.CheckBoxGapTolerance.Size = New System.Drawing.Size(283, 17)
        Me.CheckBoxGapTolerance.TabIndex = 0
        Me.CheckBoxGapTolerance.Text = "Connect when gap length is within specified tolerance:"
        Me.CheckBoxGapTolerance.UseVisualStyleBackColor = True
        '
        'NumericUpDownGapTolerance
        '
        Me.NumericUpDownGapTolerance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownGapTolerance.DecimalPlaces = 2
        Me.NumericUpDownGapTolerance.Location = New System.Drawing.Point(365, 23)
        Me.NumericUpDownGapTolerance.Name = "NumericUpDownGapTolerance"
        Me.NumericUpDownGapTolerance.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownGapTolerance.TabIndex = 1
        Me.NumericUpDownGapTolerance.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'GroupBoxOffset
        '
        Me.GroupBoxOffset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOffset.Controls.Add(Me.NumericUpDownRightOffset)
        Me.GroupBoxOffset.Controls.Add(Me.NumericUpDownLeftOffset)
        Me.GroupBoxOffset.Controls.Add(Me.CheckBoxRightLimit)
        Me.GroupBoxOffset.Controls.Add(Me.CheckBoxLeftLimit)
        Me.GroupBoxOffset.Controls.Add(Me.ComboBoxRightLimit)
        Me.GroupBoxOffset.Controls.Add(Me.ComboBoxLeftLimit)
        Me.GroupBoxOffset.Location = New System.Drawing.Point(153, 5)
        Me.GroupBoxOffset.Name = "GroupBoxOffset"
        Me.GroupBoxOffset.Size = New System.Drawing.Size(295, 125)
        Me.GroupBoxOffset.TabIndex = 2
        Me.GroupBoxOffset.TabStop = False
        Me.GroupBoxOffset.Text = "Merged surface limits"
        '
        'ComboBoxRightLimit
        '
        Me.ComboBoxRightLimit.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxRightLimit.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxRightLimit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxRightLimit.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxRightLimit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxRightLimit.Items.AddRange(New Object() {"Use rightmost offset of source 1 and 2", "Use rightmost offset of source 1", "Use rightmost offset of source 2", "Use specified right limit"})
        Me.ComboBoxRightLimit.Location = New System.Drawing.Point(11, 50)
        Me.ComboBoxRightLimit.Name = "ComboBoxRightLimit"
        Me.ComboBoxRightLimit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxRightLimit.Size = New System.Drawing.Size(273, 22)
        Me.ComboBoxRightLimit.TabIndex = 1
        '
        'ComboBoxLeftLimit
        '
        Me.ComboBoxLeftLimit.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxLeftLimit.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxLeftLimit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxLeftLimit.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxLeftLimit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxLeftLimit.Items.AddRange(New Object() {"Use leftmost offset of sources 1 and 2", "Use leftmost offset of source 1", "Use leftmost offset of source 2", "Use specified left limit"})
        Me.ComboBoxLeftLimit.Location = New System.Drawing.Point(11, 22)
        Me.ComboBoxLeftLimit.Name = "ComboBoxLeftLimit"
        Me.ComboBoxLeftLimit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxLeftLimit.Size = New System.Drawing.Size(273, 22)
        Me.ComboBoxLeftLimit.TabIndex = 0
        '
        'PictureBoxDummy
        '
        Me.PictureBoxDummy.Location = New System.Drawing.Point(12, 253)
        Me.PictureBoxDummy.Name = "PictureBoxDummy"
        Me.PictureBoxDummy.Size = New System.Drawing.Size(72, 35)
        Me.PictureBoxDummy.TabIndex = 15
        Me.PictureBoxDummy.TabStop = False
        '
        'CheckBoxLeftLimit
        '
        Me.CheckBoxLeftLimit.AutoSize = True
        Me.CheckBoxLeftLimit.Location = New System.Drawing.Point(11, 94)
        Me.CheckBoxLeftLimit.Name = "CheckBoxLeftLimit"
        Me.CheckBoxLeftLimit.Size = New System.Drawing.Size(68, 17)
        Me.CheckBoxLeftLimit.TabIndex = 4
        Me.CheckBoxLeftLimit.Text = "Left Limit"
        Me.CheckBoxLeftLimit.UseVisualStyleBackColor = True
        '
        'CheckBoxRightLimit
        '
        Me.CheckBoxRightLimit.AutoSize = True
        Me.CheckBoxRightLimit.Location = New System.Drawing.Point(148, 94)
        Me.CheckBoxRightLimit.Name = "CheckBoxRightLimit"
        Me.CheckBoxRightLimit.Size = New System.Drawing.Size(75, 17)
        Me.CheckBoxRightLimit.TabIndex = 5
        Me.CheckBoxRightLimit.Text = "Right Limit"
        Me.CheckBoxRightLimit.UseVisualStyleBackColor = True
        '
        'ControlBatchMergeAcrossSections
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.PictureBoxDummy)
        Me.Controls.Add(Me.GroupBoxOffset)
        Me.Controls.Add(Me.GroupBoxGapTolerance)
        Me.Controls.Add(Me.GroupBoxMergeOption)
        Me.Controls.Add(Me.ButtonMerge)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ControlBatchMergeAcrossSections"
        Me.Size = New System.Drawing.Size(460, 500)
        Me.GroupBoxMergeOption.ResumeLayout(False)
        Me.GroupBoxMergeOption.PerformLayout()
        CType(Me.NumericUpDownLeftOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownRightOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxGapTolerance.ResumeLayout(False)
        Me.GroupBoxGapTolerance.PerformLayout()
        CType(Me.NumericUpDownGapTolerance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxOffset.ResumeLayout(False)
        Me.GroupBoxOffset.PerformLayout()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents GroupBoxMergeOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonHigh As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonLow As System.Windows.Forms.RadioButton
    Public WithEvents ButtonMerge As System.Windows.Forms.Button
    Public WithEvents RadioButtonDominantTwo As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonDominantOne As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDownLeftOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownRightOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents MergeToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBoxGapTolerance As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBoxGapTolerance As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDownGapTolerance As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBoxOffset As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox
    Public WithEvents ComboBoxRightLimit As System.Windows.Forms.ComboBox
    Public WithEvents ComboBoxLeftLimit As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxRightLimit As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxLeftLimit As System.Windows.Forms.CheckBox
End Class
