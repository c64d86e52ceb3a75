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
        Me.m_txtSurfaceName = New System.Windows.Forms.TextBox()
        Me.m_lblSurfaceName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'm_btnOK
        '
        Me.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_btnOK.Location = New System.Drawing.Point(220, 111)
        Me.m_btnOK.Name = "m_btnOK"
        Me.m_btnOK.Size = New System.Drawing.Size(75, 23)
        Me.m_btnOK.TabIndex = 0
        Me.m_btnOK.Text = "OK"
        Me.m_btnOK.UseVisualStyleBackColor = True
        '
        'm_btnCancel
        '
        Me.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_btnCancel.Location = New System.Drawing.Point(301, 111)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.m_btnCancel.TabIndex = 2
        Me.m_btnCancel.Text = "Cancel"
        Me.m_btnCancel.UseVisualStyleBackColor = True
        '
        'm_cbSurfaceStyles
        '
        Me.m_cbSurfaceStyles.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.m_cbSurfaceStyles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbSurfaceStyles.FormattingEnabled = True
        Me.m_cbSurfaceStyles.Location = New System.Drawing.Point(138, 50)
        Me.m_cbSurfaceStyles.Name = "m_cbSurfaceStyles"
        Me.m_cbSurfaceStyles.Size = New System.Drawing.Size(238, 21)
        Me.m_cbSurfaceStyles.TabIndex = 3
        '
        'm_cbSectionStyles
        '
        Me.m_cbSectionStyles.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.m_cbSectionStyles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.m_cbSectionStyles.FormattingEnabled = True
        Me.m_cbSectionStyles.Location = New System.Drawing.Point(138, 77)
        Me.m_cbSectionStyles.Name = "m_cbSectionStyles"
        Me.m_cbSectionStyles.Size = New System.Drawing.Size(238, 21)
        Me.m_cbSectionStyles.TabIndex = 4
        '
        'm_lblSurfaceStyle
        '
        Me.m_lblSurfaceStyle.Location = New System.Drawing.Point(32, 49)
        Me.m_lblSurfaceStyle.Name = "m_lblSurfaceStyle"
        Me.m_lblSurfaceStyle.Size = New System.Drawing.Size(100, 21)
        Me.m_lblSurfaceStyle.TabIndex = 5
        Me.m_lblSurfaceStyle.Text = "Surface style:"
        Me.m_lblSurfaceStyle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'm_lblSectionStyle
        '
        Me.m_lblSectionStyle.Location = New System.Drawing.Point(32, 75)
        Me.m_lblSectionStyle.Name = "m_lblSectionStyle"
        Me.m_lblSectionStyle.Size = New System.Drawing.Size(100, 23)
        Me.m_lblSectionStyle.TabIndex = 6
        Me.m_lblSectionStyle.Text = "Section style:"
        Me.m_lblSectionStyle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ImageListIcons
        '
        Me.ImageListIcons.ImageStream = CType(resources.GetObject("ImageListIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListIcons.Images.SetKeyName(0, "alignmentStyle.png")
        Me.ImageListIcons.Images.SetKeyName(1, "sectionStyle.png")
        '
        'm_txtSurfaceName
        '
        Me.m_txtSurfaceName.Location = New System.Drawing.Point(138, 24)
        Me.m_txtSurfaceName.Name = "m_txtSurfaceName"
        Me.m_txtSurfaceName.Size = New System.Drawing.Size(238, 20)
        Me.m_txtSurfaceName.TabIndex = 7
        '
        'm_lblSurfaceName
        '
        Me.m_lblSurfaceName.Location = New System.Drawing.Point(32, 23)
        Me.m_lblSurfaceName.Name = "m_lblSurfaceName"
        Me.m_lblSurfaceName.Size = New System.Drawing.Size(100, 21)
        Me.m_lblSurfaceName.TabIndex = 8
        Me.m_lblSurfaceName.Text = "Surface name:"
        Me.m_lblSurfaceName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FormNewSurface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 147)
        Me.Controls.Add(Me.m_lblSurfaceName)
        Me.Controls.Add(Me.m_txtSurfaceName)
        Me.Controls.Add(Me.m_lblSectionStyle)
        Me.Controls.Add(Me.m_lblSurfaceStyle)
        Me.Controls.Add(Me.m_cbSectionStyles)
        Me.Controls.Add(Me.m_cbSurfaceStyles)
        Me.Controls.Add(Me.m_btnCancel)
        Me.Controls.Add(Me.m_btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormNewSurface"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Surface"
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
    Friend WithEvents m_txtSurfaceName As System.Windows.Forms.TextBox
    Friend WithEvents m_lblSurfaceName As System.Windows.Forms.Label
End Class
