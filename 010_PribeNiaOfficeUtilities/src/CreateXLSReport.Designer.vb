<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CreateXLSReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateXLSReport))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lbStations = New System.Windows.Forms.ListBox()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnFirst = New System.Windows.Forms.Button()
        Me.btnLast = New System.Windows.Forms.Button()
        Me.lblXML = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cmsXML = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTitle = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.cmsXML.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(325, 221)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(97, 25)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "Close"
        '
        'btnRefresh
        '
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRefresh.Location = New System.Drawing.Point(12, 12)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(165, 25)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.Text = "Refresh Station List"
        '
        'lbStations
        '
        Me.lbStations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbStations.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lbStations.FormattingEnabled = True
        Me.lbStations.Location = New System.Drawing.Point(12, 46)
        Me.lbStations.Name = "lbStations"
        Me.lbStations.ScrollAlwaysVisible = True
        Me.lbStations.Size = New System.Drawing.Size(165, 199)
        Me.lbStations.TabIndex = 0
        '
        'btnCreate
        '
        Me.btnCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreate.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCreate.Location = New System.Drawing.Point(325, 190)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(97, 25)
        Me.btnCreate.TabIndex = 4
        Me.btnCreate.Text = "Create Report"
        '
        'btnFirst
        '
        Me.btnFirst.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFirst.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnFirst.Location = New System.Drawing.Point(325, 70)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.Size = New System.Drawing.Size(97, 25)
        Me.btnFirst.TabIndex = 2
        Me.btnFirst.Text = "Set First Station"
        '
        'btnLast
        '
        Me.btnLast.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLast.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnLast.Location = New System.Drawing.Point(325, 101)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.Size = New System.Drawing.Size(97, 25)
        Me.btnLast.TabIndex = 3
        Me.btnLast.Text = "Set Last Station"
        '
        'lblXML
        '
        Me.lblXML.AutoSize = True
        Me.lblXML.Location = New System.Drawing.Point(183, 12)
        Me.lblXML.Name = "lblXML"
        Me.lblXML.Size = New System.Drawing.Size(55, 13)
        Me.lblXML.TabIndex = 7
        Me.lblXML.Text = "xml report:"
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(245, 27)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(111, 13)
        Me.lblDate.TabIndex = 9
        Me.lblDate.Text = "2022-06-23  12:00 am"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.ForeColor = System.Drawing.Color.Blue
        Me.lblFile.Location = New System.Drawing.Point(245, 12)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(173, 13)
        Me.lblFile.TabIndex = 8
        Me.lblFile.Text = "EarthWorkTemp.xml (file not found)"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.ForeColor = System.Drawing.Color.Green
        Me.lblStatus.Location = New System.Drawing.Point(183, 46)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblStatus.TabIndex = 10
        Me.lblStatus.Text = "Status"
        '
        'cmsXML
        '
        Me.cmsXML.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTitle, Me.tssSeparator, Me.tsmiFile, Me.tsmiFolder})
        Me.cmsXML.Name = "cmsXML"
        Me.cmsXML.ShowImageMargin = False
        Me.cmsXML.Size = New System.Drawing.Size(136, 76)
        Me.cmsXML.Text = "XML File Menu"
        '
        'tsmiFile
        '
        Me.tsmiFile.Name = "tsmiFile"
        Me.tsmiFile.Size = New System.Drawing.Size(135, 22)
        Me.tsmiFile.Text = "View XML file"
        '
        'tsmiFolder
        '
        Me.tsmiFolder.Name = "tsmiFolder"
        Me.tsmiFolder.Size = New System.Drawing.Size(135, 22)
        Me.tsmiFolder.Text = "View XML folder"
        '
        'tsmiTitle
        '
        Me.tsmiTitle.Enabled = False
        Me.tsmiTitle.Name = "tsmiTitle"
        Me.tsmiTitle.Size = New System.Drawing.Size(135, 22)
        Me.tsmiTitle.Text = "XML File Menu"
        '
        'tssSeparator
        '
        Me.tssSeparator.Name = "tssSeparator"
        Me.tssSeparator.Size = New System.Drawing.Size(132, 6)
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnHelp.Location = New System.Drawing.Point(222, 221)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(97, 25)
        Me.btnHelp.TabIndex = 6
        Me.btnHelp.Text = "Help"
        '
        'CreateXLSReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 256)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.btnFirst)
        Me.Controls.Add(Me.btnLast)
        Me.Controls.Add(Me.lbStations)
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblXML)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(450, 295)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(450, 295)
        Me.Name = "CreateXLSReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Earthworks Materials Report in Excel"
        Me.cmsXML.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnClose As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents lbStations As ListBox
    Friend WithEvents btnCreate As Button
    Friend WithEvents btnFirst As Button
    Friend WithEvents btnLast As Button
    Friend WithEvents lblXML As Label
    Friend WithEvents lblDate As Label
    Friend WithEvents lblFile As Label
    Friend WithEvents lblStatus As Label
    Friend WithEvents cmsXML As ContextMenuStrip
    Friend WithEvents tsmiFile As ToolStripMenuItem
    Friend WithEvents tsmiFolder As ToolStripMenuItem
    Friend WithEvents tsmiTitle As ToolStripMenuItem
    Friend WithEvents tssSeparator As ToolStripSeparator
    Friend WithEvents btnHelp As Button
End Class
