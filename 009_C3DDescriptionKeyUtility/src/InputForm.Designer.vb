<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InputForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InputForm))
        Me.btnClose1 = New System.Windows.Forms.Button()
        Me.lblName1 = New System.Windows.Forms.Label()
        Me.txtName1 = New System.Windows.Forms.TextBox()
        Me.txtDescription1 = New System.Windows.Forms.TextBox()
        Me.lblDescription1 = New System.Windows.Forms.Label()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblList1 = New System.Windows.Forms.Label()
        Me.cbList1 = New System.Windows.Forms.ComboBox()
        Me.btnCopy1 = New System.Windows.Forms.Button()
        Me.btnReplace1 = New System.Windows.Forms.Button()
        Me.btnTemplate1 = New System.Windows.Forms.Button()
        Me.btnHelp1 = New System.Windows.Forms.Button()
        Me.btnRefresh1 = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pagePoints = New System.Windows.Forms.TabPage()
        Me.btnUpdateGroups = New System.Windows.Forms.Button()
        Me.pbProgressS = New System.Windows.Forms.ProgressBar()
        Me.btnPanoramaClear = New System.Windows.Forms.Button()
        Me.cbAll = New System.Windows.Forms.CheckBox()
        Me.btnPanorama = New System.Windows.Forms.Button()
        Me.btnUpdate1 = New System.Windows.Forms.Button()
        Me.pgFigures = New System.Windows.Forms.TabPage()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.cbList2 = New System.Windows.Forms.ComboBox()
        Me.txtName2 = New System.Windows.Forms.TextBox()
        Me.btnUpdate2 = New System.Windows.Forms.Button()
        Me.btnReplace2 = New System.Windows.Forms.Button()
        Me.btnHelp2 = New System.Windows.Forms.Button()
        Me.btnCopy2 = New System.Windows.Forms.Button()
        Me.btnClose2 = New System.Windows.Forms.Button()
        Me.btnRefresh2 = New System.Windows.Forms.Button()
        Me.btnTemplate2 = New System.Windows.Forms.Button()
        Me.lblName2 = New System.Windows.Forms.Label()
        Me.lblList2 = New System.Windows.Forms.Label()
        Me.tabMain.SuspendLayout()
        Me.pagePoints.SuspendLayout()
        Me.pgFigures.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose1
        '
        Me.btnClose1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnClose1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose1.Location = New System.Drawing.Point(366, 214)
        Me.btnClose1.Name = "btnClose1"
        Me.btnClose1.Size = New System.Drawing.Size(100, 24)
        Me.btnClose1.TabIndex = 17
        Me.btnClose1.Text = "Close"
        '
        'lblName1
        '
        Me.lblName1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblName1.AutoSize = True
        Me.lblName1.Location = New System.Drawing.Point(7, 91)
        Me.lblName1.Name = "lblName1"
        Me.lblName1.Size = New System.Drawing.Size(75, 13)
        Me.lblName1.TabIndex = 3
        Me.lblName1.Text = "Key Set Name"
        '
        'txtName1
        '
        Me.txtName1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtName1.Location = New System.Drawing.Point(10, 107)
        Me.txtName1.Name = "txtName1"
        Me.txtName1.Size = New System.Drawing.Size(184, 20)
        Me.txtName1.TabIndex = 4
        '
        'txtDescription1
        '
        Me.txtDescription1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription1.Location = New System.Drawing.Point(10, 149)
        Me.txtDescription1.Name = "txtDescription1"
        Me.txtDescription1.Size = New System.Drawing.Size(256, 20)
        Me.txtDescription1.TabIndex = 6
        '
        'lblDescription1
        '
        Me.lblDescription1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDescription1.AutoSize = True
        Me.lblDescription1.Location = New System.Drawing.Point(7, 133)
        Me.lblDescription1.Name = "lblDescription1"
        Me.lblDescription1.Size = New System.Drawing.Size(60, 13)
        Me.lblDescription1.TabIndex = 5
        Me.lblDescription1.Text = "Description"
        '
        'lblList1
        '
        Me.lblList1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblList1.AutoSize = True
        Me.lblList1.Location = New System.Drawing.Point(6, 12)
        Me.lblList1.Name = "lblList1"
        Me.lblList1.Size = New System.Drawing.Size(199, 13)
        Me.lblList1.TabIndex = 0
        Me.lblList1.Text = "Select Existing Point Description Key Set"
        '
        'cbList1
        '
        Me.cbList1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbList1.FormattingEnabled = True
        Me.cbList1.Location = New System.Drawing.Point(9, 29)
        Me.cbList1.Name = "cbList1"
        Me.cbList1.Size = New System.Drawing.Size(257, 21)
        Me.cbList1.Sorted = True
        Me.cbList1.TabIndex = 1
        '
        'btnCopy1
        '
        Me.btnCopy1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCopy1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCopy1.Location = New System.Drawing.Point(350, 28)
        Me.btnCopy1.Name = "btnCopy1"
        Me.btnCopy1.Size = New System.Drawing.Size(116, 24)
        Me.btnCopy1.TabIndex = 8
        Me.btnCopy1.Text = "Copy to Clipboard"
        '
        'btnReplace1
        '
        Me.btnReplace1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReplace1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnReplace1.Location = New System.Drawing.Point(10, 214)
        Me.btnReplace1.Name = "btnReplace1"
        Me.btnReplace1.Size = New System.Drawing.Size(350, 24)
        Me.btnReplace1.TabIndex = 15
        Me.btnReplace1.Text = "Create or Replace Description Key Set(s)"
        '
        'btnTemplate1
        '
        Me.btnTemplate1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnTemplate1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnTemplate1.Location = New System.Drawing.Point(309, 88)
        Me.btnTemplate1.Name = "btnTemplate1"
        Me.btnTemplate1.Size = New System.Drawing.Size(157, 24)
        Me.btnTemplate1.TabIndex = 11
        Me.btnTemplate1.Text = "Open Excel Template"
        '
        'btnHelp1
        '
        Me.btnHelp1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnHelp1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.btnHelp1.Image = CType(resources.GetObject("btnHelp1.Image"), System.Drawing.Image)
        Me.btnHelp1.Location = New System.Drawing.Point(366, 184)
        Me.btnHelp1.Name = "btnHelp1"
        Me.btnHelp1.Size = New System.Drawing.Size(100, 24)
        Me.btnHelp1.TabIndex = 16
        '
        'btnRefresh1
        '
        Me.btnRefresh1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnRefresh1.ForeColor = System.Drawing.Color.SeaGreen
        Me.btnRefresh1.Image = CType(resources.GetObject("btnRefresh1.Image"), System.Drawing.Image)
        Me.btnRefresh1.Location = New System.Drawing.Point(309, 28)
        Me.btnRefresh1.Name = "btnRefresh1"
        Me.btnRefresh1.Size = New System.Drawing.Size(35, 24)
        Me.btnRefresh1.TabIndex = 7
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pagePoints)
        Me.tabMain.Controls.Add(Me.pgFigures)
        Me.tabMain.Location = New System.Drawing.Point(6, 8)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(486, 274)
        Me.tabMain.TabIndex = 0
        '
        'pagePoints
        '
        Me.pagePoints.Controls.Add(Me.btnUpdateGroups)
        Me.pagePoints.Controls.Add(Me.pbProgressS)
        Me.pagePoints.Controls.Add(Me.btnPanoramaClear)
        Me.pagePoints.Controls.Add(Me.cbAll)
        Me.pagePoints.Controls.Add(Me.btnPanorama)
        Me.pagePoints.Controls.Add(Me.cbList1)
        Me.pagePoints.Controls.Add(Me.txtName1)
        Me.pagePoints.Controls.Add(Me.txtDescription1)
        Me.pagePoints.Controls.Add(Me.btnUpdate1)
        Me.pagePoints.Controls.Add(Me.btnHelp1)
        Me.pagePoints.Controls.Add(Me.btnClose1)
        Me.pagePoints.Controls.Add(Me.btnTemplate1)
        Me.pagePoints.Controls.Add(Me.btnReplace1)
        Me.pagePoints.Controls.Add(Me.btnRefresh1)
        Me.pagePoints.Controls.Add(Me.btnCopy1)
        Me.pagePoints.Controls.Add(Me.lblName1)
        Me.pagePoints.Controls.Add(Me.lblDescription1)
        Me.pagePoints.Controls.Add(Me.lblList1)
        Me.pagePoints.Location = New System.Drawing.Point(4, 22)
        Me.pagePoints.Name = "pagePoints"
        Me.pagePoints.Padding = New System.Windows.Forms.Padding(3)
        Me.pagePoints.Size = New System.Drawing.Size(478, 248)
        Me.pagePoints.TabIndex = 0
        Me.pagePoints.Text = "    Point Description Key Sets    "
        Me.pagePoints.UseVisualStyleBackColor = True
        '
        'btnUpdateGroups
        '
        Me.btnUpdateGroups.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUpdateGroups.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUpdateGroups.Location = New System.Drawing.Point(211, 184)
        Me.btnUpdateGroups.Name = "btnUpdateGroups"
        Me.btnUpdateGroups.Size = New System.Drawing.Size(149, 24)
        Me.btnUpdateGroups.TabIndex = 14
        Me.btnUpdateGroups.Text = "Update Point Groups"
        '
        'pbProgressS
        '
        Me.pbProgressS.Location = New System.Drawing.Point(310, 118)
        Me.pbProgressS.Name = "pbProgressS"
        Me.pbProgressS.Size = New System.Drawing.Size(155, 10)
        Me.pbProgressS.Step = 1
        Me.pbProgressS.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbProgressS.TabIndex = 12
        Me.pbProgressS.Visible = False
        '
        'btnPanoramaClear
        '
        Me.btnPanoramaClear.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnPanoramaClear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPanoramaClear.Location = New System.Drawing.Point(431, 58)
        Me.btnPanoramaClear.Name = "btnPanoramaClear"
        Me.btnPanoramaClear.Size = New System.Drawing.Size(35, 24)
        Me.btnPanoramaClear.TabIndex = 10
        Me.btnPanoramaClear.Text = "X"
        '
        'cbAll
        '
        Me.cbAll.AutoSize = True
        Me.cbAll.Location = New System.Drawing.Point(10, 63)
        Me.cbAll.Name = "cbAll"
        Me.cbAll.Size = New System.Drawing.Size(165, 17)
        Me.cbAll.TabIndex = 2
        Me.cbAll.Text = "Copy All Description Key Sets"
        Me.cbAll.UseVisualStyleBackColor = True
        '
        'btnPanorama
        '
        Me.btnPanorama.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnPanorama.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPanorama.Location = New System.Drawing.Point(309, 58)
        Me.btnPanorama.Name = "btnPanorama"
        Me.btnPanorama.Size = New System.Drawing.Size(116, 24)
        Me.btnPanorama.TabIndex = 9
        Me.btnPanorama.Text = "Load Panorama"
        '
        'btnUpdate1
        '
        Me.btnUpdate1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUpdate1.Location = New System.Drawing.Point(10, 184)
        Me.btnUpdate1.Name = "btnUpdate1"
        Me.btnUpdate1.Size = New System.Drawing.Size(195, 24)
        Me.btnUpdate1.TabIndex = 13
        Me.btnUpdate1.Text = "Update Description Key Set(s)"
        '
        'pgFigures
        '
        Me.pgFigures.Controls.Add(Me.pbProgress)
        Me.pgFigures.Controls.Add(Me.cbList2)
        Me.pgFigures.Controls.Add(Me.txtName2)
        Me.pgFigures.Controls.Add(Me.btnUpdate2)
        Me.pgFigures.Controls.Add(Me.btnReplace2)
        Me.pgFigures.Controls.Add(Me.btnHelp2)
        Me.pgFigures.Controls.Add(Me.btnCopy2)
        Me.pgFigures.Controls.Add(Me.btnClose2)
        Me.pgFigures.Controls.Add(Me.btnRefresh2)
        Me.pgFigures.Controls.Add(Me.btnTemplate2)
        Me.pgFigures.Controls.Add(Me.lblName2)
        Me.pgFigures.Controls.Add(Me.lblList2)
        Me.pgFigures.Location = New System.Drawing.Point(4, 22)
        Me.pgFigures.Name = "pgFigures"
        Me.pgFigures.Padding = New System.Windows.Forms.Padding(3)
        Me.pgFigures.Size = New System.Drawing.Size(478, 248)
        Me.pgFigures.TabIndex = 1
        Me.pgFigures.Text = "    Figure Prefix Databases    "
        Me.pgFigures.UseVisualStyleBackColor = True
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(310, 88)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(155, 10)
        Me.pbProgress.Step = 1
        Me.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbProgress.TabIndex = 11
        Me.pbProgress.Visible = False
        '
        'cbList2
        '
        Me.cbList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbList2.FormattingEnabled = True
        Me.cbList2.Location = New System.Drawing.Point(9, 29)
        Me.cbList2.Name = "cbList2"
        Me.cbList2.Size = New System.Drawing.Size(257, 21)
        Me.cbList2.Sorted = True
        Me.cbList2.TabIndex = 1
        '
        'txtName2
        '
        Me.txtName2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtName2.Location = New System.Drawing.Point(10, 149)
        Me.txtName2.Name = "txtName2"
        Me.txtName2.Size = New System.Drawing.Size(184, 20)
        Me.txtName2.TabIndex = 6
        '
        'btnUpdate2
        '
        Me.btnUpdate2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUpdate2.Location = New System.Drawing.Point(10, 184)
        Me.btnUpdate2.Name = "btnUpdate2"
        Me.btnUpdate2.Size = New System.Drawing.Size(256, 24)
        Me.btnUpdate2.TabIndex = 7
        Me.btnUpdate2.Text = "Update Prefix Database"
        '
        'btnReplace2
        '
        Me.btnReplace2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReplace2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnReplace2.Location = New System.Drawing.Point(10, 214)
        Me.btnReplace2.Name = "btnReplace2"
        Me.btnReplace2.Size = New System.Drawing.Size(256, 24)
        Me.btnReplace2.TabIndex = 8
        Me.btnReplace2.Text = "Create Prefix Database"
        '
        'btnHelp2
        '
        Me.btnHelp2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.btnHelp2.Image = CType(resources.GetObject("btnHelp2.Image"), System.Drawing.Image)
        Me.btnHelp2.Location = New System.Drawing.Point(366, 184)
        Me.btnHelp2.Name = "btnHelp2"
        Me.btnHelp2.Size = New System.Drawing.Size(100, 24)
        Me.btnHelp2.TabIndex = 9
        '
        'btnCopy2
        '
        Me.btnCopy2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCopy2.Location = New System.Drawing.Point(350, 28)
        Me.btnCopy2.Name = "btnCopy2"
        Me.btnCopy2.Size = New System.Drawing.Size(116, 24)
        Me.btnCopy2.TabIndex = 3
        Me.btnCopy2.Text = "Copy to Clipboard"
        '
        'btnClose2
        '
        Me.btnClose2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose2.Location = New System.Drawing.Point(366, 214)
        Me.btnClose2.Name = "btnClose2"
        Me.btnClose2.Size = New System.Drawing.Size(100, 24)
        Me.btnClose2.TabIndex = 10
        Me.btnClose2.Text = "Close"
        '
        'btnRefresh2
        '
        Me.btnRefresh2.ForeColor = System.Drawing.Color.SeaGreen
        Me.btnRefresh2.Image = CType(resources.GetObject("btnRefresh2.Image"), System.Drawing.Image)
        Me.btnRefresh2.Location = New System.Drawing.Point(309, 28)
        Me.btnRefresh2.Name = "btnRefresh2"
        Me.btnRefresh2.Size = New System.Drawing.Size(35, 24)
        Me.btnRefresh2.TabIndex = 2
        '
        'btnTemplate2
        '
        Me.btnTemplate2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnTemplate2.Location = New System.Drawing.Point(309, 58)
        Me.btnTemplate2.Name = "btnTemplate2"
        Me.btnTemplate2.Size = New System.Drawing.Size(157, 24)
        Me.btnTemplate2.TabIndex = 4
        Me.btnTemplate2.Text = "Open Excel Template"
        '
        'lblName2
        '
        Me.lblName2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblName2.AutoSize = True
        Me.lblName2.Location = New System.Drawing.Point(7, 133)
        Me.lblName2.Name = "lblName2"
        Me.lblName2.Size = New System.Drawing.Size(113, 13)
        Me.lblName2.TabIndex = 5
        Me.lblName2.Text = "Prefix Database Name"
        '
        'lblList2
        '
        Me.lblList2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblList2.AutoSize = True
        Me.lblList2.Location = New System.Drawing.Point(6, 12)
        Me.lblList2.Name = "lblList2"
        Me.lblList2.Size = New System.Drawing.Size(186, 13)
        Me.lblList2.TabIndex = 0
        Me.lblList2.Text = "Select Existing Figure Prefix Database"
        '
        'InputForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 288)
        Me.Controls.Add(Me.tabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InputForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Description Key - Clipboard Utility"
        Me.tabMain.ResumeLayout(False)
        Me.pagePoints.ResumeLayout(False)
        Me.pagePoints.PerformLayout()
        Me.pgFigures.ResumeLayout(False)
        Me.pgFigures.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblName1 As Label
    Friend WithEvents txtName1 As TextBox
    Friend WithEvents txtDescription1 As TextBox
    Friend WithEvents lblDescription1 As Label
    Friend WithEvents btnClose1 As Button
    Friend WithEvents ttMain As ToolTip
    Friend WithEvents lblList1 As Label
    Friend WithEvents cbList1 As ComboBox
    Friend WithEvents btnCopy1 As Button
    Friend WithEvents btnReplace1 As Button
    Friend WithEvents btnRefresh1 As Button
    Friend WithEvents btnTemplate1 As Button
    Friend WithEvents btnHelp1 As Button
    Friend WithEvents tabMain As TabControl
    Friend WithEvents pagePoints As TabPage
    Friend WithEvents pgFigures As TabPage
    Friend WithEvents btnUpdate1 As Button
    Friend WithEvents btnUpdate2 As Button
    Friend WithEvents btnReplace2 As Button
    Friend WithEvents btnHelp2 As Button
    Friend WithEvents btnCopy2 As Button
    Friend WithEvents cbList2 As ComboBox
    Friend WithEvents txtName2 As TextBox
    Friend WithEvents btnClose2 As Button
    Friend WithEvents btnRefresh2 As Button
    Friend WithEvents lblList2 As Label
    Friend WithEvents lblName2 As Label
    Friend WithEvents btnTemplate2 As Button
    Friend WithEvents btnPanorama As Button
    Friend WithEvents cbAll As CheckBox
    Friend WithEvents btnPanoramaClear As Button
    Friend WithEvents pbProgress As ProgressBar
    Friend WithEvents pbProgressS As ProgressBar
    Friend WithEvents btnUpdateGroups As Button
End Class
