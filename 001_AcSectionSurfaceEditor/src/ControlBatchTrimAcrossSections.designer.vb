<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlBatchTrimAcrossSections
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
        Me.CheckBoxEditLeft = New System.Windows.Forms.CheckBox
        Me.CheckBoxEditRight = New System.Windows.Forms.CheckBox
        Me.LabelDestinationSurface = New System.Windows.Forms.Label
        Me.ComboBoxDestinationSurface = New System.Windows.Forms.ComboBox
        Me.LabelTargetSurface = New System.Windows.Forms.Label
        Me.ComboBoxTargetSurface = New System.Windows.Forms.ComboBox
        Me.GroupBoxApplyOption = New System.Windows.Forms.GroupBox
        Me.RadioButtonCurrentStation = New System.Windows.Forms.RadioButton
        Me.RadioButtonEndStation = New System.Windows.Forms.RadioButton
        Me.RadioButtonAllStations = New System.Windows.Forms.RadioButton
        Me.ComboBoxStation = New System.Windows.Forms.ComboBox
        Me.ButtonBatch = New System.Windows.Forms.Button
        Me.ButtonTargetSurface = New System.Windows.Forms.Button
        Me.ButtonDestinationSurface = New System.Windows.Forms.Button
        Me.GroupBoxTrim = New System.Windows.Forms.GroupBox
        Me.GroupBoxApplyOption.SuspendLayout()
        Me.GroupBoxTrim.SuspendLayout()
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
        Me.LabelDestinationSurface.Location = New System.Drawing.Point(85, 27)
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
        Me.LabelTargetSurface.Location = New System.Drawing.Point(85, 55)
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
        Me.GroupBoxApplyOption.Location = New System.Drawing.Point(9, 101)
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
        Me.RadioButtonEndStation.Location = New System.Drawing.Point(11, 46)
        Me.RadioButtonEndStation.Name = "RadioButtonEndStation"
        Me.RadioButtonEndStation.Size = New System.Drawing.Size(81, 17)
        Me.RadioButtonEndStation.TabIndex = 1
        Me.RadioButtonEndStation.Text = "End station:"
        Me.RadioButtonEndStation.UseVisualStyleBackColor = True
        '
        'RadioButtonAllStations
        '
        Me.RadioButtonAllStations.AutoSize = True
        Me.RadioButtonAllStations.Location = New System.Drawing.Point(11, 72)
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
        Me.ComboBoxStation.Location = New System.Drawing.Point(158, 43)
        Me.ComboBoxStation.Name = "ComboBoxStation"
        Me.ComboBoxStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxStation.Size = New System.Drawing.Size(251, 22)
        Me.ComboBoxStation.TabIndex = 2
        '
        'ButtonBatch
        '
        Me.ButtonBatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBatch.AutoSize = True
        Me.ButtonBatch.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBatch.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonBatch.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonBatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonBatch.Location = New System.Drawing.Point(358, 207)
        Me.ButtonBatch.Name = "ButtonBatch"
        Me.ButtonBatch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonBatch.Size = New System.Drawing.Size(96, 24)
        Me.ButtonBatch.TabIndex = 10
        Me.ButtonBatch.Text = "&Trim"
        Me.ButtonBatch.UseVisualStyleBackColor = False
        '
        'ButtonTargetSurface
        '
        Me.ButtonTargetSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTargetSurface.AutoSize = True
        Me.ButtonTargetSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonTargetSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonTargetSurface.Location = New System.Drawing.Point(415, 50)
        Me.ButtonTargetSurface.Name = "ButtonTargetSurface"
        Me.ButtonTargetSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonTargetSurface.TabIndex = 8
        Me.ButtonTargetSurface.UseVisualStyleBackColor = True
        '
        'ButtonDestinationSurface
        '
        Me.ButtonDestinationSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationSurface.AutoSize = True
        Me.ButtonDestinationSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationSurface.Location = New System.Drawing.Point(415, 22)
        Me.ButtonDestinationSurface.Name = "ButtonDestinationSurface"
        Me.ButtonDestinationSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationSurface.TabIndex = 5
        Me.ButtonDestinationSurface.UseVisualStyleBackColor = True
        '
        'GroupBoxTrim
        '
        Me.GroupBoxTrim.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxTrim.Controls.Add(Me.ComboBoxDestinationSurface)
        Me.GroupBoxTrim.Controls.Add(Me.LabelDestinationSurface)
        Me.GroupBoxTrim.Controls.Add(Me.ComboBoxTargetSurface)
        Me.GroupBoxTrim.Controls.Add(Me.LabelTargetSurface)
        Me.GroupBoxTrim.Controls.Add(Me.CheckBoxEditRight)
        Me.GroupBoxTrim.Controls.Add(Me.CheckBoxEditLeft)
        Me.GroupBoxTrim.Controls.Add(Me.ButtonTargetSurface)
        Me.GroupBoxTrim.Controls.Add(Me.ButtonDestinationSurface)
        Me.GroupBoxTrim.Location = New System.Drawing.Point(9, 5)
        Me.GroupBoxTrim.Name = "GroupBoxTrim"
        Me.GroupBoxTrim.Size = New System.Drawing.Size(445, 90)
        Me.GroupBoxTrim.TabIndex = 11
        Me.GroupBoxTrim.TabStop = False
        Me.GroupBoxTrim.Text = "Trim"
        '
        'ControlBatchTrimAcrossSections
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.GroupBoxApplyOption)
        Me.Controls.Add(Me.ButtonBatch)
        Me.Controls.Add(Me.GroupBoxTrim)
        Me.Name = "ControlBatchTrimAcrossSections"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.GroupBoxApplyOption.ResumeLayout(False)
        Me.GroupBoxApplyOption.PerformLayout()
        Me.GroupBoxTrim.ResumeLayout(False)
        Me.GroupBoxTrim.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents CheckBoxEditLeft As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxEditRight As System.Windows.Forms.CheckBox
    Public WithEvents LabelDestinationSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxDestinationSurface As System.Windows.Forms.ComboBox
    Public WithEvents LabelTargetSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxTargetSurface As System.Windows.Forms.ComboBox
    Public WithEvents GroupBoxApplyOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonCurrentStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonEndStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonAllStations As System.Windows.Forms.RadioButton
    Public WithEvents ComboBoxStation As System.Windows.Forms.ComboBox
    Public WithEvents ButtonBatch As System.Windows.Forms.Button
    Friend WithEvents ButtonTargetSurface As System.Windows.Forms.Button
    Friend WithEvents ButtonDestinationSurface As System.Windows.Forms.Button
    Friend WithEvents GroupBoxTrim As System.Windows.Forms.GroupBox

End Class
