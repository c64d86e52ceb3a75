<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateXSsurfaces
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateXSsurfaces))
        Me.gbName = New System.Windows.Forms.GroupBox()
        Me.lblSuffix = New System.Windows.Forms.Label()
        Me.txtSuffix = New System.Windows.Forms.TextBox()
        Me.lblPrefix = New System.Windows.Forms.Label()
        Me.txtPrefix = New System.Windows.Forms.TextBox()
        Me.gbAlignment = New System.Windows.Forms.GroupBox()
        Me.cbGroups = New System.Windows.Forms.ComboBox()
        Me.cbAlign = New System.Windows.Forms.ComboBox()
        Me.btnAlign = New System.Windows.Forms.Button()
        Me.btnCreateSurfaces = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gbSelect = New System.Windows.Forms.GroupBox()
        Me.clbSurfaces = New System.Windows.Forms.CheckedListBox()
        Me.cmsSurfaces = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tmsClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmsSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmsChooseSurfaceStyle = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmsChooseSectionStyle = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbStyle = New System.Windows.Forms.GroupBox()
        Me.cbStyle = New System.Windows.Forms.ComboBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.PanelWait = New System.Windows.Forms.Panel()
        Me.LabelWait = New System.Windows.Forms.Label()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.gbName.SuspendLayout()
        Me.gbAlignment.SuspendLayout()
        Me.gbSelect.SuspendLayout()
        Me.cmsSurfaces.SuspendLayout()
        Me.gbStyle.SuspendLayout()
        Me.PanelWait.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbName
        '
        Me.gbName.Controls.Add(Me.lblSuffix)
        Me.gbName.Controls.Add(Me.txtSuffix)
        Me.gbName.Controls.Add(Me.lblPrefix)
        Me.gbName.Controls.Add(Me.txtPrefix)
        Me.gbName.Location = New System.Drawing.Point(12, 8)
        Me.gbName.Name = "gbName"
        Me.gbName.Size = New System.Drawing.Size(200, 75)
        Me.gbName.TabIndex = 0
        Me.gbName.TabStop = False
        Me.gbName.Text = "New Section Surface Names"
        '
        'lblSuffix
        '
        Me.lblSuffix.AutoSize = True
        Me.lblSuffix.Location = New System.Drawing.Point(6, 48)
        Me.lblSuffix.Name = "lblSuffix"
        Me.lblSuffix.Size = New System.Drawing.Size(36, 13)
        Me.lblSuffix.TabIndex = 3
        Me.lblSuffix.Text = "Suffix:"
        '
        'txtSuffix
        '
        Me.txtSuffix.Enabled = False
        Me.txtSuffix.Location = New System.Drawing.Point(48, 45)
        Me.txtSuffix.Name = "txtSuffix"
        Me.txtSuffix.ShortcutsEnabled = False
        Me.txtSuffix.Size = New System.Drawing.Size(142, 20)
        Me.txtSuffix.TabIndex = 1
        Me.txtSuffix.Text = "-Section Based"
        '
        'lblPrefix
        '
        Me.lblPrefix.AutoSize = True
        Me.lblPrefix.Location = New System.Drawing.Point(6, 22)
        Me.lblPrefix.Name = "lblPrefix"
        Me.lblPrefix.Size = New System.Drawing.Size(36, 13)
        Me.lblPrefix.TabIndex = 2
        Me.lblPrefix.Text = "Prefix:"
        '
        'txtPrefix
        '
        Me.txtPrefix.Location = New System.Drawing.Point(48, 19)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.ShortcutsEnabled = False
        Me.txtPrefix.Size = New System.Drawing.Size(142, 20)
        Me.txtPrefix.TabIndex = 0
        '
        'gbAlignment
        '
        Me.gbAlignment.Controls.Add(Me.cbGroups)
        Me.gbAlignment.Controls.Add(Me.cbAlign)
        Me.gbAlignment.Controls.Add(Me.btnAlign)
        Me.gbAlignment.Location = New System.Drawing.Point(12, 89)
        Me.gbAlignment.Name = "gbAlignment"
        Me.gbAlignment.Size = New System.Drawing.Size(200, 79)
        Me.gbAlignment.TabIndex = 1
        Me.gbAlignment.TabStop = False
        Me.gbAlignment.Text = "Alignments and Sample Line Groups"
        '
        'cbGroups
        '
        Me.cbGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbGroups.FormattingEnabled = True
        Me.cbGroups.Location = New System.Drawing.Point(10, 47)
        Me.cbGroups.Name = "cbGroups"
        Me.cbGroups.Size = New System.Drawing.Size(180, 21)
        Me.cbGroups.Sorted = True
        Me.cbGroups.TabIndex = 2
        '
        'cbAlign
        '
        Me.cbAlign.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAlign.FormattingEnabled = True
        Me.cbAlign.Location = New System.Drawing.Point(49, 20)
        Me.cbAlign.Name = "cbAlign"
        Me.cbAlign.Size = New System.Drawing.Size(141, 21)
        Me.cbAlign.Sorted = True
        Me.cbAlign.TabIndex = 1
        '
        'btnAlign
        '
        Me.btnAlign.Image = My.Resources.Resources.GenericPickObject
        Me.btnAlign.Location = New System.Drawing.Point(10, 19)
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Size = New System.Drawing.Size(31, 23)
        Me.btnAlign.TabIndex = 0
        Me.btnAlign.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnAlign.UseVisualStyleBackColor = True
        '
        'btnCreateSurfaces
        '
        Me.btnCreateSurfaces.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateSurfaces.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCreateSurfaces.Location = New System.Drawing.Point(419, 250)
        Me.btnCreateSurfaces.Name = "btnCreateSurfaces"
        Me.btnCreateSurfaces.Size = New System.Drawing.Size(106, 26)
        Me.btnCreateSurfaces.TabIndex = 5
        Me.btnCreateSurfaces.Text = "Create Surfaces"
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(531, 250)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 26)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Close"
        '
        'gbSelect
        '
        Me.gbSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSelect.Controls.Add(Me.clbSurfaces)
        Me.gbSelect.Location = New System.Drawing.Point(223, 8)
        Me.gbSelect.Name = "gbSelect"
        Me.gbSelect.Size = New System.Drawing.Size(387, 218)
        Me.gbSelect.TabIndex = 7
        Me.gbSelect.TabStop = False
        Me.gbSelect.Text = "Select Surfaces"
        '
        'clbSurfaces
        '
        Me.clbSurfaces.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clbSurfaces.CheckOnClick = True
        Me.clbSurfaces.ContextMenuStrip = Me.cmsSurfaces
        Me.clbSurfaces.FormattingEnabled = True
        Me.clbSurfaces.IntegralHeight = False
        Me.clbSurfaces.Location = New System.Drawing.Point(12, 21)
        Me.clbSurfaces.Name = "clbSurfaces"
        Me.clbSurfaces.ScrollAlwaysVisible = True
        Me.clbSurfaces.Size = New System.Drawing.Size(363, 185)
        Me.clbSurfaces.Sorted = True
        Me.clbSurfaces.TabIndex = 0
        Me.clbSurfaces.ThreeDCheckBoxes = True
        '
        'cmsSurfaces
        '
        Me.cmsSurfaces.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tmsClear, Me.tmsSelect, Me.tmsChooseSurfaceStyle, Me.tmsChooseSectionStyle})
        Me.cmsSurfaces.Name = "cmsSurfaces"
        Me.cmsSurfaces.Size = New System.Drawing.Size(163, 92)
        '
        'tmsClear
        '
        Me.tmsClear.Name = "tmsClear"
        Me.tmsClear.Size = New System.Drawing.Size(162, 22)
        Me.tmsClear.Text = "Unselect All"
        '
        'tmsSelect
        '
        Me.tmsSelect.Name = "tmsSelect"
        Me.tmsSelect.Size = New System.Drawing.Size(162, 22)
        Me.tmsSelect.Text = "Select All"
        '
        'tmsChooseSurfaceStyle
        '
        Me.tmsChooseSurfaceStyle.Name = "tmsChooseSurfaceStyle"
        Me.tmsChooseSurfaceStyle.Size = New System.Drawing.Size(162, 22)
        Me.tmsChooseSurfaceStyle.Text = "SSE Surface Style"
        '
        'tmsChooseSectionStyle
        '
        Me.tmsChooseSectionStyle.Name = "tmsChooseSectionStyle"
        Me.tmsChooseSectionStyle.Size = New System.Drawing.Size(162, 22)
        Me.tmsChooseSectionStyle.Text = "SSE Section Style"
        '
        'gbStyle
        '
        Me.gbStyle.Controls.Add(Me.cbStyle)
        Me.gbStyle.Location = New System.Drawing.Point(12, 174)
        Me.gbStyle.Name = "gbStyle"
        Me.gbStyle.Size = New System.Drawing.Size(200, 52)
        Me.gbStyle.TabIndex = 2
        Me.gbStyle.TabStop = False
        Me.gbStyle.Text = "Adjust Style for Existing Surfaces"
        '
        'cbStyle
        '
        Me.cbStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStyle.FormattingEnabled = True
        Me.cbStyle.Location = New System.Drawing.Point(10, 20)
        Me.cbStyle.Name = "cbStyle"
        Me.cbStyle.Size = New System.Drawing.Size(180, 21)
        Me.cbStyle.Sorted = True
        Me.cbStyle.TabIndex = 0
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.Location = New System.Drawing.Point(344, 250)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(37, 26)
        Me.btnRefresh.TabIndex = 3
        '
        'PanelWait
        '
        Me.PanelWait.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.PanelWait.Controls.Add(Me.LabelWait)
        Me.PanelWait.Location = New System.Drawing.Point(11, 244)
        Me.PanelWait.Name = "PanelWait"
        Me.PanelWait.Size = New System.Drawing.Size(323, 32)
        Me.PanelWait.TabIndex = 26
        Me.PanelWait.Visible = False
        '
        'LabelWait
        '
        Me.LabelWait.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelWait.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelWait.Location = New System.Drawing.Point(1, 1)
        Me.LabelWait.Name = "LabelWait"
        Me.LabelWait.Size = New System.Drawing.Size(321, 30)
        Me.LabelWait.TabIndex = 0
        Me.LabelWait.Text = "Wait"
        Me.LabelWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnInfo
        '
        Me.btnInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInfo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnInfo.Image = My.Resources.Resources.generic_information
        Me.btnInfo.Location = New System.Drawing.Point(387, 250)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(26, 26)
        Me.btnInfo.TabIndex = 4
        '
        'CreateXSsurfaces
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(622, 286)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.PanelWait)
        Me.Controls.Add(Me.gbStyle)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.gbSelect)
        Me.Controls.Add(Me.btnCreateSurfaces)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gbAlignment)
        Me.Controls.Add(Me.gbName)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(638, 518)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(638, 324)
        Me.Name = "CreateXSsurfaces"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Section Surfaces"
        Me.gbName.ResumeLayout(False)
        Me.gbName.PerformLayout()
        Me.gbAlignment.ResumeLayout(False)
        Me.gbSelect.ResumeLayout(False)
        Me.cmsSurfaces.ResumeLayout(False)
        Me.gbStyle.ResumeLayout(False)
        Me.PanelWait.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAlign As System.Windows.Forms.Button
    Friend WithEvents gbName As System.Windows.Forms.GroupBox
    Friend WithEvents lblSuffix As System.Windows.Forms.Label
    Friend WithEvents txtSuffix As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefix As System.Windows.Forms.Label
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Friend WithEvents gbAlignment As System.Windows.Forms.GroupBox
    Friend WithEvents btnCreateSurfaces As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents gbSelect As System.Windows.Forms.GroupBox
    Friend WithEvents clbSurfaces As System.Windows.Forms.CheckedListBox
    Friend WithEvents cbAlign As System.Windows.Forms.ComboBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents gbStyle As System.Windows.Forms.GroupBox
    Friend WithEvents cbStyle As System.Windows.Forms.ComboBox
    Friend WithEvents cbGroups As System.Windows.Forms.ComboBox
    Friend WithEvents cmsSurfaces As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tmsClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmsSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmsChooseSurfaceStyle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelWait As System.Windows.Forms.Panel
    Friend WithEvents LabelWait As System.Windows.Forms.Label
    Friend WithEvents tmsChooseSectionStyle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnInfo As System.Windows.Forms.Button
End Class
