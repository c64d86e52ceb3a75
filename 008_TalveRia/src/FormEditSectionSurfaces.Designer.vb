<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FormEditSectionSurfaces
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTipSSE As System.Windows.Forms.ToolTip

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipSSE = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbSLG = New System.Windows.Forms.Button()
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
        Me.TabPageBatchExtendAcrossSections = New System.Windows.Forms.TabPage()
        Me.TabPageCopySurface = New System.Windows.Forms.TabPage()
        Me.TabPageBatchMergeAcrossSections = New System.Windows.Forms.TabPage()
        Me.m_toolstrip = New System.Windows.Forms.ToolStrip()
        Me.m_btnEventViewer = New System.Windows.Forms.ToolStripButton()
        Me.m_btnSectionSources = New System.Windows.Forms.ToolStripButton()
        Me.m_btnSampleLineGroupProps = New System.Windows.Forms.ToolStripButton()
        Me.m_btnUCS = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_btnPreview = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.m_btnInfo = New System.Windows.Forms.ToolStripButton()
        Me.cbDestinationSurface = New System.Windows.Forms.ComboBox()
        Me.cbSourceSurface = New System.Windows.Forms.ComboBox()
        Me.cbSourceTwoSurface = New System.Windows.Forms.ComboBox()
        Me.LabelSource = New System.Windows.Forms.Label()
        Me.LabelSourceTwo = New System.Windows.Forms.Label()
        Me.LabelDestination = New System.Windows.Forms.Label()
        Me.cbStationOptions = New System.Windows.Forms.ComboBox()
        Me.cbStationEnd = New System.Windows.Forms.ComboBox()
        Me.LabelApply = New System.Windows.Forms.Label()
        Me.PanelWait = New System.Windows.Forms.Panel()
        Me.LabelWait = New System.Windows.Forms.Label()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
        Me.ButtonSourcePick = New System.Windows.Forms.Button()
        Me.ButtonSourceTwoPick = New System.Windows.Forms.Button()
        Me.ButtonDestinationNew = New System.Windows.Forms.Button()
        Me.ButtonDestinationPick = New System.Windows.Forms.Button()
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.m_txtZoom = New System.Windows.Forms.ToolStripTextBox()
        Me.TabControlOperations.SuspendLayout()
        Me.m_toolstrip.SuspendLayout()
        Me.PanelWait.SuspendLayout()
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbSLG
        '
        Me.cbSLG.BackColor = System.Drawing.SystemColors.Control
        Me.cbSLG.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.cbSLG.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbSLG.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSLG.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbSLG.Location = New System.Drawing.Point(168, 54)
        Me.cbSLG.Name = "cbSLG"
        Me.cbSLG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSLG.Size = New System.Drawing.Size(27, 24)
        Me.cbSLG.TabIndex = 26
        Me.cbSLG.Text = "..."
        Me.ToolTipSSE.SetToolTip(Me.cbSLG, " select sample line group and/or section view group ")
        Me.cbSLG.UseVisualStyleBackColor = True
        '
        'LabelAlignment
        '
        Me.LabelAlignment.AutoSize = True
        Me.LabelAlignment.BackColor = System.Drawing.SystemColors.Control
        Me.LabelAlignment.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelAlignment.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAlignment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelAlignment.Location = New System.Drawing.Point(13, 36)
        Me.LabelAlignment.Name = "LabelAlignment"
        Me.LabelAlignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelAlignment.Size = New System.Drawing.Size(62, 14)
        Me.LabelAlignment.TabIndex = 0
        Me.LabelAlignment.Text = "A&lignment"
        Me.LabelAlignment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxAlignment
        '
        Me.ComboBoxAlignment.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxAlignment.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAlignment.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxAlignment.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxAlignment.Location = New System.Drawing.Point(12, 55)
        Me.ComboBoxAlignment.Name = "ComboBoxAlignment"
        Me.ComboBoxAlignment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxAlignment.Size = New System.Drawing.Size(150, 22)
        Me.ComboBoxAlignment.TabIndex = 2
        '
        'LabelStation
        '
        Me.LabelStation.AutoSize = True
        Me.LabelStation.BackColor = System.Drawing.SystemColors.Control
        Me.LabelStation.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelStation.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelStation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelStation.Location = New System.Drawing.Point(202, 36)
        Me.LabelStation.Name = "LabelStation"
        Me.LabelStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelStation.Size = New System.Drawing.Size(46, 14)
        Me.LabelStation.TabIndex = 1
        Me.LabelStation.Text = "&Station"
        Me.LabelStation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxStation
        '
        Me.ComboBoxStation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxStation.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBoxStation.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboBoxStation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxStation.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxStation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboBoxStation.Location = New System.Drawing.Point(201, 55)
        Me.ComboBoxStation.Name = "ComboBoxStation"
        Me.ComboBoxStation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxStation.Size = New System.Drawing.Size(249, 22)
        Me.ComboBoxStation.TabIndex = 3
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonClose.Location = New System.Drawing.Point(414, 641)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonClose.Size = New System.Drawing.Size(96, 26)
        Me.ButtonClose.TabIndex = 21
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'ButtonImport
        '
        Me.ButtonImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonImport.AutoSize = True
        Me.ButtonImport.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonImport.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonImport.Location = New System.Drawing.Point(12, 641)
        Me.ButtonImport.Name = "ButtonImport"
        Me.ButtonImport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonImport.Size = New System.Drawing.Size(96, 26)
        Me.ButtonImport.TabIndex = 20
        Me.ButtonImport.Text = "Import..."
        Me.ButtonImport.UseVisualStyleBackColor = True
        '
        'ButtonExport
        '
        Me.ButtonExport.AutoSize = True
        Me.ButtonExport.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonExport.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonExport.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonExport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonExport.Location = New System.Drawing.Point(97, 475)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonExport.Size = New System.Drawing.Size(75, 24)
        Me.ButtonExport.TabIndex = 7
        Me.ButtonExport.Text = "Export..."
        Me.ButtonExport.UseVisualStyleBackColor = False
        '
        'TabControlOperations
        '
        Me.TabControlOperations.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlOperations.Controls.Add(Me.TabPageDetectOpenSurfaces)
        Me.TabControlOperations.Controls.Add(Me.TabPageEditInSection)
        Me.TabControlOperations.Controls.Add(Me.TabPageBatchExtendAcrossSections)
        Me.TabControlOperations.Controls.Add(Me.TabPageCopySurface)
        Me.TabControlOperations.Controls.Add(Me.TabPageBatchMergeAcrossSections)
        Me.TabControlOperations.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControlOperations.Location = New System.Drawing.Point(11, 220)
        Me.TabControlOperations.Name = "TabControlOperations"
        Me.TabControlOperations.SelectedIndex = 0
        Me.TabControlOperations.Size = New System.Drawing.Size(502, 416)
        Me.TabControlOperations.TabIndex = 19
        '
        'TabPageDetectOpenSurfaces
        '
        Me.TabPageDetectOpenSurfaces.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageDetectOpenSurfaces.Location = New System.Drawing.Point(4, 23)
        Me.TabPageDetectOpenSurfaces.Name = "TabPageDetectOpenSurfaces"
        Me.TabPageDetectOpenSurfaces.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDetectOpenSurfaces.Size = New System.Drawing.Size(494, 389)
        Me.TabPageDetectOpenSurfaces.TabIndex = 0
        Me.TabPageDetectOpenSurfaces.Text = "  Detect  "
        '
        'TabPageEditInSection
        '
        Me.TabPageEditInSection.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageEditInSection.Location = New System.Drawing.Point(4, 23)
        Me.TabPageEditInSection.Name = "TabPageEditInSection"
        Me.TabPageEditInSection.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageEditInSection.Size = New System.Drawing.Size(494, 389)
        Me.TabPageEditInSection.TabIndex = 1
        Me.TabPageEditInSection.Text = "  Edit  "
        '
        'TabPageBatchExtendAcrossSections
        '
        Me.TabPageBatchExtendAcrossSections.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageBatchExtendAcrossSections.Location = New System.Drawing.Point(4, 23)
        Me.TabPageBatchExtendAcrossSections.Name = "TabPageBatchExtendAcrossSections"
        Me.TabPageBatchExtendAcrossSections.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageBatchExtendAcrossSections.Size = New System.Drawing.Size(494, 389)
        Me.TabPageBatchExtendAcrossSections.TabIndex = 3
        Me.TabPageBatchExtendAcrossSections.Text = "  Trim && Extend  "
        '
        'TabPageCopySurface
        '
        Me.TabPageCopySurface.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageCopySurface.Location = New System.Drawing.Point(4, 23)
        Me.TabPageCopySurface.Name = "TabPageCopySurface"
        Me.TabPageCopySurface.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCopySurface.Size = New System.Drawing.Size(494, 389)
        Me.TabPageCopySurface.TabIndex = 6
        Me.TabPageCopySurface.Text = "  Copy  "
        '
        'TabPageBatchMergeAcrossSections
        '
        Me.TabPageBatchMergeAcrossSections.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageBatchMergeAcrossSections.Location = New System.Drawing.Point(4, 23)
        Me.TabPageBatchMergeAcrossSections.Name = "TabPageBatchMergeAcrossSections"
        Me.TabPageBatchMergeAcrossSections.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageBatchMergeAcrossSections.Size = New System.Drawing.Size(494, 389)
        Me.TabPageBatchMergeAcrossSections.TabIndex = 5
        Me.TabPageBatchMergeAcrossSections.Text = "  Merge  "
        '
        'm_toolstrip
        '
        Me.m_toolstrip.BackColor = System.Drawing.SystemColors.ControlLight
        Me.m_toolstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.m_btnEventViewer, Me.m_btnSectionSources, Me.m_btnSampleLineGroupProps, Me.m_btnUCS, Me.ToolStripSeparator3, Me.m_btnPreview, Me.ToolStripSeparator2, Me.m_txtZoom, Me.m_btnRefresh, Me.ToolStripSeparator1, Me.m_btnInfo})
        Me.m_toolstrip.Location = New System.Drawing.Point(0, 0)
        Me.m_toolstrip.Name = "m_toolstrip"
        Me.m_toolstrip.Size = New System.Drawing.Size(524, 25)
        Me.m_toolstrip.TabIndex = 22
        Me.m_toolstrip.Text = "ToolStrip1"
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
        Me.m_btnUCS.Checked = True
        Me.m_btnUCS.CheckOnClick = True
        Me.m_btnUCS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.m_btnUCS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnUCS.Image = My.Resources.Resources.ucs_section_view
        Me.m_btnUCS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnUCS.Name = "m_btnUCS"
        Me.m_btnUCS.Size = New System.Drawing.Size(23, 22)
        Me.m_btnUCS.Text = "Toogle Section View UCS"
        Me.m_btnUCS.ToolTipText = "Toogle Section View user coordinate system"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'm_btnPreview
        '
        Me.m_btnPreview.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.m_btnPreview.Image = My.Resources.Resources.preview_forward
        Me.m_btnPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.m_btnPreview.Name = "m_btnPreview"
        Me.m_btnPreview.Size = New System.Drawing.Size(23, 22)
        Me.m_btnPreview.ToolTipText = "Scan through section views"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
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
        Me.m_btnRefresh.ToolTipText = "Refresh the SSE"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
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
        'cbDestinationSurface
        '
        Me.cbDestinationSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDestinationSurface.BackColor = System.Drawing.SystemColors.Window
        Me.cbDestinationSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbDestinationSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDestinationSurface.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDestinationSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbDestinationSurface.Location = New System.Drawing.Point(168, 148)
        Me.cbDestinationSurface.Name = "cbDestinationSurface"
        Me.cbDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbDestinationSurface.Size = New System.Drawing.Size(282, 22)
        Me.cbDestinationSurface.TabIndex = 13
        '
        'cbSourceSurface
        '
        Me.cbSourceSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSourceSurface.BackColor = System.Drawing.SystemColors.Window
        Me.cbSourceSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbSourceSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceSurface.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSourceSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbSourceSurface.Location = New System.Drawing.Point(168, 92)
        Me.cbSourceSurface.Name = "cbSourceSurface"
        Me.cbSourceSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSourceSurface.Size = New System.Drawing.Size(312, 22)
        Me.cbSourceSurface.TabIndex = 7
        '
        'cbSourceTwoSurface
        '
        Me.cbSourceTwoSurface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSourceTwoSurface.BackColor = System.Drawing.SystemColors.Window
        Me.cbSourceTwoSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbSourceTwoSurface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSourceTwoSurface.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSourceTwoSurface.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cbSourceTwoSurface.Location = New System.Drawing.Point(168, 120)
        Me.cbSourceTwoSurface.Name = "cbSourceTwoSurface"
        Me.cbSourceTwoSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSourceTwoSurface.Size = New System.Drawing.Size(312, 22)
        Me.cbSourceTwoSurface.TabIndex = 10
        '
        'LabelSource
        '
        Me.LabelSource.AutoSize = True
        Me.LabelSource.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSource.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSource.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSource.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSource.Location = New System.Drawing.Point(13, 94)
        Me.LabelSource.Name = "LabelSource"
        Me.LabelSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSource.Size = New System.Drawing.Size(92, 14)
        Me.LabelSource.TabIndex = 6
        Me.LabelSource.Text = "Source surface:"
        Me.LabelSource.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSourceTwo
        '
        Me.LabelSourceTwo.AutoSize = True
        Me.LabelSourceTwo.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSourceTwo.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSourceTwo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSourceTwo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSourceTwo.Location = New System.Drawing.Point(13, 122)
        Me.LabelSourceTwo.Name = "LabelSourceTwo"
        Me.LabelSourceTwo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSourceTwo.Size = New System.Drawing.Size(103, 14)
        Me.LabelSourceTwo.TabIndex = 9
        Me.LabelSourceTwo.Text = "Source surface 2:"
        Me.LabelSourceTwo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelDestination
        '
        Me.LabelDestination.AutoSize = True
        Me.LabelDestination.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDestination.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDestination.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDestination.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDestination.Location = New System.Drawing.Point(13, 150)
        Me.LabelDestination.Name = "LabelDestination"
        Me.LabelDestination.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDestination.Size = New System.Drawing.Size(115, 14)
        Me.LabelDestination.TabIndex = 12
        Me.LabelDestination.Text = "Destination surface:"
        Me.LabelDestination.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbStationOptions
        '
        Me.cbStationOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbStationOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStationOptions.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStationOptions.FormattingEnabled = True
        Me.cbStationOptions.Items.AddRange(New Object() {"Current station only", "Current station to", "All stations"})
        Me.cbStationOptions.Location = New System.Drawing.Point(168, 184)
        Me.cbStationOptions.Name = "cbStationOptions"
        Me.cbStationOptions.Size = New System.Drawing.Size(161, 22)
        Me.cbStationOptions.TabIndex = 17
        '
        'cbStationEnd
        '
        Me.cbStationEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbStationEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStationEnd.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStationEnd.FormattingEnabled = True
        Me.cbStationEnd.Location = New System.Drawing.Point(335, 184)
        Me.cbStationEnd.Name = "cbStationEnd"
        Me.cbStationEnd.Size = New System.Drawing.Size(175, 22)
        Me.cbStationEnd.TabIndex = 18
        '
        'LabelApply
        '
        Me.LabelApply.AutoSize = True
        Me.LabelApply.BackColor = System.Drawing.SystemColors.Control
        Me.LabelApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelApply.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelApply.Location = New System.Drawing.Point(13, 186)
        Me.LabelApply.Name = "LabelApply"
        Me.LabelApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelApply.Size = New System.Drawing.Size(57, 14)
        Me.LabelApply.TabIndex = 16
        Me.LabelApply.Text = "Apply to:"
        Me.LabelApply.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelWait
        '
        Me.PanelWait.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.PanelWait.Controls.Add(Me.LabelWait)
        Me.PanelWait.Location = New System.Drawing.Point(221, 32)
        Me.PanelWait.Name = "PanelWait"
        Me.PanelWait.Size = New System.Drawing.Size(200, 50)
        Me.PanelWait.TabIndex = 25
        Me.PanelWait.Visible = False
        '
        'LabelWait
        '
        Me.LabelWait.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LabelWait.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelWait.Location = New System.Drawing.Point(1, 1)
        Me.LabelWait.Name = "LabelWait"
        Me.LabelWait.Size = New System.Drawing.Size(198, 48)
        Me.LabelWait.TabIndex = 0
        Me.LabelWait.Text = "Wait"
        Me.LabelWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer
        '
        Me.Timer.Interval = 150
        '
        'PictureBoxDummy
        '
        Me.PictureBoxDummy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBoxDummy.Location = New System.Drawing.Point(204, 642)
        Me.PictureBoxDummy.Name = "PictureBoxDummy"
        Me.PictureBoxDummy.Size = New System.Drawing.Size(72, 25)
        Me.PictureBoxDummy.TabIndex = 23
        Me.PictureBoxDummy.TabStop = False
        '
        'ButtonSourcePick
        '
        Me.ButtonSourcePick.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSourcePick.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonSourcePick.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonSourcePick.Image = My.Resources.Resources.GenericPickObject
        Me.ButtonSourcePick.Location = New System.Drawing.Point(486, 91)
        Me.ButtonSourcePick.Name = "ButtonSourcePick"
        Me.ButtonSourcePick.Size = New System.Drawing.Size(24, 24)
        Me.ButtonSourcePick.TabIndex = 8
        Me.ButtonSourcePick.UseVisualStyleBackColor = True
        '
        'ButtonSourceTwoPick
        '
        Me.ButtonSourceTwoPick.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSourceTwoPick.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonSourceTwoPick.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonSourceTwoPick.Image = My.Resources.Resources.GenericPickObject
        Me.ButtonSourceTwoPick.Location = New System.Drawing.Point(486, 119)
        Me.ButtonSourceTwoPick.Name = "ButtonSourceTwoPick"
        Me.ButtonSourceTwoPick.Size = New System.Drawing.Size(24, 24)
        Me.ButtonSourceTwoPick.TabIndex = 11
        Me.ButtonSourceTwoPick.UseVisualStyleBackColor = True
        '
        'ButtonDestinationNew
        '
        Me.ButtonDestinationNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationNew.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationNew.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDestinationNew.Image = My.Resources.Resources.surface_create
        Me.ButtonDestinationNew.Location = New System.Drawing.Point(456, 147)
        Me.ButtonDestinationNew.Name = "ButtonDestinationNew"
        Me.ButtonDestinationNew.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationNew.TabIndex = 14
        Me.ButtonDestinationNew.UseVisualStyleBackColor = True
        '
        'ButtonDestinationPick
        '
        Me.ButtonDestinationPick.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationPick.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationPick.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDestinationPick.Image = My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationPick.Location = New System.Drawing.Point(486, 147)
        Me.ButtonDestinationPick.Name = "ButtonDestinationPick"
        Me.ButtonDestinationPick.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationPick.TabIndex = 15
        Me.ButtonDestinationPick.UseVisualStyleBackColor = True
        '
        'ButtonBack
        '
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBack.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonBack.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonBack.Image = My.Resources.Resources.generic_previous_arrow
        Me.ButtonBack.Location = New System.Drawing.Point(456, 54)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonBack.Size = New System.Drawing.Size(24, 24)
        Me.ButtonBack.TabIndex = 4
        Me.ButtonBack.UseVisualStyleBackColor = True
        '
        'ButtonNext
        '
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonNext.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonNext.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonNext.Image = My.Resources.Resources.generic_next_arrow
        Me.ButtonNext.Location = New System.Drawing.Point(486, 54)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonNext.Size = New System.Drawing.Size(24, 24)
        Me.ButtonNext.TabIndex = 5
        Me.ButtonNext.UseVisualStyleBackColor = True
        '
        'm_txtZoom
        '
        Me.m_txtZoom.Name = "m_txtZoom"
        Me.m_txtZoom.ShortcutsEnabled = False
        Me.m_txtZoom.Size = New System.Drawing.Size(30, 25)
        Me.m_txtZoom.Text = "1.00"
        Me.m_txtZoom.ToolTipText = "Default zoom scale for section view"
        '
        'FormEditSectionSurfaces
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(524, 676)
        Me.Controls.Add(Me.cbSLG)
        Me.Controls.Add(Me.PictureBoxDummy)
        Me.Controls.Add(Me.LabelApply)
        Me.Controls.Add(Me.cbStationEnd)
        Me.Controls.Add(Me.cbStationOptions)
        Me.Controls.Add(Me.LabelDestination)
        Me.Controls.Add(Me.LabelSourceTwo)
        Me.Controls.Add(Me.LabelSource)
        Me.Controls.Add(Me.ButtonSourcePick)
        Me.Controls.Add(Me.ButtonSourceTwoPick)
        Me.Controls.Add(Me.ButtonDestinationNew)
        Me.Controls.Add(Me.ButtonDestinationPick)
        Me.Controls.Add(Me.cbDestinationSurface)
        Me.Controls.Add(Me.cbSourceSurface)
        Me.Controls.Add(Me.cbSourceTwoSurface)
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
        Me.Controls.Add(Me.PanelWait)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(3, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(540, 715)
        Me.Name = "FormEditSectionSurfaces"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Section Surface Editor"
        Me.TabControlOperations.ResumeLayout(False)
        Me.m_toolstrip.ResumeLayout(False)
        Me.m_toolstrip.PerformLayout()
        Me.PanelWait.ResumeLayout(False)
        CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControlOperations As System.Windows.Forms.TabControl
    Friend WithEvents TabPageDetectOpenSurfaces As System.Windows.Forms.TabPage
    Friend WithEvents TabPageEditInSection As System.Windows.Forms.TabPage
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
    Friend WithEvents m_btnPreview As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents cbDestinationSurface As System.Windows.Forms.ComboBox
    Public WithEvents cbSourceSurface As System.Windows.Forms.ComboBox
    Public WithEvents cbSourceTwoSurface As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonDestinationNew As System.Windows.Forms.Button
    Friend WithEvents ButtonDestinationPick As System.Windows.Forms.Button
    Friend WithEvents ButtonSourceTwoPick As System.Windows.Forms.Button
    Friend WithEvents ButtonSourcePick As System.Windows.Forms.Button
    Public WithEvents LabelSource As System.Windows.Forms.Label
    Public WithEvents LabelSourceTwo As System.Windows.Forms.Label
    Public WithEvents LabelDestination As System.Windows.Forms.Label
    Friend WithEvents cbStationOptions As System.Windows.Forms.ComboBox
    Friend WithEvents cbStationEnd As System.Windows.Forms.ComboBox
    Public WithEvents LabelApply As System.Windows.Forms.Label
    Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox
    Friend WithEvents PanelWait As System.Windows.Forms.Panel
    Friend WithEvents LabelWait As System.Windows.Forms.Label
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Public WithEvents cbSLG As System.Windows.Forms.Button
    Friend WithEvents m_txtZoom As System.Windows.Forms.ToolStripTextBox

End Class
