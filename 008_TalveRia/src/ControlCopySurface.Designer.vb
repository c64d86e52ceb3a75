<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlCopySurface
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides Dispose to clean up the component list.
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
        Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
        Me.m_gbVO.SuspendLayout()
        Me.m_gbHO.SuspendLayout()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCopy
        '
        Me.ButtonCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCopy.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonCopy.Enabled = False
        Me.ButtonCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonCopy.Location = New System.Drawing.Point(352, 306)
        Me.ButtonCopy.Name = "ButtonCopy"
        Me.ButtonCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonCopy.Size = New System.Drawing.Size(96, 26)
        Me.ButtonCopy.TabIndex = 8
        Me.ButtonCopy.Text = "&Copy"
        Me.ButtonCopy.UseCompatibleTextRendering = True
        Me.ButtonCopy.UseVisualStyleBackColor = True
        '
        'm_chkVOCloseEnds
        '
        Me.m_chkVOCloseEnds.AutoSize = True
        Me.m_chkVOCloseEnds.Location = New System.Drawing.Point(146, 49)
        Me.m_chkVOCloseEnds.Name = "m_chkVOCloseEnds"
        Me.m_chkVOCloseEnds.Size = New System.Drawing.Size(136, 19)
        Me.m_chkVOCloseEnds.TabIndex = 12
        Me.m_chkVOCloseEnds.Text = "Close ends vertically"
        Me.m_chkVOCloseEnds.UseVisualStyleBackColor = True
        '
        'm_lblVO
        '
        Me.m_lblVO.AutoSize = True
        Me.m_lblVO.Location = New System.Drawing.Point(6, 27)
        Me.m_lblVO.Name = "m_lblVO"
        Me.m_lblVO.Size = New System.Drawing.Size(82, 15)
        Me.m_lblVO.TabIndex = 13
        Me.m_lblVO.Text = "Vertical offset:"
        '
        'm_txtVO
        '
        Me.m_txtVO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtVO.Location = New System.Drawing.Point(146, 23)
        Me.m_txtVO.Name = "m_txtVO"
        Me.m_txtVO.Size = New System.Drawing.Size(249, 21)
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
        Me.m_gbVO.Location = New System.Drawing.Point(12, 5)
        Me.m_gbVO.Name = "m_gbVO"
        Me.m_gbVO.Size = New System.Drawing.Size(436, 75)
        Me.m_gbVO.TabIndex = 15
        Me.m_gbVO.TabStop = False
        Me.m_gbVO.Text = "Vertical Offset"
        '
        'm_btnVO
        '
        Me.m_btnVO.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnVO.BackgroundImage = My.Resources.Resources.generic_pick_point
        Me.m_btnVO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnVO.Location = New System.Drawing.Point(401, 21)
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
        Me.m_gbHO.Location = New System.Drawing.Point(12, 86)
        Me.m_gbHO.Name = "m_gbHO"
        Me.m_gbHO.Size = New System.Drawing.Size(436, 213)
        Me.m_gbHO.TabIndex = 16
        Me.m_gbHO.TabStop = False
        '
        'm_lblHO_Options_Right
        '
        Me.m_lblHO_Options_Right.AutoSize = True
        Me.m_lblHO_Options_Right.Location = New System.Drawing.Point(6, 126)
        Me.m_lblHO_Options_Right.Name = "m_lblHO_Options_Right"
        Me.m_lblHO_Options_Right.Size = New System.Drawing.Size(116, 15)
        Me.m_lblHO_Options_Right.TabIndex = 26
        Me.m_lblHO_Options_Right.Text = "Right offset method:"
        '
        'm_btnRightFeature
        '
        Me.m_btnRightFeature.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnRightFeature.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.m_btnRightFeature.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnRightFeature.Location = New System.Drawing.Point(401, 180)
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
        Me.m_cbHO_Options_Right.Size = New System.Drawing.Size(279, 23)
        Me.m_cbHO_Options_Right.TabIndex = 25
        '
        'm_btnLeftFeature
        '
        Me.m_btnLeftFeature.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnLeftFeature.BackgroundImage = My.Resources.Resources.GenericPickObject
        Me.m_btnLeftFeature.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnLeftFeature.Location = New System.Drawing.Point(401, 80)
        Me.m_btnLeftFeature.Name = "m_btnLeftFeature"
        Me.m_btnLeftFeature.Size = New System.Drawing.Size(24, 24)
        Me.m_btnLeftFeature.TabIndex = 17
        Me.m_btnLeftFeature.UseVisualStyleBackColor = True
        '
        'm_lblRightFeature
        '
        Me.m_lblRightFeature.AutoSize = True
        Me.m_lblRightFeature.Location = New System.Drawing.Point(6, 185)
        Me.m_lblRightFeature.Name = "m_lblRightFeature"
        Me.m_lblRightFeature.Size = New System.Drawing.Size(80, 15)
        Me.m_lblRightFeature.TabIndex = 23
        Me.m_lblRightFeature.Text = "Right feature:"
        '
        'm_lblLeftFeature
        '
        Me.m_lblLeftFeature.AutoSize = True
        Me.m_lblLeftFeature.Location = New System.Drawing.Point(6, 85)
        Me.m_lblLeftFeature.Name = "m_lblLeftFeature"
        Me.m_lblLeftFeature.Size = New System.Drawing.Size(71, 15)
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
        Me.m_txtRightFeature.Size = New System.Drawing.Size(249, 21)
        Me.m_txtRightFeature.TabIndex = 21
        '
        'm_txtLeftFeature
        '
        Me.m_txtLeftFeature.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtLeftFeature.Location = New System.Drawing.Point(146, 82)
        Me.m_txtLeftFeature.Name = "m_txtLeftFeature"
        Me.m_txtLeftFeature.ReadOnly = True
        Me.m_txtLeftFeature.Size = New System.Drawing.Size(249, 21)
        Me.m_txtLeftFeature.TabIndex = 20
        '
        'm_lblHO_Options_Left
        '
        Me.m_lblHO_Options_Left.AutoSize = True
        Me.m_lblHO_Options_Left.Location = New System.Drawing.Point(6, 27)
        Me.m_lblHO_Options_Left.Name = "m_lblHO_Options_Left"
        Me.m_lblHO_Options_Left.Size = New System.Drawing.Size(107, 15)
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
        Me.m_cbHO_Options_Left.Size = New System.Drawing.Size(279, 23)
        Me.m_cbHO_Options_Left.TabIndex = 18
        '
        'm_btnHO_Right
        '
        Me.m_btnHO_Right.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnHO_Right.BackgroundImage = My.Resources.Resources.generic_pick_point
        Me.m_btnHO_Right.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnHO_Right.Location = New System.Drawing.Point(401, 150)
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
        Me.m_btnHO_Left.Location = New System.Drawing.Point(401, 50)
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
        Me.m_txtHO_Right.Size = New System.Drawing.Size(249, 21)
        Me.m_txtHO_Right.TabIndex = 4
        Me.m_txtHO_Right.Text = "0"
        '
        'm_txtHO_Left
        '
        Me.m_txtHO_Left.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_txtHO_Left.Location = New System.Drawing.Point(146, 52)
        Me.m_txtHO_Left.Name = "m_txtHO_Left"
        Me.m_txtHO_Left.Size = New System.Drawing.Size(249, 21)
        Me.m_txtHO_Left.TabIndex = 3
        Me.m_txtHO_Left.Text = "0"
        '
        'm_lblHO_Right
        '
        Me.m_lblHO_Right.AutoSize = True
        Me.m_lblHO_Right.Location = New System.Drawing.Point(6, 155)
        Me.m_lblHO_Right.Name = "m_lblHO_Right"
        Me.m_lblHO_Right.Size = New System.Drawing.Size(71, 15)
        Me.m_lblHO_Right.TabIndex = 2
        Me.m_lblHO_Right.Text = "Right offset:"
        '
        'm_lblHO_Left
        '
        Me.m_lblHO_Left.AutoSize = True
        Me.m_lblHO_Left.Location = New System.Drawing.Point(6, 55)
        Me.m_lblHO_Left.Name = "m_lblHO_Left"
        Me.m_lblHO_Left.Size = New System.Drawing.Size(62, 15)
        Me.m_lblHO_Left.TabIndex = 1
        Me.m_lblHO_Left.Text = "Left offset:"
        '
        'm_chkHO
        '
        Me.m_chkHO.AutoSize = True
        Me.m_chkHO.Location = New System.Drawing.Point(6, 0)
        Me.m_chkHO.Name = "m_chkHO"
        Me.m_chkHO.Size = New System.Drawing.Size(116, 19)
        Me.m_chkHO.TabIndex = 0
        Me.m_chkHO.Text = "Horizontal Offset"
        Me.m_chkHO.UseVisualStyleBackColor = True
        '
        'PictureBoxDummy
        '
        Me.PictureBoxDummy.Location = New System.Drawing.Point(12, 322)
        Me.PictureBoxDummy.Name = "PictureBoxDummy"
        Me.PictureBoxDummy.Size = New System.Drawing.Size(72, 35)
        Me.PictureBoxDummy.TabIndex = 17
        Me.PictureBoxDummy.TabStop = False
        '
        'ControlCopySurface
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.PictureBoxDummy)
        Me.Controls.Add(Me.m_gbHO)
        Me.Controls.Add(Me.ButtonCopy)
        Me.Controls.Add(Me.m_gbVO)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ControlCopySurface"
        Me.Size = New System.Drawing.Size(460, 500)
        Me.m_gbVO.ResumeLayout(False)
        Me.m_gbVO.PerformLayout()
        Me.m_gbHO.ResumeLayout(False)
        Me.m_gbHO.PerformLayout()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ButtonCopy As System.Windows.Forms.Button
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
    Friend WithEvents m_cbHO_Options_Left As System.Windows.Forms.ComboBox
    Friend WithEvents m_lblHO_Options_Right As System.Windows.Forms.Label
    Friend WithEvents m_cbHO_Options_Right As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBoxDummy As PictureBox
End Class
