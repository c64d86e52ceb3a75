<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlEditInSection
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
        Me.GroupBoxAddToSection = New System.Windows.Forms.GroupBox()
        Me.m_btnNewSurface = New System.Windows.Forms.Button()
        Me.ButtonTabularEditor = New System.Windows.Forms.Button()
        Me.ButtonDestinationSurface = New System.Windows.Forms.Button()
        Me.LabelAddToSection = New System.Windows.Forms.Label()
        Me.ComboBoxDestinationSurface = New System.Windows.Forms.ComboBox()
        Me.LabelDestinationSurface = New System.Windows.Forms.Label()
        Me.ButtonAdd = New System.Windows.Forms.Button()
        Me.GroupBoxApplyEditsInSection = New System.Windows.Forms.GroupBox()
        Me.LabelApplyEditsInSection = New System.Windows.Forms.Label()
        Me.ButtonApply = New System.Windows.Forms.Button()
        Me.GroupBoxAddToSection.SuspendLayout()
        Me.GroupBoxApplyEditsInSection.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxAddToSection
        '
        Me.GroupBoxAddToSection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxAddToSection.Controls.Add(Me.m_btnNewSurface)
        Me.GroupBoxAddToSection.Controls.Add(Me.ButtonTabularEditor)
        Me.GroupBoxAddToSection.Controls.Add(Me.ButtonDestinationSurface)
        Me.GroupBoxAddToSection.Controls.Add(Me.LabelAddToSection)
        Me.GroupBoxAddToSection.Controls.Add(Me.ComboBoxDestinationSurface)
        Me.GroupBoxAddToSection.Controls.Add(Me.LabelDestinationSurface)
        Me.GroupBoxAddToSection.Controls.Add(Me.ButtonAdd)
        Me.GroupBoxAddToSection.Location = New System.Drawing.Point(6, 5)
        Me.GroupBoxAddToSection.Name = "GroupBoxAddToSection"
        Me.GroupBoxAddToSection.Size = New System.Drawing.Size(450, 148)
        Me.GroupBoxAddToSection.TabIndex = 0
        Me.GroupBoxAddToSection.TabStop = False
        Me.GroupBoxAddToSection.Text = "Edit Destination Section Surface"
        '
        'm_btnNewSurface
        '
        Me.m_btnNewSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_btnNewSurface.BackgroundImage = Global.AcSectionSurfaceEditor.My.Resources.Resources.surface_create
        Me.m_btnNewSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.m_btnNewSurface.Location = New System.Drawing.Point(420, 27)
        Me.m_btnNewSurface.Name = "m_btnNewSurface"
        Me.m_btnNewSurface.Size = New System.Drawing.Size(24, 24)
        Me.m_btnNewSurface.TabIndex = 5
        Me.m_btnNewSurface.UseVisualStyleBackColor = True
        '
        'ButtonTabularEditor
        '
        Me.ButtonTabularEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonTabularEditor.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonTabularEditor.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonTabularEditor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonTabularEditor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonTabularEditor.Location = New System.Drawing.Point(164, 114)
        Me.ButtonTabularEditor.Name = "ButtonTabularEditor"
        Me.ButtonTabularEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonTabularEditor.Size = New System.Drawing.Size(220, 24)
        Me.ButtonTabularEditor.TabIndex = 2
        Me.ButtonTabularEditor.Text = "&Tabular Editor..."
        Me.ButtonTabularEditor.UseVisualStyleBackColor = False
        '
        'ButtonDestinationSurface
        '
        Me.ButtonDestinationSurface.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDestinationSurface.BackgroundImage = Global.AcSectionSurfaceEditor.My.Resources.Resources.GenericPickObject
        Me.ButtonDestinationSurface.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ButtonDestinationSurface.Location = New System.Drawing.Point(390, 27)
        Me.ButtonDestinationSurface.Name = "ButtonDestinationSurface"
        Me.ButtonDestinationSurface.Size = New System.Drawing.Size(24, 24)
        Me.ButtonDestinationSurface.TabIndex = 3
        Me.ButtonDestinationSurface.UseVisualStyleBackColor = True
        '
        'LabelAddToSection
        '
        Me.LabelAddToSection.AutoSize = True
        Me.LabelAddToSection.Location = New System.Drawing.Point(6, 57)
        Me.LabelAddToSection.Name = "LabelAddToSection"
        Me.LabelAddToSection.Size = New System.Drawing.Size(301, 13)
        Me.LabelAddToSection.TabIndex = 0
        Me.LabelAddToSection.Text = "Add a selected polyline as a breakline to a destination surface:"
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
        Me.ComboBoxDestinationSurface.Location = New System.Drawing.Point(164, 27)
        Me.ComboBoxDestinationSurface.Name = "ComboBoxDestinationSurface"
        Me.ComboBoxDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboBoxDestinationSurface.Size = New System.Drawing.Size(220, 22)
        Me.ComboBoxDestinationSurface.TabIndex = 2
        '
        'LabelDestinationSurface
        '
        Me.LabelDestinationSurface.AutoSize = True
        Me.LabelDestinationSurface.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDestinationSurface.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDestinationSurface.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDestinationSurface.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDestinationSurface.Location = New System.Drawing.Point(6, 31)
        Me.LabelDestinationSurface.Name = "LabelDestinationSurface"
        Me.LabelDestinationSurface.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDestinationSurface.Size = New System.Drawing.Size(104, 14)
        Me.LabelDestinationSurface.TabIndex = 1
        Me.LabelDestinationSurface.Text = "Destination surface:"
        '
        'ButtonAdd
        '
        Me.ButtonAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAdd.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonAdd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonAdd.Location = New System.Drawing.Point(164, 84)
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonAdd.Size = New System.Drawing.Size(220, 24)
        Me.ButtonAdd.TabIndex = 4
        Me.ButtonAdd.Text = "A&dd Selected Polyline"
        Me.ButtonAdd.UseVisualStyleBackColor = False
        '
        'GroupBoxApplyEditsInSection
        '
        Me.GroupBoxApplyEditsInSection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxApplyEditsInSection.Controls.Add(Me.LabelApplyEditsInSection)
        Me.GroupBoxApplyEditsInSection.Controls.Add(Me.ButtonApply)
        Me.GroupBoxApplyEditsInSection.Location = New System.Drawing.Point(6, 167)
        Me.GroupBoxApplyEditsInSection.Name = "GroupBoxApplyEditsInSection"
        Me.GroupBoxApplyEditsInSection.Size = New System.Drawing.Size(450, 109)
        Me.GroupBoxApplyEditsInSection.TabIndex = 1
        Me.GroupBoxApplyEditsInSection.TabStop = False
        Me.GroupBoxApplyEditsInSection.Text = "Apply Edits"
        '
        'LabelApplyEditsInSection
        '
        Me.LabelApplyEditsInSection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelApplyEditsInSection.Location = New System.Drawing.Point(6, 26)
        Me.LabelApplyEditsInSection.Name = "LabelApplyEditsInSection"
        Me.LabelApplyEditsInSection.Size = New System.Drawing.Size(408, 34)
        Me.LabelApplyEditsInSection.TabIndex = 0
        Me.LabelApplyEditsInSection.Text = "Apply edits made in the model with AutoCAD commands or from the Tabular Editor:"
        '
        'ButtonApply
        '
        Me.ButtonApply.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonApply.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonApply.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonApply.Location = New System.Drawing.Point(164, 71)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonApply.Size = New System.Drawing.Size(220, 24)
        Me.ButtonApply.TabIndex = 1
        Me.ButtonApply.Text = "&Apply Changes"
        Me.ButtonApply.UseVisualStyleBackColor = False
        '
        'ControlEditInSection
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.GroupBoxApplyEditsInSection)
        Me.Controls.Add(Me.GroupBoxAddToSection)
        Me.Name = "ControlEditInSection"
        Me.Size = New System.Drawing.Size(462, 500)
        Me.GroupBoxAddToSection.ResumeLayout(False)
        Me.GroupBoxAddToSection.PerformLayout()
        Me.GroupBoxApplyEditsInSection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxAddToSection As System.Windows.Forms.GroupBox
    Friend WithEvents LabelAddToSection As System.Windows.Forms.Label
    Public WithEvents LabelDestinationSurface As System.Windows.Forms.Label
    Public WithEvents ComboBoxDestinationSurface As System.Windows.Forms.ComboBox
    Public WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents GroupBoxApplyEditsInSection As System.Windows.Forms.GroupBox
    Friend WithEvents LabelApplyEditsInSection As System.Windows.Forms.Label
    Public WithEvents ButtonApply As System.Windows.Forms.Button
    Friend WithEvents ButtonDestinationSurface As System.Windows.Forms.Button
    Public WithEvents ButtonTabularEditor As System.Windows.Forms.Button
    Friend WithEvents m_btnNewSurface As System.Windows.Forms.Button
End Class
