<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlEditInSection
  Inherits System.Windows.Forms.UserControl

  'UserControl1 overrides dispose to clean up the component list.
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
    Me.ButtonTabularEditor = New System.Windows.Forms.Button()
    Me.ButtonAdd = New System.Windows.Forms.Button()
    Me.LabelSelected = New System.Windows.Forms.Label()
    Me.ButtonDiscard = New System.Windows.Forms.Button()
    Me.ButtonApply = New System.Windows.Forms.Button()
    Me.GroupBoxAny = New System.Windows.Forms.GroupBox()
    Me.LabelModified = New System.Windows.Forms.Label()
    Me.LabelDeleted = New System.Windows.Forms.Label()
    Me.PictureBoxDummy = New System.Windows.Forms.PictureBox()
    Me.ButtonAny = New System.Windows.Forms.Button()
    Me.GroupBoxAddToSection.SuspendLayout()
    Me.GroupBoxAny.SuspendLayout()
    CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'GroupBoxAddToSection
    '
    Me.GroupBoxAddToSection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupBoxAddToSection.Controls.Add(Me.ButtonTabularEditor)
    Me.GroupBoxAddToSection.Controls.Add(Me.ButtonAdd)
    Me.GroupBoxAddToSection.Controls.Add(Me.LabelSelected)
    Me.GroupBoxAddToSection.Location = New System.Drawing.Point(12, 95)
    Me.GroupBoxAddToSection.Name = "GroupBoxAddToSection"
    Me.GroupBoxAddToSection.Size = New System.Drawing.Size(436, 75)
    Me.GroupBoxAddToSection.TabIndex = 1
    Me.GroupBoxAddToSection.TabStop = False
    Me.GroupBoxAddToSection.Text = "Operations on selected polyline"
    '
    'ButtonTabularEditor
    '
    Me.ButtonTabularEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonTabularEditor.BackColor = System.Drawing.SystemColors.Control
    Me.ButtonTabularEditor.Cursor = System.Windows.Forms.Cursors.Default
    Me.ButtonTabularEditor.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ButtonTabularEditor.Location = New System.Drawing.Point(221, 39)
    Me.ButtonTabularEditor.Name = "ButtonTabularEditor"
    Me.ButtonTabularEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ButtonTabularEditor.Size = New System.Drawing.Size(206, 26)
    Me.ButtonTabularEditor.TabIndex = 2
    Me.ButtonTabularEditor.Text = "Edit with &Tabular Editor..."
    Me.ButtonTabularEditor.UseVisualStyleBackColor = True
    '
    'ButtonAdd
    '
    Me.ButtonAdd.BackColor = System.Drawing.SystemColors.Control
    Me.ButtonAdd.Cursor = System.Windows.Forms.Cursors.Default
    Me.ButtonAdd.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ButtonAdd.Location = New System.Drawing.Point(9, 39)
    Me.ButtonAdd.Name = "ButtonAdd"
    Me.ButtonAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ButtonAdd.Size = New System.Drawing.Size(206, 26)
    Me.ButtonAdd.TabIndex = 1
    Me.ButtonAdd.Text = "Add to &Surface"
    Me.ButtonAdd.UseVisualStyleBackColor = True
    '
    'LabelSelected
    '
    Me.LabelSelected.AutoSize = True
    Me.LabelSelected.Location = New System.Drawing.Point(11, 18)
    Me.LabelSelected.Name = "LabelSelected"
    Me.LabelSelected.Size = New System.Drawing.Size(231, 13)
    Me.LabelSelected.TabIndex = 0
    Me.LabelSelected.Text = "Select a polyline before using these commands."
    '
    'ButtonDiscard
    '
    Me.ButtonDiscard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonDiscard.BackColor = System.Drawing.SystemColors.Control
    Me.ButtonDiscard.Cursor = System.Windows.Forms.Cursors.Default
    Me.ButtonDiscard.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ButtonDiscard.Location = New System.Drawing.Point(300, 48)
    Me.ButtonDiscard.Name = "ButtonDiscard"
    Me.ButtonDiscard.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ButtonDiscard.Size = New System.Drawing.Size(127, 26)
    Me.ButtonDiscard.TabIndex = 3
    Me.ButtonDiscard.Text = "&Discard Changes"
    Me.ButtonDiscard.UseVisualStyleBackColor = True
    '
    'ButtonApply
    '
    Me.ButtonApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ButtonApply.BackColor = System.Drawing.SystemColors.Control
    Me.ButtonApply.Cursor = System.Windows.Forms.Cursors.Default
    Me.ButtonApply.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ButtonApply.Location = New System.Drawing.Point(300, 16)
    Me.ButtonApply.Name = "ButtonApply"
    Me.ButtonApply.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ButtonApply.Size = New System.Drawing.Size(127, 26)
    Me.ButtonApply.TabIndex = 2
    Me.ButtonApply.Text = "&Apply Changes"
    Me.ButtonApply.UseVisualStyleBackColor = True
    '
    'GroupBoxAny
    '
    Me.GroupBoxAny.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupBoxAny.Controls.Add(Me.LabelModified)
    Me.GroupBoxAny.Controls.Add(Me.ButtonDiscard)
    Me.GroupBoxAny.Controls.Add(Me.ButtonAny)
    Me.GroupBoxAny.Controls.Add(Me.LabelDeleted)
    Me.GroupBoxAny.Controls.Add(Me.ButtonApply)
    Me.GroupBoxAny.Location = New System.Drawing.Point(12, 5)
    Me.GroupBoxAny.Name = "GroupBoxAny"
    Me.GroupBoxAny.Size = New System.Drawing.Size(436, 84)
    Me.GroupBoxAny.TabIndex = 0
    Me.GroupBoxAny.TabStop = False
    Me.GroupBoxAny.Text = "Modify any surface"
    '
    'LabelModified
    '
    Me.LabelModified.AutoSize = True
    Me.LabelModified.Location = New System.Drawing.Point(176, 24)
    Me.LabelModified.Name = "LabelModified"
    Me.LabelModified.Size = New System.Drawing.Size(105, 13)
    Me.LabelModified.TabIndex = 1
    Me.LabelModified.Tag = "Polylines modified (0)"
    Me.LabelModified.Text = "Polylines modified (0)"
    '
    'LabelDeleted
    '
    Me.LabelDeleted.AutoSize = True
    Me.LabelDeleted.Location = New System.Drawing.Point(176, 39)
    Me.LabelDeleted.Name = "LabelDeleted"
    Me.LabelDeleted.Size = New System.Drawing.Size(101, 13)
    Me.LabelDeleted.TabIndex = 2
    Me.LabelDeleted.Tag = "Polylines deleted (0)"
    Me.LabelDeleted.Text = "Polylines deleted (0)"
    '
    'PictureBoxDummy
    '
    Me.PictureBoxDummy.Location = New System.Drawing.Point(12, 228)
    Me.PictureBoxDummy.Name = "PictureBoxDummy"
    Me.PictureBoxDummy.Size = New System.Drawing.Size(72, 35)
    Me.PictureBoxDummy.TabIndex = 4
    Me.PictureBoxDummy.TabStop = False
    '
    'ButtonAny
    '
    Me.ButtonAny.BackColor = System.Drawing.SystemColors.Control
    Me.ButtonAny.Cursor = System.Windows.Forms.Cursors.Default
    Me.ButtonAny.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ButtonAny.Image = My.Resources.Resources.generic_information
    Me.ButtonAny.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ButtonAny.Location = New System.Drawing.Point(9, 25)
    Me.ButtonAny.Name = "ButtonAny"
    Me.ButtonAny.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
    Me.ButtonAny.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.ButtonAny.Size = New System.Drawing.Size(154, 26)
    Me.ButtonAny.TabIndex = 0
    Me.ButtonAny.Text = "&Modify any Surface"
    Me.ButtonAny.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.ButtonAny.UseVisualStyleBackColor = True
    '
    'ControlEditInSection
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.Controls.Add(Me.PictureBoxDummy)
    Me.Controls.Add(Me.GroupBoxAny)
    Me.Controls.Add(Me.GroupBoxAddToSection)
    Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Name = "ControlEditInSection"
    Me.Size = New System.Drawing.Size(460, 500)
    Me.GroupBoxAddToSection.ResumeLayout(False)
    Me.GroupBoxAddToSection.PerformLayout
    Me.GroupBoxAny.ResumeLayout(False)
    Me.GroupBoxAny.PerformLayout
    CType(Me.PictureBoxDummy, System.ComponentModel.ISupportInitialize).EndInit
    Me.ResumeLayout(false)

End Sub
  Friend WithEvents GroupBoxAddToSection As System.Windows.Forms.GroupBox
  Public WithEvents ButtonAdd As System.Windows.Forms.Button
  Public WithEvents ButtonApply As System.Windows.Forms.Button
  Public WithEvents ButtonTabularEditor As System.Windows.Forms.Button
  Public WithEvents ButtonDiscard As System.Windows.Forms.Button
  Friend WithEvents GroupBoxAny As System.Windows.Forms.GroupBox
  Friend WithEvents LabelSelected As System.Windows.Forms.Label
  Public WithEvents ButtonAny As System.Windows.Forms.Button
  Friend WithEvents LabelDeleted As System.Windows.Forms.Label
  Friend WithEvents LabelModified As System.Windows.Forms.Label
  Friend WithEvents PictureBoxDummy As System.Windows.Forms.PictureBox

End Class
