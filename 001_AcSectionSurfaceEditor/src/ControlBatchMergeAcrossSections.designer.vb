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
        Me.LabelSourceSurface = New System.Windows.Forms.Label
        Me.ComboBoxSourceSurface = New System.Windows.Forms.ComboBox
        Me.LabelTargetSurface = New System.Windows.Forms.Label
        Me.ComboBoxTargetSurface = New System.Windows.Forms.ComboBox
        Me.LabelDestinationSurface = New System.Windows.Forms.Label
        Me.ComboBoxDestinationSurface = New System.Windows.Forms.ComboBox
        Me.GroupBoxApplyOption = New System.Windows.Forms.GroupBox
        Me.RadioButtonCurrentStation = New System.Windows.Forms.RadioButton
        Me.RadioButtonEndStation = New System.Windows.Forms.RadioButton
        Me.RadioButtonAllStations = New System.Windows.Forms.RadioButton
        Me.ComboBoxStation = New System.Windows.Forms.ComboBox
        Me.GroupBoxMergeOption = New System.Windows.Forms.GroupBox
        Me.GroupBoxGapTolerance = New System.Windows.Forms.GroupBox
        Me.CheckBoxGapTolerance = New System.Windows.Forms.CheckBox
        Me.NumericUpDownGapTolerance = New System.Windows.Forms.NumericUpDown
        Me.RadioButtonDominant = New System.Windows.Forms.RadioButton
        Me.RadioButtonHigh = New System.Windows.Forms.RadioButton
        Me.GroupBoxOffsetLimits = New System.Windows.Forms.GroupBox
        Me.CheckBoxOffsetLimits = New System.Windows.Forms.CheckBox
        Me.LabelRightOffset = New System.Windows.Forms.Label
        Me.NumericUpDownLeftOffset = New System.Windows.Forms.NumericUpDown
        Me.LabelLeftOffset = New System.Windows.Forms.Label
        Me.NumericUpDownRightOffset = New System.Windows.Forms.NumericUpDown
        Me.RadioButtonLow = New System.Windows.Forms.RadioButton
        Me.ButtonBatch = New System.Windows.Forms.Button
        Me.ButtonDestinationSurface = New System.Windows.Forms.Button
        Me.ButtonSourceSurface = New System.Windows.Forms.Button
        Me.ButtonTargetSurface = New System.Windows.Forms.Button
        Me.m_btnNewSurface = New System.Windows.Forms.Button
        Me.GroupBoxApplyOption.SuspendLayout()
        Me.GroupBoxMergeOption.SuspendLayout()
        Me.GroupBoxGapTolerance.SuspendLayout()
        CType(Me.NumericUpDownGapTolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxOffsetLimits.SuspendLayout()
        CType(Me.NumericUpDownLeftOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownRightOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelSourceSurface
        '
        Me.LabelSourceSurface.AutoSize = True
        Me.LabelSourceSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSourceSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSourceSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSourceSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSourceSurface.Location = New System.Drawing.Point(11, 27)
        Me.LabelSourceSurface.Name = "LabelSourceSurface"
        Me.LabelSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSourceSurface.Size = New System.Drawing.Size(58, 14)
        Me.LabelSourceSurface.TabIndex = 0
        Me.LabelSourceSurface.Text = "Surface 1:"
        Me.LabelSourceSurface.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxSourceSurface
        '
        Me.ComboBoxSourceSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxSourceSurface.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxSourceSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxSourceSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSourceSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxSourceSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxSourceSurface.Location = New System.Drawing.Point(158, 23)
        Me.ComboBoxSourceSurface.Name = "ComboBoxSourceSurface"
        Me.ComboBoxSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxSourceSurface.Size = New System.Drawing.Size(250, 22)
        Me.ComboBoxSourceSurface.TabIndex = 1
        '
        'LabelTargetSurface
        '
        Me.LabelTargetSurface.AutoSize = True
        Me.LabelTargetSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTargetSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelTargetSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTargetSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelTargetSurface.Location = New System.Drawing.Point(11, 55)
        Me.LabelTargetSurface.Name = "LabelTargetSurface"
        Me.LabelTargetSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTargetSurface.Size = New System.Drawing.Size(112, 14)
        Me.LabelTargetSurface.TabIndex = 3
        Me.LabelTargetSurface.Text = "Surface 2 (dominant):"
        Me.LabelTargetSurface.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxTargetSurface
        '
        Me.ComboBoxTargetSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxTargetSurface.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxTargetSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxTargetSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTargetSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxTargetSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxTargetSurface.Location = New System.Drawing.Point(158, 51)
        Me.ComboBoxTargetSurface.Name = "ComboBoxTargetSurface"
        Me.ComboBoxTargetSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxTargetSurface.Size = New System.Drawing.Size(250, 22)
        Me.ComboBoxTargetSurface.TabIndex = 4
        '
        'LabelDestinationSurface
        '
        Me.LabelDestinationSurface.AutoSize = True
        Me.LabelDestinationSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDestinationSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDestinationSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDestinationSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDestinationSurface.Location = New System.Drawing.Point(11, 83)
        Me.LabelDestinationSurface.Name = "LabelDestinationSurface"
        Me.LabelDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDestinationSurface.Size = New System.Drawing.Size(104, 14)
        Me.LabelDestinationSurface.TabIndex = 6
        Me.LabelDestinationSurface.Text = "Destination surface:"
        Me.LabelDestinationSurface.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBoxDestinationSurface
        '
        Me.ComboBoxDestinationSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxDestinationSurface.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxDestinationSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxDestinationSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDestinationSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxDestinationSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxDestinationSurface.Location = New System.Drawing.Point(158, 79)
        Me.ComboBoxDestinationSurface.Name = "ComboBoxDestinationSurface"
        Me.ComboBoxDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxDestinationSurface.Size = New System.Drawing.Size(220, 22)
        Me.ComboBoxDestinationSurface.TabIndex = 7
        '
        'GroupBoxApplyOption
        '
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonCurrentStation)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonEndStation)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonAllStations)
        Me.GroupBoxApplyOption.Controls.Add(Me.ComboBoxStation)
        Me.GroupBoxApplyOption.Location = New System.Drawing.Point(9, 108)
        Me.GroupBoxApplyOption.Name = "GroupBoxApplyOption"
        Me.GroupBoxApplyOption.Size = New System.Drawing.Size(445, 100)
        Me.GroupBoxApplyOption.TabIndex = 9
        Me.GroupBoxApplyOption.TabStop = False
        Me.GroupBoxApplyOption.Text = "Apply to"
        '
        'RadioButtonCurrentStation
        '
        Me.RadioButtonCurrentStation.AutoSize = True
        Me.RadioButtonCurrentStation.Checked = True
        Me.RadioButtonCurrentStation.Location = New System.Drawing.Point(11, 19)
        Me.RadioButtonCurrentStation.Name = "RadioButtonCurrentStation"
        Me.RadioButtonCurrentStation.Size = New System.Drawing.Size(93, 17)
        Me.RadioButtonCurrentStation.TabIndex = 0
        Me.RadioButtonCurrentStation.TabStop = True
        Me.RadioButtonCurrentStation.Text = "Current station"
        Me.RadioButtonCurrentStation.UseVisualStyleBackColor = True
        '
        'RadioButtonEndStation
        '
        Me.RadioButtonEndStation.AutoSize = True
        Me.RadioButtonEndStation.Location = New System.Drawing.Point(11, 45)
        Me.RadioButtonEndStation.Name = "RadioButtonEndStation"
        Me.RadioButtonEndStation.Size = New System.Drawing.Size(81, 17)
        Me.RadioButtonEndStation.TabIndex = 1
        Me.RadioButtonEndStation.Text = "End station:"
        Me.RadioButtonEndStation.UseVisualStyleBackColor = True
        '
        'RadioButtonAllStations
        '
        Me.RadioButtonAllStations.AutoSize = True
        Me.RadioButtonAllStations.Location = New System.Drawing.Point(11, 71)
        Me.RadioButtonAllStations.Name = "RadioButtonAllStations"
        Me.RadioButtonAllStations.Size = New System.Drawing.Size(75, 17)
        Me.RadioButtonAllStations.TabIndex = 3
        Me.RadioButtonAllStations.Text = "All stations"
        Me.RadioButtonAllStations.UseVisualStyleBackColor = True
        '
        'ComboBoxStation
        '
        Me.ComboBoxStation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxStation.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxStation.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxStation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxStation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxStation.Location = New System.Drawing.Point(149, 42)
        Me.ComboBoxStation.Name = "ComboBoxStation"
        Me.ComboBoxStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxStation.Size = New System.Drawing.Size(250, 22)
        Me.ComboBoxStation.TabIndex = 2
        '
        'GroupBoxMergeOption
        '
        Me.GroupBoxMergeOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMergeOption.Controls.Add(Me.GroupBoxGapTolerance)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonDominant)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonHigh)
        Me.GroupBoxMergeOption.Controls.Add(Me.GroupBoxOffsetLimits)
        Me.GroupBoxMergeOption.Controls.Add(Me.RadioButtonLow)
        Me.GroupBoxMergeOption.Location = New System.Drawing.Point(9, 214)
        Me.GroupBoxMergeOption.Name = "GroupBoxMergeOption"
        Me.GroupBoxMergeOption.Size = New System.Drawing.Size(445, 125)
        Me.GroupBoxMergeOption.TabIndex = 10
        Me.GroupBoxMergeOption.TabStop = False
        Me.GroupBoxMergeOption.Text = "Merge option"
        '
        'GroupBoxGapTolerance
        '
        Me.GroupBoxGapTolerance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxGapTolerance.Controls.Add(Me.CheckBoxGapTolerance)
        Me.GroupBoxGapTolerance.Controls.Add(Me.NumericUpDownGapTolerance)
        Me.GroupBoxGapTolerance.Location = New System.Drawing.Point(286, 27)
        Me.GroupBoxGapTolerance.Name = "GroupBoxGapTolerance"
        Me.GroupBoxGapTolerance.Size = New System.Drawing.Size(145, 90)
        Me.GroupBoxGapTolerance.TabIndex = 3
        Me.GroupBoxGapTolerance.TabStop = False
        '
        'CheckBoxGapTolerance
        '
        Me.CheckBoxGapTolerance.AutoSize = True
        Me.CheckBoxGapTolerance.Location = New System.Drawing.Point(9, 1)
        Me.CheckBoxGapTolerance.Name = "CheckBoxGapTolerance"
        Me.CheckBoxGapTolerance.Size = New System.Drawing.Size(131, 17)
        Me.CheckBoxGapTolerance.TabIndex = 1
        Me.CheckBoxGapTolerance.Text = "Fill gap with tolerance:"
        Me.CheckBoxGapTolerance.UseVisualStyleBackColor = True
        '
        'NumericUpDownGapTolerance
        '
        Me.NumericUpDownGapTolerance.DecimalPlaces = 2
        Me.NumericUpDownGapTolerance.Location = New System.Drawing.Point(29, 33)
        Me.NumericUpDownGapTolerance.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.NumericUpDownGapTolerance.Name = "NumericUpDownGapTolerance"
        Me.NumericUpDownGapTolerance.Size = New System.Drawing.Size(75, 20)
        Me.NumericUpDownGapTolerance.TabIndex = 2
        Me.NumericUpDownGapTolerance.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'RadioButtonDominant
        '
        Me.RadioButtonDominant.AutoSize = True
        Me.RadioButtonDominant.Checked = True
        Me.RadioButtonDominant.Location = New System.Drawing.Point(11, 27)
        Me.RadioButtonDominant.Name = "RadioButtonDominant"
        Me.RadioButtonDominant.Size = New System.Drawing.Size(70, 17)
        Me.RadioButtonDominant.TabIndex = 0
        Me.RadioButtonDominant.TabStop = True
        Me.RadioButtonDominant.Text = "Dominant"
        Me.RadioButtonDominant.UseVisualStyleBackColor = True
        '
        'RadioButtonHigh
        '
        Me.RadioButtonHigh.AutoSize = True
        Me.RadioButtonHigh.Location = New System.Drawing.Point(11, 60)
        Me.RadioButtonHigh.Name = "RadioButtonHigh"
        Me.RadioButtonHigh.Size = New System.Drawing.Size(47, 17)
        Me.RadioButtonHigh.TabIndex = 1
        Me.RadioButtonHigh.Text = "High"
        Me.RadioButtonHigh.UseVisualStyleBackColor = True
        '
        'GroupBoxOffsetLimits
        '
        Me.GroupBoxOffsetLimits.Controls.Add(Me.CheckBoxOffsetLimits)
        Me.GroupBoxOffsetLimits.Controls.Add(Me.LabelRightOffset)
        Me.GroupBoxOffsetLimits.Controls.Add(Me.NumericUpDownLeftOffset)
        Me.GroupBoxOffsetLimits.Controls.Add(Me.LabelLeftOffset)
        Me.GroupBoxOffsetLimits.Controls.Add(Me.NumericUpDownRightOffset)
        Me.GroupBoxOffsetLimits.Location = New System.Drawing.Point(131, 27)
        Me.GroupBoxOffsetLimits.Name = "GroupBoxOffsetLimits"
        Me.GroupBoxOffsetLimits.Size = New System.Drawing.Size(145, 90)
        Me.GroupBoxOffsetLimits.TabIndex = 2
        Me.GroupBoxOffsetLimits.TabStop = False
        '
        'CheckBoxOffsetLimits
        '
        Me.CheckBoxOffsetLimits.AutoSize = True
        Me.CheckBoxOffsetLimits.Location = New System.Drawing.Point(8, 1)
        Me.CheckBoxOffsetLimits.Name = "CheckBoxOffsetLimits"
        Me.CheckBoxOffsetLimits.Size = New System.Drawing.Size(113, 17)
        Me.CheckBoxOffsetLimits.TabIndex = 1
        Me.CheckBoxOffsetLimits.Text = "Within offset limits:"
        Me.CheckBoxOffsetLimits.UseVisualStyleBackColor = True
        '
        'LabelRightOffset
        '
        Me.LabelRightOffset.AutoSize = True
        Me.LabelRightOffset.Location = New System.Drawing.Point(12, 65)
        Me.LabelRightOffset.Name = "LabelRightOffset"
        Me.LabelRightOffset.Size = New System.Drawing.Size(35, 13)
        Me.LabelRightOffset.TabIndex = 4
        Me.LabelRightOffset.Text = "Right:"
        '
        'NumericUpDownLeftOffset
        '
        Me.NumericUpDownLeftOffset.DecimalPlaces = 2
        Me.NumericUpDownLeftOffset.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDownLeftOffset.Location = New System.Drawing.Point(61, 31)
        Me.NumericUpDownLeftOffset.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.NumericUpDownLeftOffset.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.NumericUpDownLeftOffset.Name = "NumericUpDownLeftOffset"
        Me.NumericUpDownLeftOffset.Size = New System.Drawing.Size(75, 20)
        Me.NumericUpDownLeftOffset.TabIndex = 3
        Me.NumericUpDownLeftOffset.Value = New Decimal(New Integer() {10, 0, 0, -2147483648})
        '
        'LabelLeftOffset
        '
        Me.LabelLeftOffset.AutoSize = True
        Me.LabelLeftOffset.Location = New System.Drawing.Point(12, 33)
        Me.LabelLeftOffset.Name = "LabelLeftOffset"
        Me.LabelLeftOffset.Size = New System.Drawing.Size(28, 13)
        Me.LabelLeftOffset.TabIndex = 2
        Me.LabelLeftOffset.Text = "Left:"
        '
        'NumericUpDownRightOffset
        '
        Me.NumericUpDownRightOffset.DecimalPlaces = 2
        Me.NumericUpDownRightOffset.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDownRightOffset.Location = New System.Drawing.Point(61, 63)
        Me.NumericUpDownRightOffset.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.NumericUpDownRightOffset.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.NumericUpDownRightOffset.Name = "NumericUpDownRightOffset"
        Me.NumericUpDownRightOffset.Size = New System.Drawing.Size(75, 20)
        Me.NumericUpDownRightOffset.TabIndex = 5
        Me.NumericUpDownRightOffset.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'RadioButtonLow
        '
        Me.RadioButtonLow.AutoSize = True
        Me.RadioButtonLow.Location = New System.Drawing.Point(11, 93)
        Me.RadioButtonLow.Name = "RadioButtonLow"
        Me.RadioButtonLow.Size = New System.Drawing.Size(45, 17)
        Me.RadioButtonLow.TabIndex = 2
        Me.RadioButtonLow.Text = "Low"
        Me.RadioButtonLow.UseVisualStyleBackColor = True
        '
        'ButtonBatch
        '
        Me.ButtonBatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBatch.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBatch.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonBatch.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonBatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonBatch.Location = New System.Drawing.Point(358, 345)
        Me.ButtonBatch.Name = "ButtonBatch"
        Me.ButtonBatch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonBatch.Size = New System.Drawing.Size(96, 24)
        Me.ButtonBatch.TabIndex = 11
        Me.ButtonBatch.Text = "&Merge"
        Me.ButtonBatch.UseVisualStyleBackColor = False
        '
        'ButtonDestinationSurface
        '
        Me.ButtonDestinationSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationSurface.AutoSize = True
        Me.ButtonDestinationSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationSurface.Location = New System.Drawing.Point(384, 78)
        Me.ButtonDestinationSurface.Name = "ButtonDestinationSurface"
        Me.ButtonDestinationSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationSurface.TabIndex = 8
        Me.ButtonDestinationSurface.UseVisualStyleBackColor = True
        '
        'ButtonSourceSurface
        '
        Me.ButtonSourceSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSourceSurface.AutoSize = True
        Me.ButtonSourceSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonSourceSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonSourceSurface.Location = New System.Drawing.Point(414, 22)
        Me.ButtonSourceSurface.Name = "ButtonSourceSurface"
        Me.ButtonSourceSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonSourceSurface.TabIndex = 2
        Me.ButtonSourceSurface.UseVisualStyleBackColor = True
        '
        'ButtonTargetSurface
        '
        Me.ButtonTargetSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTargetSurface.AutoSize = True
        Me.ButtonTargetSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonTargetSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonTargetSurface.Location = New System.Drawing.Point(414, 50)
        Me.ButtonTargetSurface.Name = "ButtonTargetSurface"
        Me.ButtonTargetSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonTargetSurface.TabIndex = 5
        Me.ButtonTargetSurface.UseVisualStyleBackColor = True
        '
        'm_btnNewSurface
        '
        Me.m_btnNewSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnNewSurface.AutoSize = True
        Me.m_btnNewSurface.BackgroundImage = My.Resources.Resources.surface_create
        Me.m_btnNewSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnNewSurface.Location = New System.Drawing.Point(414, 78)
        Me.m_btnNewSurface.Name = "m_btnNewSurface"
        Me.m_btnNewSurface.Size = New System.Drawing.Size(24, 24)
        Me.m_btnNewSurface.TabIndex = 12
        Me.m_btnNewSurface.UseVisualStyleBackColor = True
        '
        'ControlBatchMergeAcrossSections
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.m_btnNewSurface)
        Me.Controls.Add(Me.ButtonDestinationSurface)
        Me.Controls.Add(Me.ButtonSourceSurface)
        Me.Controls.Add(Me.ButtonTargetSurface)
        Me.Controls.Add(Me.LabelDestinationSurface)
        Me.Controls.Add(Me.ComboBoxDestinationSurface)
        Me.Controls.Add(Me.GroupBoxMergeOption)
        Me.Controls.Add(Me.LabelSourceSurface)
        Me.Controls.Add(Me.ComboBoxSourceSurface)
        Me.Controls.Add(Me.LabelTargetSurface)
        Me.Controls.Add(Me.ComboBoxTargetSurface)
        Me.Controls.Add(Me.GroupBoxApplyOption)
        Me.Controls.Add(Me.ButtonBatch)
        Me.Name = "ControlBatchMergeAcrossSections"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.GroupBoxApplyOption.ResumeLayout(False)
        Me.GroupBoxApplyOption.PerformLayout()
        Me.GroupBoxMergeOption.ResumeLayout(False)
        Me.GroupBoxMergeOption.PerformLayout()
        Me.GroupBoxGapTolerance.ResumeLayout(False)
        Me.GroupBoxGapTolerance.PerformLayout()
        CType(Me.NumericUpDownGapTolerance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxOffsetLimits.ResumeLayout(False)
        Me.GroupBoxOffsetLimits.PerformLayout()
        CType(Me.NumericUpDownLeftOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownRightOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents LabelSourceSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxSourceSurface As System.Windows.Forms.ComboBox
    Public WithEvents LabelTargetSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxTargetSurface As System.Windows.Forms.ComboBox
    Public WithEvents LabelDestinationSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxDestinationSurface As System.Windows.Forms.ComboBox
    Public WithEvents GroupBoxApplyOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonCurrentStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonEndStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonAllStations As System.Windows.Forms.RadioButton
    Public WithEvents ComboBoxStation As System.Windows.Forms.ComboBox
    Public WithEvents GroupBoxMergeOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonHigh As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonLow As System.Windows.Forms.RadioButton
    Public WithEvents ButtonBatch As System.Windows.Forms.Button
    Friend WithEvents NumericUpDownLeftOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDownRightOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxOffsetLimits As System.Windows.Forms.CheckBox
    Friend WithEvents LabelLeftOffset As System.Windows.Forms.Label
    Friend WithEvents LabelRightOffset As System.Windows.Forms.Label
    Friend WithEvents ButtonSourceSurface As System.Windows.Forms.Button
    Friend WithEvents ButtonTargetSurface As System.Windows.Forms.Button
    Friend WithEvents ButtonDestinationSurface As System.Windows.Forms.Button
    Public WithEvents RadioButtonDominant As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDownGapTolerance As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxGapTolerance As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxGapTolerance As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOffsetLimits As System.Windows.Forms.GroupBox
    Friend WithEvents m_btnNewSurface As System.Windows.Forms.Button

End Class
