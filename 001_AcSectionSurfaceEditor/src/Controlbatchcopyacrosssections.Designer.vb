<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlBatchCopyAcrossSections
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
        Me.LabelDestinationSurface = New System.Windows.Forms.Label
        Me.ComboBoxDestinationSurface = New System.Windows.Forms.ComboBox
        Me.GroupBoxApplyOption = New System.Windows.Forms.GroupBox
        Me.RadioButtonCurrentStation = New System.Windows.Forms.RadioButton
        Me.RadioButtonEndStation = New System.Windows.Forms.RadioButton
        Me.RadioButtonAllStations = New System.Windows.Forms.RadioButton
        Me.ComboBoxStation = New System.Windows.Forms.ComboBox
        Me.ButtonBatch = New System.Windows.Forms.Button
        Me.ButtonSourceSurface = New System.Windows.Forms.Button
        Me.ButtonDestinationSurface = New System.Windows.Forms.Button
        Me.GroupBoxApplyOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelSourceSurface
        '
        Me.LabelSourceSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelSourceSurface.AutoSize = True
        Me.LabelSourceSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSourceSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSourceSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSourceSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSourceSurface.Location = New System.Drawing.Point(11, 10)
        Me.LabelSourceSurface.Name = "LabelSourceSurface"
        Me.LabelSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSourceSurface.Size = New System.Drawing.Size(86, 14)
        Me.LabelSourceSurface.TabIndex = 0
        Me.LabelSourceSurface.Text = "Source surface:"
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
        Me.ComboBoxSourceSurface.Location = New System.Drawing.Point(144, 11)
        Me.ComboBoxSourceSurface.Name = "ComboBoxSourceSurface"
        Me.ComboBoxSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxSourceSurface.Size = New System.Drawing.Size(265, 22)
        Me.ComboBoxSourceSurface.TabIndex = 1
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
        Me.LabelDestinationSurface.Location = New System.Drawing.Point(11, 45)
        Me.LabelDestinationSurface.Name = "LabelDestinationSurface"
        Me.LabelDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDestinationSurface.Size = New System.Drawing.Size(104, 14)
        Me.LabelDestinationSurface.TabIndex = 3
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
        Me.ComboBoxDestinationSurface.Location = New System.Drawing.Point(144, 46)
        Me.ComboBoxDestinationSurface.Name = "ComboBoxDestinationSurface"
        Me.ComboBoxDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxDestinationSurface.Size = New System.Drawing.Size(265, 22)
        Me.ComboBoxDestinationSurface.TabIndex = 4
        '
        'GroupBoxApplyOption
        '
        Me.GroupBoxApplyOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonCurrentStation)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonEndStation)
        Me.GroupBoxApplyOption.Controls.Add(Me.RadioButtonAllStations)
        Me.GroupBoxApplyOption.Controls.Add(Me.ComboBoxStation)
        Me.GroupBoxApplyOption.Location = New System.Drawing.Point(5, 71)
        Me.GroupBoxApplyOption.Name = "GroupBoxApplyOption"
        Me.GroupBoxApplyOption.Size = New System.Drawing.Size(450, 105)
        Me.GroupBoxApplyOption.TabIndex = 6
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
        Me.RadioButtonEndStation.Size = New System.Drawing.Size(78, 17)
        Me.RadioButtonEndStation.TabIndex = 1
        Me.RadioButtonEndStation.Text = "End station"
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
        Me.ComboBoxStation.Location = New System.Drawing.Point(139, 46)
        Me.ComboBoxStation.Name = "ComboBoxStation"
        Me.ComboBoxStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxStation.Size = New System.Drawing.Size(300, 22)
        Me.ComboBoxStation.TabIndex = 2
        '
        'ButtonBatch
        '
        Me.ButtonBatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBatch.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ButtonBatch.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBatch.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonBatch.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonBatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonBatch.Location = New System.Drawing.Point(359, 191)
        Me.ButtonBatch.Name = "ButtonBatch"
        Me.ButtonBatch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonBatch.Size = New System.Drawing.Size(96, 24)
        Me.ButtonBatch.TabIndex = 7
        Me.ButtonBatch.Text = "&Copy"
        Me.ButtonBatch.UseVisualStyleBackColor = False
        '
        'ButtonSourceSurface
        '
        Me.ButtonSourceSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSourceSurface.AutoSize = True
        Me.ButtonSourceSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonSourceSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonSourceSurface.Location = New System.Drawing.Point(415, 10)
        Me.ButtonSourceSurface.Name = "ButtonSourceSurface"
        Me.ButtonSourceSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonSourceSurface.TabIndex = 2
        Me.ButtonSourceSurface.UseVisualStyleBackColor = True
        '
        'ButtonDestinationSurface
        '
        Me.ButtonDestinationSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationSurface.AutoSize = True
        Me.ButtonDestinationSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationSurface.Location = New System.Drawing.Point(415, 45)
        Me.ButtonDestinationSurface.Name = "ButtonDestinationSurface"
        Me.ButtonDestinationSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationSurface.TabIndex = 5
        Me.ButtonDestinationSurface.UseVisualStyleBackColor = True
        '
        'ControlBatchCopyAcrossSections
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.ButtonSourceSurface)
        Me.Controls.Add(Me.ButtonDestinationSurface)
        Me.Controls.Add(Me.LabelSourceSurface)
        Me.Controls.Add(Me.ComboBoxSourceSurface)
        Me.Controls.Add(Me.LabelDestinationSurface)
        Me.Controls.Add(Me.ComboBoxDestinationSurface)
        Me.Controls.Add(Me.GroupBoxApplyOption)
        Me.Controls.Add(Me.ButtonBatch)
        Me.Name = "ControlBatchCopyAcrossSections"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.GroupBoxApplyOption.ResumeLayout(False)
        Me.GroupBoxApplyOption.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents LabelSourceSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxSourceSurface As System.Windows.Forms.ComboBox
    Public WithEvents LabelDestinationSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxDestinationSurface As System.Windows.Forms.ComboBox
    Public WithEvents GroupBoxApplyOption As System.Windows.Forms.GroupBox
    Public WithEvents RadioButtonCurrentStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonEndStation As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonAllStations As System.Windows.Forms.RadioButton
    Public WithEvents ComboBoxStation As System.Windows.Forms.ComboBox
    Public WithEvents ButtonBatch As System.Windows.Forms.Button
    Friend WithEvents ButtonSourceSurface As System.Windows.Forms.Button
    Friend WithEvents ButtonDestinationSurface As System.Windows.Forms.Button

End Class
