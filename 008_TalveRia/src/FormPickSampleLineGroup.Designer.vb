<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPickSampleLineGroup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPickSampleLineGroup))
        Me.m_btnOK = New System.Windows.Forms.Button()
        Me.m_lblSLG = New System.Windows.Forms.Label()
        Me.m_lblSVG = New System.Windows.Forms.Label()
        Me.ImageListIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.m_cbSLG = New System.Windows.Forms.ComboBox()
        Me.m_cbSVG = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'm_btnOK
        '
        Me.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_btnOK.Location = New System.Drawing.Point(272, 71)
        Me.m_btnOK.Name = "m_btnOK"
        Me.m_btnOK.Size = New System.Drawing.Size(102, 26)
        Me.m_btnOK.TabIndex = 0
        Me.m_btnOK.Text = "OK"
        Me.m_btnOK.UseVisualStyleBackColor = True
        '
        'm_lblSLG
        '
        Me.m_lblSLG.AutoSize = True
        Me.m_lblSLG.Location = New System.Drawing.Point(12, 15)
        Me.m_lblSLG.Name = "m_lblSLG"
        Me.m_lblSLG.Size = New System.Drawing.Size(100, 13)
        Me.m_lblSLG.TabIndex = 4
        Me.m_lblSLG.Text = "Sample Line Group:"
        Me.m_lblSLG.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'm_lblSVG
        '
        Me.m_lblSVG.AutoSize = True
        Me.m_lblSVG.Location = New System.Drawing.Point(13, 42)
        Me.m_lblSVG.Name = "m_lblSVG"
        Me.m_lblSVG.Size = New System.Drawing.Size(104, 13)
        Me.m_lblSVG.TabIndex = 5
        Me.m_lblSVG.Text = "Section View Group:"
        Me.m_lblSVG.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageListIcons
        '
        Me.ImageListIcons.ImageStream = CType(resources.GetObject("ImageListIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListIcons.Images.SetKeyName(0, "alignmentStyle.png")
        Me.ImageListIcons.Images.SetKeyName(1, "sectionStyle.png")
        '
        'm_cbSLG
        '
        Me.m_cbSLG.FormattingEnabled = True
        Me.m_cbSLG.Location = New System.Drawing.Point(136, 12)
        Me.m_cbSLG.Name = "m_cbSLG"
        Me.m_cbSLG.Size = New System.Drawing.Size(238, 21)
        Me.m_cbSLG.TabIndex = 6
        '
        'm_cbSVG
        '
        Me.m_cbSVG.FormattingEnabled = True
        Me.m_cbSVG.Location = New System.Drawing.Point(136, 39)
        Me.m_cbSVG.Name = "m_cbSVG"
        Me.m_cbSVG.Size = New System.Drawing.Size(238, 21)
        Me.m_cbSVG.TabIndex = 7
        '
        'FormPickSampleLineGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 107)
        Me.Controls.Add(Me.m_cbSVG)
        Me.Controls.Add(Me.m_cbSLG)
        Me.Controls.Add(Me.m_lblSVG)
        Me.Controls.Add(Me.m_lblSLG)
        Me.Controls.Add(Me.m_btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPickSampleLineGroup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Alignment"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents m_btnOK As Button
    Friend WithEvents m_lblSLG As Label
    Friend WithEvents m_lblSVG As Label
    Friend WithEvents ImageListIcons As ImageList
    Friend WithEvents m_cbSLG As ComboBox
    Friend WithEvents m_cbSVG As ComboBox
End Class
