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
        Me.LabelDestinationSurface = New System.Windows.Forms.Label()
        Me.ComboBoxDestinationSurface = New System.Windows.Forms.ComboBox()
        Me.LabelTargetSurface = New System.Windows.Forms.Label()
        Me.ComboBoxTargetSurface = New System.Windows.Forms.ComboBox()
        Me.GroupBoxApplyOption = New System.Windows.Forms.GroupBox()
        Me.RadioButtonCurrentStation = New System.Windows.Forms.RadioButton()
        Me.RadioButtonEndStation = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAllStations = New System.Windows.Forms.RadioButton()
        Me.ComboBoxStation = New System.Windows.Forms.ComboBox()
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
        Me.ButtonBatch = New System.Windows.Forms.Button()
        Me.GroupBoxExtend = New System.Windows.Forms.GroupBox()
        Me.ButtonDestinationSurface = New System.Windows.Forms.Button()
        Me.ButtonTargetSurface = New System.Windows.Forms.Button()
        Me.GroupBoxApplyOption.SuspendLayout()
        Me.GroupBoxLeftExtendOption.SuspendLayout()
        CType(Me.NumericUpDownLeftRatioSlope, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownLeftPercentSlope, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxRightExtendOption.SuspendLayout()
        CType(Me.NumericUpDownRightRatioSlope, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownRightPercentSlope, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxExtend.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckBoxEditLeft
        '
        Me.CheckBoxEditLeft.AutoSize = True
        Me.CheckBoxEditLeft.BackColor = System.Drawing.SystemColors.Control
        Me.CheckBoxEditLeft.Checked = True
        Me.CheckBoxEditLeft.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEditLeft.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckBoxEditLeft.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxEditLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxEditLeft.Location = New System.Drawing.Point(11, 25)
        Me.CheckBoxEditLeft.Name = "CheckBoxEditLeft"
        Me.CheckBoxEditLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxEditLeft.Size = New System.Drawing.Size(45, 18)
        Me.CheckBoxEditLeft.TabIndex = 1
        Me.CheckBoxEditLeft.Text = "Left"
        Me.CheckBoxEditLeft.UseVisualStyleBackColor = False
        '
        'CheckBoxEditRight
        '
        Me.CheckBoxEditRight.AutoSize = True
        Me.CheckBoxEditRight.BackColor = System.Drawing.SystemColors.Control
        Me.CheckBoxEditRight.Checked = True
        Me.CheckBoxEditRight.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEditRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckBoxEditRight.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxEditRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxEditRight.Location = New System.Drawing.Point(11, 53)
        Me.CheckBoxEditRight.Name = "CheckBoxEditRight"
        Me.CheckBoxEditRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxEditRight.Size = New System.Drawing.Size(50, 18)
        Me.CheckBoxEditRight.TabIndex = 2
        Me.CheckBoxEditRight.Text = "Right"
        Me.CheckBoxEditRight.UseVisualStyleBackColor = False
        '
        'LabelDestinationSurface
        '
        Me.LabelDestinationSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelDestinationSurface.AutoSize = True
        Me.LabelDestinationSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDestinationSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDestinationSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDestinationSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDestinationSurface.Location = New System.Drawing.Point(84, 27)
        Me.LabelDestinationSurface.Name = "LabelDestinationSurface"
        Me.LabelDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDestinationSurface.Size = New System.Drawing.Size(41, 14)
        Me.LabelDestinationSurface.TabIndex = 3
        Me.LabelDestinationSurface.Text = "End of:"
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
        Me.ComboBoxDestinationSurface.Location = New System.Drawing.Point(158, 23)
        Me.ComboBoxDestinationSurface.Name = "ComboBoxDestinationSurface"
        Me.ComboBoxDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxDestinationSurface.Size = New System.Drawing.Size(250, 22)
        Me.ComboBoxDestinationSurface.TabIndex = 4
        '
        'LabelTargetSurface
        '
        Me.LabelTargetSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelTargetSurface.AutoSize = True
        Me.LabelTargetSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTargetSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelTargetSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTargetSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelTargetSurface.Location = New System.Drawing.Point(84, 55)
        Me.LabelTargetSurface.Name = "LabelTargetSurface"
        Me.LabelTargetSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTargetSurface.Size = New System.Drawing.Size(47, 14)
        Me.LabelTargetSurface.TabIndex = 6
        Me.LabelTargetSurface.Text = "Against:"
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
        Me.ComboBoxTargetSurface.TabIndex = 7
        '
        'GroupBoxApplyOption
        '
        Me.GroupBoxApplyOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonCurrentStation)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonEndStation)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonAllStations)
        Me.GroupBoxApplyOption.Controls.Add(Me.ComboBoxStation)
        Me.GroupBoxApplyOption.Location = New System.Drawing.Point(9, 100)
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
        Me.RadioButtonCurrentStation.Location = New System.Drawing.Point(11, 20)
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
        Me.RadioButtonEndStation.Location = New System.Drawing.Point(11, 47)
        Me.RadioButtonEndStation.Name = "RadioButtonEndStation"
        Me.RadioButtonEndStation.Size = New System.Drawing.Size(81, 17)
        Me.RadioButtonEndStation.TabIndex = 1
        Me.RadioButtonEndStation.Text = "End station:"
        Me.RadioButtonEndStation.UseVisualStyleBackColor = True
        '
        'RadioButtonAllStations
        '
        Me.RadioButtonAllStations.AutoSize = True
        Me.RadioButtonAllStations.Location = New System.Drawing.Point(11, 74)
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
        Me.ComboBoxStation.Location = New System.Drawing.Point(158, 44)
        Me.ComboBoxStation.Name = "ComboBoxStation"
        Me.ComboBoxStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxStation.Size = New System.Drawing.Size(250, 22)
        Me.ComboBoxStation.TabIndex = 2
        '
        'GroupBoxLeftExtendOption
        '
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.NumericUpDownLeftRatioSlope)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.NumericUpDownLeftPercentSlope)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.LabelLeftRatioSlope)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftRatioSlope)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftPercentSlope)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftSameSlope)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftVertical)
        Me.GroupBoxLeftExtendOption.Controls.Add(Me.RadioButtonLeftHorizontal)
        Me.GroupBoxLeftExtendOption.Location = New System.Drawing.Point(9, 207)
        Me.GroupBoxLeftExtendOption.Name = "GroupBoxLeftExtendOption"
        Me.GroupBoxLeftExtendOption.Size = New System.Drawing.Size(215, 140)
        Me.GroupBoxLeftExtendOption.TabIndex = 10
        Me.GroupBoxLeftExtendOption.TabStop = False
        Me.GroupBoxLeftExtendOption.Text = "Left extend option"
        '
        'NumericUpDownLeftRatioSlope
        '
        Me.NumericUpDownLeftRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownLeftRatioSlope.DecimalPlaces = 2
        Me.NumericUpDownLeftRatioSlope.Location = New System.Drawing.Point(149, 115)
        Me.NumericUpDownLeftRatioSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.NumericUpDownLeftRatioSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.NumericUpDownLeftRatioSlope.Name = "NumericUpDownLeftRatioSlope"
        Me.NumericUpDownLeftRatioSlope.Size = New System.Drawing.Size(54, 20)
        Me.NumericUpDownLeftRatioSlope.TabIndex = 7
        Me.NumericUpDownLeftRatioSlope.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NumericUpDownLeftPercentSlope
        '
        Me.NumericUpDownLeftPercentSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownLeftPercentSlope.DecimalPlaces = 2
        Me.NumericUpDownLeftPercentSlope.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.NumericUpDownLeftPercentSlope.Location = New System.Drawing.Point(128, 92)
        Me.NumericUpDownLeftPercentSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.NumericUpDownLeftPercentSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.NumericUpDownLeftPercentSlope.Name = "NumericUpDownLeftPercentSlope"
        Me.NumericUpDownLeftPercentSlope.Size = New System.Drawing.Size(75, 20)
        Me.NumericUpDownLeftPercentSlope.TabIndex = 4
        Me.NumericUpDownLeftPercentSlope.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'LabelLeftRatioSlope
        '
        Me.LabelLeftRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLeftRatioSlope.AutoSize = True
        Me.LabelLeftRatioSlope.Location = New System.Drawing.Point(125, 119)
        Me.LabelLeftRatioSlope.Name = "LabelLeftRatioSlope"
        Me.LabelLeftRatioSlope.Size = New System.Drawing.Size(19, 13)
        Me.LabelLeftRatioSlope.TabIndex = 6
        Me.LabelLeftRatioSlope.Text = "1: "
        '
        'RadioButtonLeftRatioSlope
        '
        Me.RadioButtonLeftRatioSlope.AutoSize = True
        Me.RadioButtonLeftRatioSlope.Location = New System.Drawing.Point(10, 117)
        Me.RadioButtonLeftRatioSlope.Name = "RadioButtonLeftRatioSlope"
        Me.RadioButtonLeftRatioSlope.Size = New System.Drawing.Size(81, 17)
        Me.RadioButtonLeftRatioSlope.TabIndex = 5
        Me.RadioButtonLeftRatioSlope.Text = "Ratio slope:"
        Me.RadioButtonLeftRatioSlope.UseVisualStyleBackColor = True
        '
        'RadioButtonLeftPercentSlope
        '
        Me.RadioButtonLeftPercentSlope.AutoSize = True
        Me.RadioButtonLeftPercentSlope.Location = New System.Drawing.Point(10, 92)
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
        Me.RadioButtonLeftSameSlope.Location = New System.Drawing.Point(10, 69)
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
        Me.RadioButtonLeftVertical.Location = New System.Drawing.Point(10, 46)
        Me.RadioButtonLeftVertical.Name = "RadioButtonLeftVertical"
        Me.RadioButtonLeftVertical.Size = New System.Drawing.Size(60, 17)
        Me.RadioButtonLeftVertical.TabIndex = 1
        Me.RadioButtonLeftVertical.Text = "Vertical"
        Me.RadioButtonLeftVertical.UseVisualStyleBackColor = True
        '
        'RadioButtonLeftHorizontal
        '
        Me.RadioButtonLeftHorizontal.AutoSize = True
        Me.RadioButtonLeftHorizontal.Location = New System.Drawing.Point(10, 23)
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
        Me.GroupBoxRightExtendOption.Location = New System.Drawing.Point(239, 207)
        Me.GroupBoxRightExtendOption.Name = "GroupBoxRightExtendOption"
        Me.GroupBoxRightExtendOption.Size = New System.Drawing.Size(215, 140)
        Me.GroupBoxRightExtendOption.TabIndex = 11
        Me.GroupBoxRightExtendOption.TabStop = False
        Me.GroupBoxRightExtendOption.Text = "Right extend option"
        '
        'NumericUpDownRightRatioSlope
        '
        Me.NumericUpDownRightRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownRightRatioSlope.DecimalPlaces = 2
        Me.NumericUpDownRightRatioSlope.Location = New System.Drawing.Point(150, 114)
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
        Me.NumericUpDownRightPercentSlope.Location = New System.Drawing.Point(129, 91)
        Me.NumericUpDownRightPercentSlope.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.NumericUpDownRightPercentSlope.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.NumericUpDownRightPercentSlope.Name = "NumericUpDownRightPercentSlope"
        Me.NumericUpDownRightPercentSlope.Size = New System.Drawing.Size(75, 20)
        Me.NumericUpDownRightPercentSlope.TabIndex = 4
        Me.NumericUpDownRightPercentSlope.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'LabelRightRatioSlope
        '
        Me.LabelRightRatioSlope.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelRightRatioSlope.AutoSize = True
        Me.LabelRightRatioSlope.Location = New System.Drawing.Point(126, 118)
        Me.LabelRightRatioSlope.Name = "LabelRightRatioSlope"
        Me.LabelRightRatioSlope.Size = New System.Drawing.Size(19, 13)
        Me.LabelRightRatioSlope.TabIndex = 6
        Me.LabelRightRatioSlope.Text = "1: "
        '
        'RadioButtonRightRatioSlope
        '
        Me.RadioButtonRightRatioSlope.AutoSize = True
        Me.RadioButtonRightRatioSlope.Location = New System.Drawing.Point(10, 116)
        Me.RadioButtonRightRatioSlope.Name = "RadioButtonRightRatioSlope"
        Me.RadioButtonRightRatioSlope.Size = New System.Drawing.Size(81, 17)
        Me.RadioButtonRightRatioSlope.TabIndex = 5
        Me.RadioButtonRightRatioSlope.Text = "Ratio slope:"
        Me.RadioButtonRightRatioSlope.UseVisualStyleBackColor = True
        '
        'RadioButtonRightPercentSlope
        '
        Me.RadioButtonRightPercentSlope.AutoSize = True
        Me.RadioButtonRightPercentSlope.Location = New System.Drawing.Point(10, 91)
        Me.RadioButtonRightPercentSlope.Name = "RadioButtonRightPercentSlope"
        Me.RadioButtonRightPercentSlope.Size = New System.Drawing.Size(93, 17)
        Me.RadioButtonRightPercentSlope.TabIndex = 3
        Me.RadioButtonRightPercentSlope.Text = "Percent slope:"
        Me.RadioButtonRightPercentSlope.UseVisualStyleBackColor = True
        '
        'RadioButtonRightSameSlope
        '
        Me.RadioButtonRightSameSlope.AutoSize = True
        Me.RadioButtonRightSameSlope.Checked = True
        Me.RadioButtonRightSameSlope.Location = New System.Drawing.Point(10, 68)
        Me.RadioButtonRightSameSlope.Name = "RadioButtonRightSameSlope"
        Me.RadioButtonRightSameSlope.Size = New System.Drawing.Size(78, 17)
        Me.RadioButtonRightSameSlope.TabIndex = 2
        Me.RadioButtonRightSameSlope.TabStop = True
        Me.RadioButtonRightSameSlope.Text = "Continuous"
        Me.RadioButtonRightSameSlope.UseVisualStyleBackColor = True
        '
        'RadioButtonRightVertical
        '
        Me.RadioButtonRightVertical.AutoSize = True
        Me.RadioButtonRightVertical.Location = New System.Drawing.Point(10, 45)
        Me.RadioButtonRightVertical.Name = "RadioButtonRightVertical"
        Me.RadioButtonRightVertical.Size = New System.Drawing.Size(60, 17)
        Me.RadioButtonRightVertical.TabIndex = 1
        Me.RadioButtonRightVertical.Text = "Vertical"
        Me.RadioButtonRightVertical.UseVisualStyleBackColor = True
        '
        'RadioButtonRightHorizontal
        '
        Me.RadioButtonRightHorizontal.AutoSize = True
        Me.RadioButtonRightHorizontal.Location = New System.Drawing.Point(10, 22)
        Me.RadioButtonRightHorizontal.Name = "RadioButtonRightHorizontal"
        Me.RadioButtonRightHorizontal.Size = New System.Drawing.Size(72, 17)
        Me.RadioButtonRightHorizontal.TabIndex = 0
        Me.RadioButtonRightHorizontal.Text = "Horizontal"
        Me.RadioButtonRightHorizontal.UseVisualStyleBackColor = True
        '
        'ButtonBatch
        '
        Me.ButtonBatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBatch.AutoSize = True
        Me.ButtonBatch.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.ButtonBatch.Location = New System.Drawing.Point(358, 353)
        Me.ButtonBatch.Name = "ButtonBatch"
        Me.ButtonBatch.Size = New System.Drawing.Size(96, 24)
        Me.ButtonBatch.TabIndex = 12
        Me.ButtonBatch.Text = "&Extend"
        Me.ButtonBatch.UseVisualStyleBackColor = False
        '
        'GroupBoxExtend
        '
        Me.GroupBoxExtend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxExtend.Controls.Add(Me.ButtonDestinationSurface)
        Me.GroupBoxExtend.Controls.Add(Me.CheckBoxEditLeft)
        Me.GroupBoxExtend.Controls.Add(Me.ButtonTargetSurface)
        Me.GroupBoxExtend.Controls.Add(Me.LabelDestinationSurface)
        Me.GroupBoxExtend.Controls.Add(Me.CheckBoxEditRight)
        Me.GroupBoxExtend.Controls.Add(Me.ComboBoxTargetSurface)
        Me.GroupBoxExtend.Controls.Add(Me.LabelTargetSurface)
        Me.GroupBoxExtend.Controls.Add(Me.ComboBoxDestinationSurface)
        Me.GroupBoxExtend.Location = New System.Drawing.Point(9, 4)
        Me.GroupBoxExtend.Name = "GroupBoxExtend"
        Me.GroupBoxExtend.Size = New System.Drawing.Size(445, 90)
        Me.GroupBoxExtend.TabIndex = 13
        Me.GroupBoxExtend.TabStop = False
        Me.GroupBoxExtend.Text = "Extend"
        '
        'ButtonDestinationSurface
        '
        Me.ButtonDestinationSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationSurface.AutoSize = True
        Me.ButtonDestinationSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationSurface.Location = New System.Drawing.Point(414, 22)
        Me.ButtonDestinationSurface.Name = "ButtonDestinationSurface"
        Me.ButtonDestinationSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationSurface.TabIndex = 5
        Me.ButtonDestinationSurface.UseVisualStyleBackColor = True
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
        Me.ButtonTargetSurface.TabIndex = 8
        Me.ButtonTargetSurface.UseVisualStyleBackColor = True
        '
        'ControlBatchExtendAcrossSections
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.GroupBoxRightExtendOption)
        Me.Controls.Add(Me.GroupBoxLeftExtendOption)
        Me.Controls.Add(Me.GroupBoxApplyOption)
        Me.Controls.Add(Me.ButtonBatch)
        Me.Controls.Add(Me.GroupBoxExtend)
        Me.Name = "ControlBatchExtendAcrossSections"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.GroupBoxApplyOption.ResumeLayout(False)
        Me.GroupBoxApplyOption.PerformLayout()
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
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents CheckBoxEditLeft As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxEditRight As System.Windows.Forms.CheckBox
    Public WithEvents ComboBoxDestinationSurface As System.Windows.Forms.ComboBox
    Public WithEvents ComboBoxTargetSurface As System.Windows.Forms.ComboBox
    Public WithEvents LabelDestinationSurface As System.Windows.Forms.Label
    Public WithEvents LabelTargetSurface As System.Windows.Forms.Label
    Public WithEvents GroupBoxApplyOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonCurrentStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonEndStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonAllStations As System.Windows.Forms.RadioButton
    Public WithEvents ComboBoxStation As System.Windows.Forms.ComboBox
    Public WithEvents ButtonBatch As System.Windows.Forms.Button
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
    Friend WithEvents ButtonDestinationSurface As System.Windows.Forms.Button
    Friend WithEvents ButtonTargetSurface As System.Windows.Forms.Button
    Friend WithEvents GroupBoxExtend As System.Windows.Forms.GroupBox

End Class
