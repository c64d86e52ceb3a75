<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlCopySurface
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
        Me.ButtonCopy = New System.Windows.Forms.Button()
        Me.ComboBoxSourceSurface = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.m_chkVOCloseEnds = New System.Windows.Forms.CheckBox()
        Me.m_lblVO = New System.Windows.Forms.Label()
        Me.m_txtVO = New System.Windows.Forms.TextBox()
        Me.m_gbVO = New System.Windows.Forms.GroupBox()
        Me.m_btnVO = New System.Windows.Forms.Button()
        Me.m_gbHO = New System.Windows.Forms.GroupBox()
        Me.m_lblHO_Options_Right = New System.Windows.Forms.Label()
        Me.m_btnRightFeature = New System.Windows.Forms.Button()
        Me.m_cbHO_Options_Right = New System.Windows.Forms.ComboBox()
        Me.m_btnLeftFeature = New System.Windows.Forms.Button()
        Me.m_lblRightFeature = New System.Windows.Forms.Label()
        Me.m_lblLeftFeature = New System.Windows.Forms.Label()
        Me.m_txtRightFeature = New System.Windows.Forms.TextBox()
        Me.m_txtLeftFeature = New System.Windows.Forms.TextBox()
        Me.m_lblHO_Options_Left = New System.Windows.Forms.Label()
        Me.m_cbHO_Options_Left = New System.Windows.Forms.ComboBox()
        Me.m_btnHO_Right = New System.Windows.Forms.Button()
        Me.m_btnHO_Left = New System.Windows.Forms.Button()
        Me.m_txtHO_Right = New System.Windows.Forms.TextBox()
        Me.m_txtHO_Left = New System.Windows.Forms.TextBox()
        Me.m_lblHO_Right = New System.Windows.Forms.Label()
        Me.m_lblHO_Left = New System.Windows.Forms.Label()
        Me.m_chkHO = New System.Windows.Forms.CheckBox()
        Me.m_cbStaOptions = New System.Windows.Forms.ComboBox()
        Me.m_cbStations = New System.Windows.Forms.ComboBox()
        Me.m_lblStationOptions = New System.Windows.Forms.Label()
        Me.m_lblEndStation = New System.Windows.Forms.Label()
        Me.m_gbStationRange = New System.Windows.Forms.GroupBox()
        Me.ButtonSourceSurface = New System.Windows.Forms.Button()
        Me.ButtonDestinationSurface = New System.Windows.Forms.Button()
        Me.m_lblDestSurface = New System.Windows.Forms.Label()
        Me.ComboBoxDestinationSurface = New System.Windows.Forms.ComboBox()
        Me.m_btnNewSurface = New System.Windows.Forms.Button()
        Me.m_gbVO.SuspendLayout()
        Me.m_gbHO.SuspendLayout()
        Me.m_gbStationRange.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonCopy
        '
        Me.ButtonCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCopy.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonCopy.Enabled = False
        Me.ButtonCopy.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonCopy.Location = New System.Drawing.Point(355, 464)
        Me.ButtonCopy.Name = "ButtonCopy"
        Me.ButtonCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonCopy.Size = New System.Drawing.Size(96, 24)
        Me.ButtonCopy.TabIndex = 8
        Me.ButtonCopy.Text = "&Copy"
        Me.ButtonCopy.UseCompatibleTextRendering = True
        Me.ButtonCopy.UseVisualStyleBackColor = False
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
        Me.ComboBoxSourceSurface.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(15, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(86, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Source surface:"
        '
        'm_chkVOCloseEnds
        '
        Me.m_chkVOCloseEnds.AutoSize = True
        Me.m_chkVOCloseEnds.Location = New System.Drawing.Point(146, 49)
        Me.m_chkVOCloseEnds.Name = "m_chkVOCloseEnds"
        Me.m_chkVOCloseEnds.Size = New System.Drawing.Size(122, 17)
        Me.m_chkVOCloseEnds.TabIndex = 12
        Me.m_chkVOCloseEnds.Text = "Close ends vertically"
        Me.m_chkVOCloseEnds.UseVisualStyleBackColor = True
        '
        'm_lblVO
        '
        Me.m_lblVO.AutoSize = True
        Me.m_lblVO.Location = New System.Drawing.Point(6, 27)
        Me.m_lblVO.Name = "m_lblVO"
        Me.m_lblVO.Size = New System.Drawing.Size(74, 13)
        Me.m_lblVO.TabIndex = 13
        Me.m_lblVO.Text = "Vertical offset:"
        '
        'm_txtVO
        '
        Me.m_txtVO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtVO.Location = New System.Drawing.Point(146, 23)
        Me.m_txtVO.Name = "m_txtVO"
        Me.m_txtVO.Size = New System.Drawing.Size(220, 20)
        Me.m_txtVO.TabIndex = 14
        Me.m_txtVO.Text = "0"
        '
        'm_gbVO
        '
        Me.m_gbVO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_gbVO.Controls.Add(Me.m_btnVO)
        Me.m_gbVO.Controls.Add(Me.m_chkVOCloseEnds)
        Me.m_gbVO.Controls.Add(Me.m_txtVO)
        Me.m_gbVO.Controls.Add(Me.m_lblVO)
        Me.m_gbVO.Location = New System.Drawing.Point(12, 166)
        Me.m_gbVO.Name = "m_gbVO"
        Me.m_gbVO.Size = New System.Drawing.Size(439, 75)
        Me.m_gbVO.TabIndex = 15
        Me.m_gbVO.TabStop = False
        Me.m_gbVO.Text = "Vertical Offset"
        '
        'm_btnVO
        '
        Me.m_btnVO.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnVO.BackgroundImage = My.Resources.Resources.generic_pick_point
        Me.m_btnVO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnVO.Location = New System.Drawing.Point(372, 20)
        Me.m_btnVO.Name = "m_btnVO"
        Me.m_btnVO.Size = New System.Drawing.Size(24, 24)
        Me.m_btnVO.TabIndex = 15
        Me.m_btnVO.UseVisualStyleBackColor = True
        '
        'm_gbHO
        '
        Me.m_gbHO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_gbHO.Controls.Add(Me.m_lblHO_Options_Right)
        Me.m_gbHO.Controls.Add(Me.m_btnRightFeature)
        Me.m_gbHO.Controls.Add(Me.m_cbHO_Options_Right)
        Me.m_gbHO.Controls.Add(Me.m_btnLeftFeature)
        Me.m_gbHO.Controls.Add(Me.m_lblRightFeature)
        Me.m_gbHO.Controls.Add(Me.m_lblLeftFeature)
        Me.m_gbHO.Controls.Add(Me.m_txtRightFeature)
        Me.m_gbHO.Controls.Add(Me.m_txtLeftFeature)
        Me.m_gbHO.Controls.Add(Me.m_lblHO_Options_Left)
        Me.m_gbHO.Controls.Add(Me.m_cbHO_Options_Left)
        Me.m_gbHO.Controls.Add(Me.m_btnHO_Right)
        Me.m_gbHO.Controls.Add(Me.m_btnHO_Left)
        Me.m_gbHO.Controls.Add(Me.m_txtHO_Right)
        Me.m_gbHO.Controls.Add(Me.m_txtHO_Left)
        Me.m_gbHO.Controls.Add(Me.m_lblHO_Right)
        Me.m_gbHO.Controls.Add(Me.m_lblHO_Left)
        Me.m_gbHO.Controls.Add(Me.m_chkHO)
        Me.m_gbHO.Location = New System.Drawing.Point(12, 247)
        Me.m_gbHO.Name = "m_gbHO"
        Me.m_gbHO.Size = New System.Drawing.Size(439, 210)
        Me.m_gbHO.TabIndex = 16
        Me.m_gbHO.TabStop = False
        '
        'm_lblHO_Options_Right
        '
        Me.m_lblHO_Options_Right.AutoSize = True
        Me.m_lblHO_Options_Right.Location = New System.Drawing.Point(6, 127)
        Me.m_lblHO_Options_Right.Name = "m_lblHO_Options_Right"
        Me.m_lblHO_Options_Right.Size = New System.Drawing.Size(102, 13)
        Me.m_lblHO_Options_Right.TabIndex = 26
        Me.m_lblHO_Options_Right.Text = "Right offset method:"
        '
        'm_btnRightFeature
        '
        Me.m_btnRightFeature.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnRightFeature.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.m_btnRightFeature.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnRightFeature.Location = New System.Drawing.Point(372, 180)
        Me.m_btnRightFeature.Name = "m_btnRightFeature"
        Me.m_btnRightFeature.Size = New System.Drawing.Size(24, 24)
        Me.m_btnRightFeature.TabIndex = 24
        Me.m_btnRightFeature.UseVisualStyleBackColor = True
        '
        'm_cbHO_Options_Right
        '
        Me.m_cbHO_Options_Right.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cbHO_Options_Right.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbHO_Options_Right.FormattingEnabled = True
        Me.m_cbHO_Options_Right.Items.AddRange(New Object() {"By distance", "By feature"})
        Me.m_cbHO_Options_Right.Location = New System.Drawing.Point(146, 123)
        Me.m_cbHO_Options_Right.Name = "m_cbHO_Options_Right"
        Me.m_cbHO_Options_Right.Size = New System.Drawing.Size(250, 21)
        Me.m_cbHO_Options_Right.TabIndex = 25
        '
        'm_btnLeftFeature
        '
        Me.m_btnLeftFeature.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnLeftFeature.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.m_btnLeftFeature.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnLeftFeature.Location = New System.Drawing.Point(372, 80)
        Me.m_btnLeftFeature.Name = "m_btnLeftFeature"
        Me.m_btnLeftFeature.Size = New System.Drawing.Size(24, 24)
        Me.m_btnLeftFeature.TabIndex = 17
        Me.m_btnLeftFeature.UseVisualStyleBackColor = True
        '
        'm_lblRightFeature
        '
        Me.m_lblRightFeature.AutoSize = True
        Me.m_lblRightFeature.Location = New System.Drawing.Point(6, 186)
        Me.m_lblRightFeature.Name = "m_lblRightFeature"
        Me.m_lblRightFeature.Size = New System.Drawing.Size(71, 13)
        Me.m_lblRightFeature.TabIndex = 23
        Me.m_lblRightFeature.Text = "Right feature:"
        '
        'm_lblLeftFeature
        '
        Me.m_lblLeftFeature.AutoSize = True
        Me.m_lblLeftFeature.Location = New System.Drawing.Point(6, 86)
        Me.m_lblLeftFeature.Name = "m_lblLeftFeature"
        Me.m_lblLeftFeature.Size = New System.Drawing.Size(64, 13)
        Me.m_lblLeftFeature.TabIndex = 22
        Me.m_lblLeftFeature.Text = "Left feature:"
        '
        'm_txtRightFeature
        '
        Me.m_txtRightFeature.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtRightFeature.Location = New System.Drawing.Point(146, 182)
        Me.m_txtRightFeature.Name = "m_txtRightFeature"
        Me.m_txtRightFeature.ReadOnly = True
        Me.m_txtRightFeature.Size = New System.Drawing.Size(220, 20)
        Me.m_txtRightFeature.TabIndex = 21
        '
        'm_txtLeftFeature
        '
        Me.m_txtLeftFeature.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtLeftFeature.Location = New System.Drawing.Point(146, 82)
        Me.m_txtLeftFeature.Name = "m_txtLeftFeature"
        Me.m_txtLeftFeature.ReadOnly = True
        Me.m_txtLeftFeature.Size = New System.Drawing.Size(220, 20)
        Me.m_txtLeftFeature.TabIndex = 20
        '
        'm_lblHO_Options_Left
        '
        Me.m_lblHO_Options_Left.AutoSize = True
        Me.m_lblHO_Options_Left.Location = New System.Drawing.Point(6, 27)
        Me.m_lblHO_Options_Left.Name = "m_lblHO_Options_Left"
        Me.m_lblHO_Options_Left.Size = New System.Drawing.Size(95, 13)
        Me.m_lblHO_Options_Left.TabIndex = 19
        Me.m_lblHO_Options_Left.Text = "Left offset method:"
        '
        'm_cbHO_Options_Left
        '
        Me.m_cbHO_Options_Left.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cbHO_Options_Left.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbHO_Options_Left.FormattingEnabled = True
        Me.m_cbHO_Options_Left.Items.AddRange(New Object() {"By distance", "By feature"})
        Me.m_cbHO_Options_Left.Location = New System.Drawing.Point(146, 23)
        Me.m_cbHO_Options_Left.Name = "m_cbHO_Options_Left"
        Me.m_cbHO_Options_Left.Size = New System.Drawing.Size(250, 21)
        Me.m_cbHO_Options_Left.TabIndex = 18
        '
        'm_btnHO_Right
        '
        Me.m_btnHO_Right.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnHO_Right.BackgroundImage = My.Resources.Resources.generic_pick_point
        Me.m_btnHO_Right.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnHO_Right.Location = New System.Drawing.Point(372, 150)
        Me.m_btnHO_Right.Name = "m_btnHO_Right"
        Me.m_btnHO_Right.Size = New System.Drawing.Size(24, 24)
        Me.m_btnHO_Right.TabIndex = 17
        Me.m_btnHO_Right.UseVisualStyleBackColor = True
        '
        'm_btnHO_Left
        '
        Me.m_btnHO_Left.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnHO_Left.BackgroundImage = My.Resources.Resources.generic_pick_point
        Me.m_btnHO_Left.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnHO_Left.Location = New System.Drawing.Point(372, 50)
        Me.m_btnHO_Left.Name = "m_btnHO_Left"
        Me.m_btnHO_Left.Size = New System.Drawing.Size(24, 24)
        Me.m_btnHO_Left.TabIndex = 16
        Me.m_btnHO_Left.UseVisualStyleBackColor = True
        '
        'm_txtHO_Right
        '
        Me.m_txtHO_Right.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtHO_Right.Location = New System.Drawing.Point(146, 152)
        Me.m_txtHO_Right.Name = "m_txtHO_Right"
        Me.m_txtHO_Right.Size = New System.Drawing.Size(220, 20)
        Me.m_txtHO_Right.TabIndex = 4
        Me.m_txtHO_Right.Text = "0"
        '
        'm_txtHO_Left
        '
        Me.m_txtHO_Left.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtHO_Left.Location = New System.Drawing.Point(146, 52)
        Me.m_txtHO_Left.Name = "m_txtHO_Left"
        Me.m_txtHO_Left.Size = New System.Drawing.Size(220, 20)
        Me.m_txtHO_Left.TabIndex = 3
        Me.m_txtHO_Left.Text = "0"
        '
        'm_lblHO_Right
        '
        Me.m_lblHO_Right.AutoSize = True
        Me.m_lblHO_Right.Location = New System.Drawing.Point(8, 156)
        Me.m_lblHO_Right.Name = "m_lblHO_Right"
        Me.m_lblHO_Right.Size = New System.Drawing.Size(64, 13)
        Me.m_lblHO_Right.TabIndex = 2
        Me.m_lblHO_Right.Text = "Right offset:"
        '
        'm_lblHO_Left
        '
        Me.m_lblHO_Left.AutoSize = True
        Me.m_lblHO_Left.Location = New System.Drawing.Point(8, 56)
        Me.m_lblHO_Left.Name = "m_lblHO_Left"
        Me.m_lblHO_Left.Size = New System.Drawing.Size(57, 13)
        Me.m_lblHO_Left.TabIndex = 1
        Me.m_lblHO_Left.Text = "Left offset:"
        '
        'm_chkHO
        '
        Me.m_chkHO.AutoSize = True
        Me.m_chkHO.Location = New System.Drawing.Point(6, 0)
        Me.m_chkHO.Name = "m_chkHO"
        Me.m_chkHO.Size = New System.Drawing.Size(104, 17)
        Me.m_chkHO.TabIndex = 0
        Me.m_chkHO.Text = "Horizontal Offset"
        Me.m_chkHO.UseVisualStyleBackColor = True
        '
        'm_cbStaOptions
        '
        Me.m_cbStaOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cbStaOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbStaOptions.FormattingEnabled = True
        Me.m_cbStaOptions.Items.AddRange(New Object() {"To current station only", "From current station to specified end station", "To all stations"})
        Me.m_cbStaOptions.Location = New System.Drawing.Point(146, 20)
        Me.m_cbStaOptions.Name = "m_cbStaOptions"
        Me.m_cbStaOptions.Size = New System.Drawing.Size(250, 21)
        Me.m_cbStaOptions.TabIndex = 17
        '
        'm_cbStations
        '
        Me.m_cbStations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cbStations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbStations.FormattingEnabled = True
        Me.m_cbStations.Location = New System.Drawing.Point(146, 47)
        Me.m_cbStations.Name = "m_cbStations"
        Me.m_cbStations.Size = New System.Drawing.Size(250, 21)
        Me.m_cbStations.TabIndex = 18
        '
        'm_lblStationOptions
        '
        Me.m_lblStationOptions.AutoSize = True
        Me.m_lblStationOptions.BackColor = System.Drawing.SystemColors.Control
        Me.m_lblStationOptions.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_lblStationOptions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_lblStationOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.m_lblStationOptions.Location = New System.Drawing.Point(8, 23)
        Me.m_lblStationOptions.Name = "m_lblStationOptions"
        Me.m_lblStationOptions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.m_lblStationOptions.Size = New System.Drawing.Size(38, 14)
        Me.m_lblStationOptions.TabIndex = 19
        Me.m_lblStationOptions.Text = "Apply:"
        '
        'm_lblEndStation
        '
        Me.m_lblEndStation.AutoSize = True
        Me.m_lblEndStation.BackColor = System.Drawing.SystemColors.Control
        Me.m_lblEndStation.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_lblEndStation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_lblEndStation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.m_lblEndStation.Location = New System.Drawing.Point(8, 50)
        Me.m_lblEndStation.Name = "m_lblEndStation"
        Me.m_lblEndStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.m_lblEndStation.Size = New System.Drawing.Size(63, 14)
        Me.m_lblEndStation.TabIndex = 20
        Me.m_lblEndStation.Text = "End station:"
        '
        'm_gbStationRange
        '
        Me.m_gbStationRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_gbStationRange.Controls.Add(Me.m_lblEndStation)
        Me.m_gbStationRange.Controls.Add(Me.m_cbStaOptions)
        Me.m_gbStationRange.Controls.Add(Me.m_lblStationOptions)
        Me.m_gbStationRange.Controls.Add(Me.m_cbStations)
        Me.m_gbStationRange.Location = New System.Drawing.Point(12, 80)
        Me.m_gbStationRange.Name = "m_gbStationRange"
        Me.m_gbStationRange.Size = New System.Drawing.Size(439, 80)
        Me.m_gbStationRange.TabIndex = 21
        Me.m_gbStationRange.TabStop = False
        Me.m_gbStationRange.Text = "Station Range"
        '
        'ButtonSourceSurface
        '
        Me.ButtonSourceSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSourceSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonSourceSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonSourceSurface.Location = New System.Drawing.Point(414, 22)
        Me.ButtonSourceSurface.Name = "ButtonSourceSurface"
        Me.ButtonSourceSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonSourceSurface.TabIndex = 2
        Me.ButtonSourceSurface.UseVisualStyleBackColor = True
        '
        'ButtonDestinationSurface
        '
        Me.ButtonDestinationSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationSurface.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationSurface.Location = New System.Drawing.Point(384, 50)
        Me.ButtonDestinationSurface.Name = "ButtonDestinationSurface"
        Me.ButtonDestinationSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationSurface.TabIndex = 24
        Me.ButtonDestinationSurface.UseVisualStyleBackColor = True
        '
        'm_lblDestSurface
        '
        Me.m_lblDestSurface.AutoSize = True
        Me.m_lblDestSurface.BackColor = System.Drawing.SystemColors.Control
        Me.m_lblDestSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.m_lblDestSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_lblDestSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.m_lblDestSurface.Location = New System.Drawing.Point(15, 55)
        Me.m_lblDestSurface.Name = "m_lblDestSurface"
        Me.m_lblDestSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.m_lblDestSurface.Size = New System.Drawing.Size(104, 14)
        Me.m_lblDestSurface.TabIndex = 22
        Me.m_lblDestSurface.Text = "Destination surface:"
        Me.m_lblDestSurface.TextAlign = System.Drawing.ContentAlignment.TopRight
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
        Me.ComboBoxDestinationSurface.Location = New System.Drawing.Point(158, 51)
        Me.ComboBoxDestinationSurface.Name = "ComboBoxDestinationSurface"
        Me.ComboBoxDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxDestinationSurface.Size = New System.Drawing.Size(220, 22)
        Me.ComboBoxDestinationSurface.TabIndex = 23
        '
        'm_btnNewSurface
        '
        Me.m_btnNewSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnNewSurface.BackgroundImage = My.Resources.Resources.surface_create
        Me.m_btnNewSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnNewSurface.Location = New System.Drawing.Point(414, 50)
        Me.m_btnNewSurface.Name = "m_btnNewSurface"
        Me.m_btnNewSurface.Size = New System.Drawing.Size(24, 24)
        Me.m_btnNewSurface.TabIndex = 25
        Me.m_btnNewSurface.UseVisualStyleBackColor = True
        '
        'ControlCopySurface
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.m_btnNewSurface)
        Me.Controls.Add(Me.ButtonDestinationSurface)
        Me.Controls.Add(Me.m_lblDestSurface)
        Me.Controls.Add(Me.ComboBoxDestinationSurface)
        Me.Controls.Add(Me.m_gbHO)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonSourceSurface)
        Me.Controls.Add(Me.ComboBoxSourceSurface)
        Me.Controls.Add(Me.ButtonCopy)
        Me.Controls.Add(Me.m_gbVO)
        Me.Controls.Add(Me.m_gbStationRange)
        Me.Name = "ControlCopySurface"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.m_gbVO.ResumeLayout(False)
        Me.m_gbVO.PerformLayout()
        Me.m_gbHO.ResumeLayout(False)
        Me.m_gbHO.PerformLayout()
        Me.m_gbStationRange.ResumeLayout(False)
        Me.m_gbStationRange.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents ButtonCopy As System.Windows.Forms.Button
    Friend WithEvents ButtonSourceSurface As System.Windows.Forms.Button
    Public WithEvents ComboBoxSourceSurface As System.Windows.Forms.ComboBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents m_chkVOCloseEnds As System.Windows.Forms.CheckBox
    Friend WithEvents m_lblVO As System.Windows.Forms.Label
    Friend WithEvents m_txtVO As System.Windows.Forms.TextBox
    Friend WithEvents m_gbVO As System.Windows.Forms.GroupBox
    Friend WithEvents m_gbHO As System.Windows.Forms.GroupBox
    Friend WithEvents m_chkHO As System.Windows.Forms.CheckBox
    Friend WithEvents m_txtHO_Left As System.Windows.Forms.TextBox
    Friend WithEvents m_lblHO_Right As System.Windows.Forms.Label
    Friend WithEvents m_lblHO_Left As System.Windows.Forms.Label
    Friend WithEvents m_txtHO_Right As System.Windows.Forms.TextBox
    Friend WithEvents m_btnVO As System.Windows.Forms.Button
    Friend WithEvents m_btnHO_Right As System.Windows.Forms.Button
    Friend WithEvents m_btnHO_Left As System.Windows.Forms.Button
    Friend WithEvents m_lblHO_Options_Left As System.Windows.Forms.Label
    Friend WithEvents m_btnRightFeature As System.Windows.Forms.Button
    Friend WithEvents m_btnLeftFeature As System.Windows.Forms.Button
    Friend WithEvents m_lblRightFeature As System.Windows.Forms.Label
    Friend WithEvents m_lblLeftFeature As System.Windows.Forms.Label
    Friend WithEvents m_txtRightFeature As System.Windows.Forms.TextBox
    Friend WithEvents m_txtLeftFeature As System.Windows.Forms.TextBox
    Friend WithEvents m_cbStaOptions As System.Windows.Forms.ComboBox
    Friend WithEvents m_cbHO_Options_Left As System.Windows.Forms.ComboBox
    Friend WithEvents m_cbStations As System.Windows.Forms.ComboBox
    Public WithEvents m_lblStationOptions As System.Windows.Forms.Label
    Public WithEvents m_lblEndStation As System.Windows.Forms.Label
    Friend WithEvents m_gbStationRange As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonDestinationSurface As System.Windows.Forms.Button
    Public WithEvents m_lblDestSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxDestinationSurface As System.Windows.Forms.ComboBox
    Friend WithEvents m_btnNewSurface As System.Windows.Forms.Button
    Friend WithEvents m_lblHO_Options_Right As System.Windows.Forms.Label
    Friend WithEvents m_cbHO_Options_Right As System.Windows.Forms.ComboBox

End Class
