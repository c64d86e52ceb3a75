<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNewSurface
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormNewSurface))
        Me.m_btnOK = New System.Windows.Forms.Button()
        Me.m_btnCancel = New System.Windows.Forms.Button()
        Me.m_cbSurfaceStyles = New System.Windows.Forms.ComboBox()
        Me.m_cbSectionStyles = New System.Windows.Forms.ComboBox()
        Me.m_lblSurfaceStyle = New System.Windows.Forms.Label()
        Me.m_lblSectionStyle = New System.Windows.Forms.Label()
        Me.ImageListIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.m_lblSurfaceName = New System.Windows.Forms.Label()
        Me.m_cbSurfaceNames = New System.Windows.Forms.ComboBox()
        Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
        Me.lblSuffix = New System.Windows.Forms.Label()
        Me.txtSuffix = New System.Windows.Forms.TextBox()
        Me.lblPrefix = New System.Windows.Forms.Label()
        Me.txtPrefix = New System.Windows.Forms.TextBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblNew = New System.Windows.Forms.Label()
        Me.lblExist = New System.Windows.Forms.Label()
        Me.ssSurface = New System.Windows.Forms.StatusStrip()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_btnOK
        '
        Me.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_btnOK.Location = New System.Drawing.Point(306, 99)
        Me.m_btnOK.Name = "m_btnOK"
        Me.m_btnOK.Size = New System.Drawing.Size(75, 26)
        Me.m_btnOK.TabIndex = 3
        Me.m_btnOK.Text = "OK"
        Me.m_btnOK.UseVisualStyleBackColor = True
        '
        'm_btnCancel
        '
        Me.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_btnCancel.Location = New System.Drawing.Point(387, 99)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(75, 26)
        Me.m_btnCancel.TabIndex = 4
        Me.m_btnCancel.Text = "Cancel"
        Me.m_btnCancel.UseVisualStyleBackColor = True
        '
        'm_cbSurfaceStyles
        '
        Me.m_cbSurfaceStyles.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.m_cbSurfaceStyles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbSurfaceStyles.FormattingEnabled = True
        Me.m_cbSurfaceStyles.Location = New System.Drawing.Point(304, 39)
        Me.m_cbSurfaceStyles.Name = "m_cbSurfaceStyles"
        Me.m_cbSurfaceStyles.Size = New System.Drawing.Size(158, 21)
        Me.m_cbSurfaceStyles.Sorted = True
        Me.m_cbSurfaceStyles.TabIndex = 1
        '
        'm_cbSectionStyles
        '
        Me.m_cbSectionStyles.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.m_cbSectionStyles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbSectionStyles.FormattingEnabled = True
        Me.m_cbSectionStyles.Location = New System.Drawing.Point(304, 66)
        Me.m_cbSectionStyles.Name = "m_cbSectionStyles"
        Me.m_cbSectionStyles.Size = New System.Drawing.Size(158, 21)
        Me.m_cbSectionStyles.Sorted = True
        Me.m_cbSectionStyles.TabIndex = 2
        '
        'm_lblSurfaceStyle
        '
        Me.m_lblSurfaceStyle.AutoSize = True
        Me.m_lblSurfaceStyle.Location = New System.Drawing.Point(227, 42)
        Me.m_lblSurfaceStyle.Name = "m_lblSurfaceStyle"
        Me.m_lblSurfaceStyle.Size = New System.Drawing.Size(71, 13)
        Me.m_lblSurfaceStyle.TabIndex = 6
        Me.m_lblSurfaceStyle.Text = "Surface style:"
        '
        'm_lblSectionStyle
        '
        Me.m_lblSectionStyle.AutoSize = True
        Me.m_lblSectionStyle.Location = New System.Drawing.Point(228, 69)
        Me.m_lblSectionStyle.Name = "m_lblSectionStyle"
        Me.m_lblSectionStyle.Size = New System.Drawing.Size(70, 13)
        Me.m_lblSectionStyle.TabIndex = 7
        Me.m_lblSectionStyle.Text = "Section style:"
        '
        'ImageListIcons
        '
        Me.ImageListIcons.ImageStream = CType(resources.GetObject("ImageListIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListIcons.Images.SetKeyName(0, "alignmentStyle.png")
        Me.ImageListIcons.Images.SetKeyName(1, "sectionStyle.png")
        '
        'm_lblSurfaceName
        '
        Me.m_lblSurfaceName.AutoSize = True
        Me.m_lblSurfaceName.Location = New System.Drawing.Point(12, 15)
        Me.m_lblSurfaceName.Name = "m_lblSurfaceName"
        Me.m_lblSurfaceName.Size = New System.Drawing.Size(76, 13)
        Me.m_lblSurfaceName.TabIndex = 5
        Me.m_lblSurfaceName.Text = "Surface name:"
        '
        'm_cbSurfaceNames
        '
        Me.m_cbSurfaceNames.FormattingEnabled = True
        Me.m_cbSurfaceNames.ItemHeight = 13
        Me.m_cbSurfaceNames.Location = New System.Drawing.Point(94, 12)
        Me.m_cbSurfaceNames.Name = "m_cbSurfaceNames"
        Me.m_cbSurfaceNames.Size = New System.Drawing.Size(368, 21)
        Me.m_cbSurfaceNames.Sorted = True
        Me.m_cbSurfaceNames.TabIndex = 0
        '
        'PictureBoxDummy
        '
        Me.PictureBoxDummy.Location = New System.Drawing.Point(9, 42)
        Me.PictureBoxDummy.Name = "PictureBoxDummy"
        Me.PictureBoxDummy.Size = New System.Drawing.Size(26, 26)
        Me.PictureBoxDummy.TabIndex = 8
        Me.PictureBoxDummy.TabStop = False
        '
        'lblSuffix
        '
        Me.lblSuffix.AutoSize = True
        Me.lblSuffix.Location = New System.Drawing.Point(52, 69)
        Me.lblSuffix.Name = "lblSuffix"
        Me.lblSuffix.Size = New System.Drawing.Size(36, 13)
        Me.lblSuffix.TabIndex = 12
        Me.lblSuffix.Text = "Suffix:"
        '
        'txtSuffix
        '
        Me.txtSuffix.Enabled = False
        Me.txtSuffix.Location = New System.Drawing.Point(94, 66)
        Me.txtSuffix.Name = "txtSuffix"
        Me.txtSuffix.ShortcutsEnabled = False
        Me.txtSuffix.Size = New System.Drawing.Size(116, 20)
        Me.txtSuffix.TabIndex = 10
        Me.txtSuffix.Text = "-Section Based"
        '
        'lblPrefix
        '
        Me.lblPrefix.AutoSize = True
        Me.lblPrefix.Location = New System.Drawing.Point(52, 42)
        Me.lblPrefix.Name = "lblPrefix"
        Me.lblPrefix.Size = New System.Drawing.Size(36, 13)
        Me.lblPrefix.TabIndex = 11
        Me.lblPrefix.Text = "Prefix:"
        '
        'txtPrefix
        '
        Me.txtPrefix.Location = New System.Drawing.Point(94, 39)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.ShortcutsEnabled = False
        Me.txtPrefix.Size = New System.Drawing.Size(116, 20)
        Me.txtPrefix.TabIndex = 9
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.ForeColor = System.Drawing.Color.DarkRed
        Me.lblWarning.Location = New System.Drawing.Point(12, 106)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(207, 13)
        Me.lblWarning.TabIndex = 13
        Me.lblWarning.Text = "Existing name: surface exists at this station"
        Me.lblWarning.Visible = False
        '
        'lblNew
        '
        Me.lblNew.AutoSize = True
        Me.lblNew.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblNew.Location = New System.Drawing.Point(12, 106)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(270, 13)
        Me.lblNew.TabIndex = 14
        Me.lblNew.Text = TalveRia.FormNewSurface.sMsgNew
        Me.lblNew.Visible = False
        '
        'lblExist
        '
        Me.lblExist.AutoSize = True
        Me.lblExist.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblExist.Location = New System.Drawing.Point(12, 106)
        Me.lblExist.Name = "lblExist"
        Me.lblExist.Size = New System.Drawing.Size(251, 13)
        Me.lblExist.TabIndex = 15
        Me.lblExist.Text = TalveRia.FormNewSurface.sMsgUnused
        Me.lblExist.Visible = False
        '
        'ssSurface
        '
        Me.ssSurface.Location = New System.Drawing.Point(0, 157)
        Me.ssSurface.Name = "ssSurface"
        Me.ssSurface.Size = New System.Drawing.Size(472, 22)
        Me.ssSurface.SizingGrip = False
        Me.ssSurface.TabIndex = 17
        '
        'FormNewSurface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 179)
        Me.Controls.Add(Me.ssSurface)
        Me.Controls.Add(Me.lblSuffix)
        Me.Controls.Add(Me.txtSuffix)
        Me.Controls.Add(Me.lblPrefix)
        Me.Controls.Add(Me.txtPrefix)
        Me.Controls.Add(Me.m_cbSurfaceNames)
        Me.Controls.Add(Me.m_lblSurfaceName)
        Me.Controls.Add(Me.m_lblSectionStyle)
        Me.Controls.Add(Me.m_lblSurfaceStyle)
        Me.Controls.Add(Me.m_cbSectionStyles)
        Me.Controls.Add(Me.m_cbSurfaceStyles)
        Me.Controls.Add(Me.m_btnCancel)
        Me.Controls.Add(Me.m_btnOK)
        Me.Controls.Add(Me.PictureBoxDummy)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblNew)
        Me.Controls.Add(Me.lblExist)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormNewSurface"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Surface"
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents m_btnOK As System.Windows.Forms.Button
    Friend WithEvents m_btnCancel As System.Windows.Forms.Button
    Friend WithEvents m_cbSurfaceStyles As System.Windows.Forms.ComboBox
    Friend WithEvents m_cbSectionStyles As System.Windows.Forms.ComboBox
    Friend WithEvents m_lblSurfaceStyle As System.Windows.Forms.Label
    Friend WithEvents m_lblSectionStyle As System.Windows.Forms.Label
    Friend WithEvents ImageListIcons As System.Windows.Forms.ImageList
    Friend WithEvents m_lblSurfaceName As System.Windows.Forms.Label
    Friend WithEvents m_cbSurfaceNames As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox
    Friend WithEvents lblSuffix As System.Windows.Forms.Label
    Friend WithEvents txtSuffix As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefix As System.Windows.Forms.Label
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents lblExist As System.Windows.Forms.Label
    Friend WithEvents ssSurface As System.Windows.Forms.StatusStrip
End Class
