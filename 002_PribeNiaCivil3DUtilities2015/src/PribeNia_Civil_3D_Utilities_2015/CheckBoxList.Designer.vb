Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckBoxList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CheckBoxList))
        Me.LabelCheckList = New System.Windows.Forms.Label()
        Me.CheckedListBoxChoice = New System.Windows.Forms.CheckedListBox()
        Me.LabelIntro = New System.Windows.Forms.Label()
        Me.LabelStats = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonClean = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelCheckList
        '
        Me.LabelCheckList.AutoSize = True
        Me.LabelCheckList.Location = New System.Drawing.Point(12, 77)
        Me.LabelCheckList.Name = "LabelCheckList"
        Me.LabelCheckList.Size = New System.Drawing.Size(192, 13)
        Me.LabelCheckList.TabIndex = 0
        Me.LabelCheckList.Text = "Stations to remove (except last station):"
        '
        'CheckedListBoxChoice
        '
        Me.CheckedListBoxChoice.FormattingEnabled = True
        Me.CheckedListBoxChoice.Items.AddRange(New Object() {"No UserDefined data on either side", "One side = UserDefined, one side = Interpolate", "One side = UserDefined, one side = None"})
        Me.CheckedListBoxChoice.Location = New System.Drawing.Point(12, 93)
        Me.CheckedListBoxChoice.Name = "CheckedListBoxChoice"
        Me.CheckedListBoxChoice.Size = New System.Drawing.Size(260, 64)
        Me.CheckedListBoxChoice.TabIndex = 1
        '
        'LabelIntro
        '
        Me.LabelIntro.Location = New System.Drawing.Point(12, 9)
        Me.LabelIntro.Name = "LabelIntro"
        Me.LabelIntro.Size = New System.Drawing.Size(388, 61)
        Me.LabelIntro.TabIndex = 2
        Me.LabelIntro.Text = "RXL files contain station section data." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Each s" & _
    "tation has a left and right side, a side is flagged as either valid data (UserD" & _
    "efined), missing data (None), or interpolated data (Interpolate)."
        '
        'LabelStats
        '
        Me.LabelStats.Font = New System.Drawing.Font("Lucida Sans Typewriter", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelStats.Location = New System.Drawing.Point(12, 171)
        Me.LabelStats.Name = "LabelStats"
        Me.LabelStats.Size = New System.Drawing.Size(410, 88)
        Me.LabelStats.TabIndex = 3
        Me.LabelStats.Tag = ""
        Me.LabelStats.Text = resources.GetString("LabelStats.Text")
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(12, 264)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 24)
        Me.ButtonCancel.TabIndex = 18
        Me.ButtonCancel.Text = "Cancel"
        '
        'ButtonClean
        '
        Me.ButtonClean.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClean.Location = New System.Drawing.Point(322, 264)
        Me.ButtonClean.Name = "ButtonClean"
        Me.ButtonClean.Size = New System.Drawing.Size(100, 24)
        Me.ButtonClean.TabIndex = 19
        Me.ButtonClean.Text = "Clean File"
        '
        'CheckBoxList
        '
        Me.AcceptButton = Me.ButtonClean
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(434, 299)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonClean)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.LabelStats)
        Me.Controls.Add(Me.LabelIntro)
        Me.Controls.Add(Me.CheckedListBoxChoice)
        Me.Controls.Add(Me.LabelCheckList)
        Me.MaximumSize = New System.Drawing.Size(450, 338)
        Me.MinimumSize = New System.Drawing.Size(450, 338)
        Me.Name = "CheckBoxList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BCFixRXL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelCheckList As System.Windows.Forms.Label
    Friend WithEvents CheckedListBoxChoice As System.Windows.Forms.CheckedListBox
    Friend WithEvents LabelIntro As System.Windows.Forms.Label
    Friend WithEvents LabelStats As System.Windows.Forms.Label
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonClean As System.Windows.Forms.Button
End Class
End Namespace
