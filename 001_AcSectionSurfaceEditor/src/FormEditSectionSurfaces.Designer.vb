Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormEditSectionSurfaces
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents LabelAlignment As System.Windows.Forms.Label
	Public WithEvents ComboBoxAlignment As System.Windows.Forms.ComboBox
	Public WithEvents LabelStation As System.Windows.Forms.Label
	Public WithEvents ComboBoxStation As System.Windows.Forms.ComboBox
    Public WithEvents ButtonBack As System.Windows.Forms.Button
    Public WithEvents ButtonNext As System.Windows.Forms.Button
    Public WithEvents ButtonClose As System.Windows.Forms.Button
	Public WithEvents ButtonImport As System.Windows.Forms.Button
	Public WithEvents ButtonExport As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LabelAlignment = New System.Windows.Forms.Label()
        Me.ComboBoxAlignment = New System.Windows.Forms.ComboBox()
        Me.LabelStation = New System.Windows.Forms.Label()
        Me.ComboBoxStation = New System.Windows.Forms.ComboBox()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ButtonImport = New System.Windows.Forms.Button()
        Me.ButtonExport = New System.Windows.Forms.Button()
        Me.TabControlOperations = New System.Windows.Forms.TabControl()
        Me.TabPageDetectOpenSurfaces = New System.Windows.Forms.TabPage()
        Me.TabPageEditInSection = New System.Windows.Forms.TabPage()
        Me.TabPageBatchTrimAcrossSections = New System.Windows.Forms.TabPage()
        Me.TabPageBatchExtendAcrossSections = New System.Windows.Forms.TabPage()
        Me.TabPageCopySurface = New System.Windows.Forms.TabPage()
        Me.TabPageBatchMergeAcrossSections = New System.Windows.Forms.TabPage()
        Me.m_toolstrip = New System.Windows.Forms.ToolStrip()
        Me.m_tbPause = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_btnEventViewer = New System.Windows.Forms.ToolStripButton()
        Me.m_btnSectionSources = New System.Windows.Forms.ToolStripButton()
        Me.m_btnSampleLineGroupProps = New System.Windows.Forms.ToolStripButton()
        Me.m_btnUCS = New System.Windows.Forms.ToolStripButton()
        Me.m_btnPreviewForward = New System.Windows.Forms.ToolStripButton()
        Me.m_btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.m_btnInfo = New System.Windows.Forms.ToolStripButton()
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_btnPreviewBack = New System.Windows.Forms.ToolStripButton()
        Me.TabControlOperations.SuspendLayout
        Me.m_toolstrip.SuspendLayout
        Me.SuspendLayout
        '
        'LabelAlignment
        '
        Me.LabelAlignment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LabelAlignment.AutoSize = true
        Me.LabelAlignment.BackColor = System.Drawing.SystemColors.Control
        Me.LabelAlignment.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelAlignment.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelAlignment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelAlignment.Location = New System.Drawing.Point(105, 46)
        Me.LabelAlignment.Name = "LabelAlignment"
        Me.LabelAlignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelAlignment.Size = New System.Drawing.Size(103, 14)
        Me.LabelAlignment.TabIndex = 0
        Me.LabelAlignment.Text = "Select an a&lignment:"
        Me.LabelAlignment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxAlignment
        '
        Me.ComboBoxAlignment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ComboBoxAlignment.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxAlignment.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAlignment.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ComboBoxAlignment.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxAlignment.Location = New System.Drawing.Point(218, 42)
        Me.ComboBoxAlignment.Name = "ComboBoxAlignment"
        Me.ComboBoxAlignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxAlignment.Size = New System.Drawing.Size(264, 22)
        Me.ComboBoxAlignment.TabIndex = 1
        '
        'LabelStation
        '
        Me.LabelStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.LabelStation.AutoSize = true
        Me.LabelStation.BackColor = System.Drawing.SystemColors.Control
        Me.LabelStation.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelStation.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LabelStation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelStation.Location = New System.Drawing.Point(124, 74)
        Me.LabelStation.Name = "LabelStation"
        Me.LabelStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelStation.Size = New System.Drawing.Size(84, 14)
        Me.LabelStation.TabIndex = 2
        Me.LabelStation.Text = "Select a &station:"
        Me.LabelStation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxStation
        '
        Me.ComboBoxStation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ComboBoxStation.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxStation.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxStation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStation.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ComboBoxStation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxStation.Location = New System.Drawing.Point(248, 70)
        Me.ComboBoxStation.Name = "ComboBoxStation"
        Me.ComboBoxStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxStation.Size = New System.Drawing.Size(204, 22)
        Me.ComboBoxStation.TabIndex = 4
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.AutoSize = true
        Me.ButtonClose.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ButtonClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonClose.Location = New System.Drawing.Point(405, 651)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonClose.Size = New System.Drawing.Size(75, 24)
        Me.ButtonClose.TabIndex = 7
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = false
        '
        'ButtonImport
        '
        Me.ButtonImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.ButtonImport.AutoSize = true
        Me.ButtonImport.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonImport.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonImport.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ButtonImport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonImport.Location = New System.Drawing.Point(12, 651)
        Me.ButtonImport.Name = "ButtonImport"
        Me.ButtonImport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonImport.Size = New System.Drawing.Size(75, 24)
        Me.ButtonImport.TabIndex = 7
        Me.ButtonImport.Text = "Import..."
        Me.ButtonImport.UseVisualStyleBackColor = false
        '
        'ButtonExport
        '
        Me.ButtonExport.AutoSize = true
        Me.ButtonExport.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonExport.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ButtonExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonExport.Location = New System.Drawing.Point(97, 475)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonExport.Size = New System.Drawing.Size(75, 24)
        Me.ButtonExport.TabIndex = 7
        Me.ButtonExport.Text = "Export..."
        Me.ButtonExport.UseVisualStyleBackColor = false
        '
        'TabControlOperations
        '
        Me.TabControlOperations.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TabControlOperations.Controls.Add(Me.TabPageDetectOpenSurfaces)
        Me.TabControlOperations.Controls.Add(Me.TabPageEditInSection)
        Me.TabControlOperations.Controls.Add(Me.TabPageBatchTrimAcrossSections)
        Me.TabControlOperations.Controls.Add(Me.TabPageBatchExtendAcrossSections)
        Me.TabControlOperations.Controls.Add(Me.TabPageCopySurface)
        Me.TabControlOperations.Controls.Add(Me.TabPageBatchMergeAcrossSections)
        Me.TabControlOperations.Location = New System.Drawing.Point(12, 110)
        Me.TabControlOperations.Name = "TabControlOperations"
        Me.TabControlOperations.SelectedIndex = 0
        Me.TabControlOperations.Size = New System.Drawing.Size(470, 526)
        Me.TabControlOperations.TabIndex = 6
        '
        'TabPageDetectOpenSurfaces
        '
        Me.TabPageDetectOpenSurfaces.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageDetectOpenSurfaces.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDetectOpenSurfaces.Name = "TabPageDetectOpenSurfaces"
        Me.TabPageDetectOpenSurfaces.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDetectOpenSurfaces.Size = New System.Drawing.Size(462, 500)
        Me.TabPageDetectOpenSurfaces.TabIndex = 0
        Me.TabPageDetectOpenSurfaces.Text = "Detect"
        '
        'TabPageEditInSection
        '
        Me.TabPageEditInSection.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageEditInSection.Location = New System.Drawing.Point(4, 22)
        Me.TabPageEditInSection.Name = "TabPageEditInSection"
        Me.TabPageEditInSection.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageEditInSection.Size = New System.Drawing.Size(462, 500)
        Me.TabPageEditInSection.TabIndex = 1
        Me.TabPageEditInSection.Text = "Edit"
        '
        'TabPageBatchTrimAcrossSections
        '
        Me.TabPageBatchTrimAcrossSections.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageBatchTrimAcrossSections.Location = New System.Drawing.Point(4, 22)
        Me.TabPageBatchTrimAcrossSections.Name = "TabPageBatchTrimAcrossSections"
        Me.TabPageBatchTrimAcrossSections.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageBatchTrimAcrossSections.Size = New System.Drawing.Size(462, 500)
        Me.TabPageBatchTrimAcrossSections.TabIndex = 2
        Me.TabPageBatchTrimAcrossSections.Text = "Trim"
        '
        'TabPageBatchExtendAcrossSections
        '
        Me.TabPageBatchExtendAcrossSections.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageBatchExtendAcrossSections.Location = New System.Drawing.Point(4, 22)
        Me.TabPageBatchExtendAcrossSections.Name = "TabPageBatchExtendAcrossSections"
        Me.TabPageBatchExtendAcrossSections.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageBatchExtendAcrossSections.Size = New System.Drawing.Size(462, 500)
        Me.TabPageBatchExtendAcrossSections.TabIndex = 3
        Me.TabPageBatchExtendAcrossSections.Text = "Extend"
        '
        'TabPageCopySurface
        '
        Me.TabPageCopySurface.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageCopySurface.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCopySurface.Name = "TabPageCopySurface"
        Me.TabPageCopySurface.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCopySurface.Size = New System.Drawing.Size(462, 500)
        Me.TabPageCopySurface.TabIndex = 6
        Me.TabPageCopySurface.Text = "Copy"
        '
        'TabPageBatchMergeAcrossSections
        '
        Me.TabPageBatchMergeAcrossSections.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageBatchMergeAcrossSections.Location = New System.Drawing.Point(4, 22)
        Me.TabPageBatchMergeAcrossSections.Name = "TabPageBatchMergeAcrossSections"
        Me.TabPageBatchMergeAcrossSections.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageBatchMergeAcrossSections.Size = New System.Drawing.Size(462, 500)
        Me.TabPageBatchMergeAcrossSections.TabIndex = 5
        Me.TabPageBatchMergeAcrossSections.Text = "Merge"
        '
        'm_toolstrip
        '
        Me.m_toolstrip.BackColor = System.Drawing.SystemColors.ControlLight
        Me.m_toolstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_btnEventViewer, Me.m_btnSectionSources, Me.m_btnSampleLineGroupProps, Me.m_btnUCS, Me.ToolStripSeparator3, Me.m_btnPreviewBack, Me.m_tbPause, Me.m_btnPreviewForward, Me.ToolStripSeparator2, Me.m_btnRefresh, Me.ToolStripSeparator1, Me.m_btnInfo})
        Me.m_toolstrip.Location = New System.Drawing.Point(0, 0)
        Me.m_toolstrip.Name = "m_toolstrip"
        Me.m_toolstrip.Size = New System.Drawing.Size(494, 25)
        Me.m_toolstrip.TabIndex = 8
        Me.m_toolstrip.Text = "ToolStrip1"
        '
        'm_tbPause
        '
        Me.m_tbPause.Name = "m_tbPause"
        Me.m_tbPause.Size = New System.Drawing.Size(25, 25)
        Me.m_tbPause.Text = "1.0"
        Me.m_tbPause.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.m_tbPause.ToolTipText = "Enter the number of seconds to pause the perview of section views"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'm_btnEventViewer
        '
        Me.m_btnEventViewer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnEventViewer.Image = My.Resources.Resources.EventViewer
        Me.m_btnEventViewer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnEventViewer.Name = "m_btnEventViewer"
        Me.m_btnEventViewer.Size = New System.Drawing.Size(23, 22)
        Me.m_btnEventViewer.Text = "Event Viewer"
        Me.m_btnEventViewer.ToolTipText = "Display the Event Viewer"
        '
        'm_btnSectionSources
        '
        Me.m_btnSectionSources.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnSectionSources.Image = My.Resources.Resources.SectionSources
        Me.m_btnSectionSources.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnSectionSources.Name = "m_btnSectionSources"
        Me.m_btnSectionSources.Size = New System.Drawing.Size(23, 22)
        Me.m_btnSectionSources.Text = "Section Sources"
        Me.m_btnSectionSources.ToolTipText = "Display Section Sources dialog"
        '
        'm_btnSampleLineGroupProps
        '
        Me.m_btnSampleLineGroupProps.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnSampleLineGroupProps.Image = My.Resources.Resources.SampleLineGroupProperties
        Me.m_btnSampleLineGroupProps.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnSampleLineGroupProps.Name = "m_btnSampleLineGroupProps"
        Me.m_btnSampleLineGroupProps.Size = New System.Drawing.Size(23, 22)
        Me.m_btnSampleLineGroupProps.Text = "Sample Line Group Properties"
        Me.m_btnSampleLineGroupProps.ToolTipText = "Disply Sample Line Group Properties dialog"
        '
        'm_btnUCS
        '
        Me.m_btnUCS.Checked = true
        Me.m_btnUCS.CheckOnClick = true
        Me.m_btnUCS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.m_btnUCS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnUCS.Image = My.Resources.Resources.ucs_section_view
        Me.m_btnUCS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnUCS.Name = "m_btnUCS"
        Me.m_btnUCS.Size = New System.Drawing.Size(23, 22)
        Me.m_btnUCS.Text = "Toogle Section View UCS"
        Me.m_btnUCS.ToolTipText = "Toogle Section View user coordinate system"
        '
        'm_btnPreviewForward
        '
        Me.m_btnPreviewForward.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnPreviewForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnPreviewForward.Image = My.Resources.Resources.preview_forward
        Me.m_btnPreviewForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnPreviewForward.Name = "m_btnPreviewForward"
        Me.m_btnPreviewForward.Size = New System.Drawing.Size(23, 22)
        Me.m_btnPreviewForward.ToolTipText = "Preview section views forward at the specified at the specified pause interval"
        '
        'm_btnRefresh
        '
        Me.m_btnRefresh.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnRefresh.Image = My.Resources.Resources.generic_refresh
        Me.m_btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnRefresh.Name = "m_btnRefresh"
        Me.m_btnRefresh.Size = New System.Drawing.Size(23, 22)
        Me.m_btnRefresh.Text = "Refresh"
        Me.m_btnRefresh.ToolTipText = "Click here to refresh the Section Surface Editor"
        '
        'm_btnInfo
        '
        Me.m_btnInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnInfo.Image = My.Resources.Resources.generic_information
        Me.m_btnInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnInfo.Name = "m_btnInfo"
        Me.m_btnInfo.Size = New System.Drawing.Size(23, 22)
        Me.m_btnInfo.Text = "Click here for information about Section Surface Editor"
        '
        'ButtonBack
        '
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBack.BackgroundImage = My.Resources.Resources.generic_previous_arrow
        Me.ButtonBack.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonBack.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ButtonBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonBack.Location = New System.Drawing.Point(218, 69)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonBack.Size = New System.Drawing.Size(24, 24)
        Me.ButtonBack.TabIndex = 3
        Me.ButtonBack.UseVisualStyleBackColor = false
        '
        'ButtonNext
        '
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonNext.BackgroundImage = My.Resources.Resources.generic_next_arrow
        Me.ButtonNext.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonNext.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.ButtonNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonNext.Location = New System.Drawing.Point(458, 69)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonNext.Size = New System.Drawing.Size(24, 24)
        Me.ButtonNext.TabIndex = 5
        Me.ButtonNext.UseVisualStyleBackColor = false
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'm_btnPreviewBack
        '
        Me.m_btnPreviewBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnPreviewBack.Image = My.Resources.Resources.preview_back
        Me.m_btnPreviewBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnPreviewBack.Name = "m_btnPreviewBack"
        Me.m_btnPreviewBack.Size = New System.Drawing.Size(23, 22)
        Me.m_btnPreviewBack.ToolTipText = "Preview section views backward at the specified at the specified pause interval"
        '
        'FormEditSectionSurfaces
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(494, 687)
        Me.Controls.Add(Me.m_toolstrip)
        Me.Controls.Add(Me.LabelAlignment)
        Me.Controls.Add(Me.ComboBoxAlignment)
        Me.Controls.Add(Me.LabelStation)
        Me.Controls.Add(Me.ComboBoxStation)
        Me.Controls.Add(Me.ButtonBack)
        Me.Controls.Add(Me.ButtonNext)
        Me.Controls.Add(Me.TabControlOperations)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonImport)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Location = New System.Drawing.Point(3, 23)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(510, 725)
        Me.Name = "FormEditSectionSurfaces"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Section Surface Editor"
        Me.TabControlOperations.ResumeLayout(false)
        Me.m_toolstrip.ResumeLayout(false)
        Me.m_toolstrip.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents TabControlOperations As System.Windows.Forms.TabControl
    Friend WithEvents TabPageDetectOpenSurfaces As System.Windows.Forms.TabPage
    Friend WithEvents TabPageEditInSection As System.Windows.Forms.TabPage
    Friend WithEvents TabPageBatchTrimAcrossSections As System.Windows.Forms.TabPage
    Friend WithEvents TabPageBatchExtendAcrossSections As System.Windows.Forms.TabPage
    Friend WithEvents TabPageBatchMergeAcrossSections As System.Windows.Forms.TabPage
    Friend WithEvents TabPageCopySurface As System.Windows.Forms.TabPage
    Friend WithEvents m_toolstrip As System.Windows.Forms.ToolStrip
    Friend WithEvents m_btnEventViewer As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_btnSectionSources As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_btnSampleLineGroupProps As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_btnInfo As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_btnUCS As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_btnPreviewForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents m_tbPause As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents m_btnPreviewBack As System.Windows.Forms.ToolStripButton
#End Region
End Class
