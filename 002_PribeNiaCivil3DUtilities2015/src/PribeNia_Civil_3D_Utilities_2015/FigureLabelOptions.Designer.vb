Namespace PribeNia_Civil_3D_Utilities_2015
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FigureLabelOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FigureLabelOptions))
        Me.cbFigures = New System.Windows.Forms.CheckBox()
        Me.cb3DPoly = New System.Windows.Forms.CheckBox()
        Me.cb2DPoly = New System.Windows.Forms.CheckBox()
        Me.cbName = New System.Windows.Forms.CheckBox()
        Me.cbDescription = New System.Windows.Forms.CheckBox()
        Me.cbDistance = New System.Windows.Forms.CheckBox()
        Me.cbBearing = New System.Windows.Forms.CheckBox()
        Me.cbSlope = New System.Windows.Forms.CheckBox()
        Me.cbRadius = New System.Windows.Forms.CheckBox()
        Me.cbDelta = New System.Windows.Forms.CheckBox()
        Me.cbFlow = New System.Windows.Forms.CheckBox()
        Me.cbAlign = New System.Windows.Forms.CheckBox()
        Me.cbFlip = New System.Windows.Forms.CheckBox()
        Me.txtSize = New System.Windows.Forms.TextBox()
        Me.lbTextSize = New System.Windows.Forms.Label()
        Me.cbElevations = New System.Windows.Forms.CheckBox()
        Me.cbRomanS = New System.Windows.Forms.CheckBox()
        Me.btnDefaults = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnRedraw = New System.Windows.Forms.Button()
        Me.btnColor = New System.Windows.Forms.Button()
        Me.cbLayer = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cbFigures
        '
        Me.cbFigures.AutoSize = True
        Me.cbFigures.Location = New System.Drawing.Point(12, 12)
        Me.cbFigures.Name = "cbFigures"
        Me.cbFigures.Size = New System.Drawing.Size(120, 17)
        Me.cbFigures.TabIndex = 0
        Me.cbFigures.Text = "Label survey figures"
        Me.cbFigures.UseVisualStyleBackColor = True
        '
        'cb3DPoly
        '
        Me.cb3DPoly.AutoSize = True
        Me.cb3DPoly.Location = New System.Drawing.Point(12, 35)
        Me.cb3DPoly.Name = "cb3DPoly"
        Me.cb3DPoly.Size = New System.Drawing.Size(112, 17)
        Me.cb3DPoly.TabIndex = 1
        Me.cb3DPoly.Text = "Label 3D polylines"
        Me.cb3DPoly.UseVisualStyleBackColor = True
        '
        'cb2DPoly
        '
        Me.cb2DPoly.AutoSize = True
        Me.cb2DPoly.Enabled = False
        Me.cb2DPoly.Location = New System.Drawing.Point(12, 58)
        Me.cb2DPoly.Name = "cb2DPoly"
        Me.cb2DPoly.Size = New System.Drawing.Size(112, 17)
        Me.cb2DPoly.TabIndex = 2
        Me.cb2DPoly.Text = "Label 2D polylines"
        Me.cb2DPoly.UseVisualStyleBackColor = True
        '
        'cbName
        '
        Me.cbName.AutoSize = True
        Me.cbName.Location = New System.Drawing.Point(201, 12)
        Me.cbName.Name = "cbName"
        Me.cbName.Size = New System.Drawing.Size(54, 17)
        Me.cbName.TabIndex = 6
        Me.cbName.Text = "Name"
        Me.cbName.UseVisualStyleBackColor = True
        '
        'cbDescription
        '
        Me.cbDescription.AutoSize = True
        Me.cbDescription.Location = New System.Drawing.Point(201, 35)
        Me.cbDescription.Name = "cbDescription"
        Me.cbDescription.Size = New System.Drawing.Size(79, 17)
        Me.cbDescription.TabIndex = 7
        Me.cbDescription.Text = "Description"
        Me.cbDescription.UseVisualStyleBackColor = True
        '
        'cbDistance
        '
        Me.cbDistance.AutoSize = True
        Me.cbDistance.Location = New System.Drawing.Point(201, 58)
        Me.cbDistance.Name = "cbDistance"
        Me.cbDistance.Size = New System.Drawing.Size(68, 17)
        Me.cbDistance.TabIndex = 8
        Me.cbDistance.Text = "Distance"
        Me.cbDistance.UseVisualStyleBackColor = True
        '
        'cbBearing
        '
        Me.cbBearing.AutoSize = True
        Me.cbBearing.Location = New System.Drawing.Point(201, 81)
        Me.cbBearing.Name = "cbBearing"
        Me.cbBearing.Size = New System.Drawing.Size(62, 17)
        Me.cbBearing.TabIndex = 9
        Me.cbBearing.Text = "Bearing"
        Me.cbBearing.UseVisualStyleBackColor = True
        '
        'cbSlope
        '
        Me.cbSlope.AutoSize = True
        Me.cbSlope.Location = New System.Drawing.Point(312, 12)
        Me.cbSlope.Name = "cbSlope"
        Me.cbSlope.Size = New System.Drawing.Size(53, 17)
        Me.cbSlope.TabIndex = 11
        Me.cbSlope.Text = "Slope"
        Me.cbSlope.UseVisualStyleBackColor = True
        '
        'cbRadius
        '
        Me.cbRadius.AutoSize = True
        Me.cbRadius.Location = New System.Drawing.Point(312, 35)
        Me.cbRadius.Name = "cbRadius"
        Me.cbRadius.Size = New System.Drawing.Size(85, 17)
        Me.cbRadius.TabIndex = 12
        Me.cbRadius.Text = "Curve radius"
        Me.cbRadius.UseVisualStyleBackColor = True
        '
        'cbDelta
        '
        Me.cbDelta.AutoSize = True
        Me.cbDelta.Location = New System.Drawing.Point(313, 58)
        Me.cbDelta.Name = "cbDelta"
        Me.cbDelta.Size = New System.Drawing.Size(80, 17)
        Me.cbDelta.TabIndex = 13
        Me.cbDelta.Text = "Curve delta"
        Me.cbDelta.UseVisualStyleBackColor = True
        '
        'cbFlow
        '
        Me.cbFlow.AutoSize = True
        Me.cbFlow.Location = New System.Drawing.Point(313, 81)
        Me.cbFlow.Name = "cbFlow"
        Me.cbFlow.Size = New System.Drawing.Size(91, 17)
        Me.cbFlow.TabIndex = 14
        Me.cbFlow.Text = "Flow direction"
        Me.cbFlow.UseVisualStyleBackColor = True
        '
        'cbAlign
        '
        Me.cbAlign.AutoSize = True
        Me.cbAlign.Location = New System.Drawing.Point(12, 128)
        Me.cbAlign.Name = "cbAlign"
        Me.cbAlign.Size = New System.Drawing.Size(129, 17)
        Me.cbAlign.TabIndex = 4
        Me.cbAlign.Text = "Align labels to bearing"
        Me.cbAlign.UseVisualStyleBackColor = True
        '
        'cbFlip
        '
        Me.cbFlip.AutoSize = True
        Me.cbFlip.Location = New System.Drawing.Point(12, 151)
        Me.cbFlip.Name = "cbFlip"
        Me.cbFlip.Size = New System.Drawing.Size(137, 17)
        Me.cbFlip.TabIndex = 5
        Me.cbFlip.Text = "Flip labels for readability"
        Me.cbFlip.UseVisualStyleBackColor = True
        '
        'txtSize
        '
        Me.txtSize.Location = New System.Drawing.Point(200, 149)
        Me.txtSize.Name = "txtSize"
        Me.txtSize.ShortcutsEnabled = False
        Me.txtSize.Size = New System.Drawing.Size(79, 20)
        Me.txtSize.TabIndex = 16
        '
        'lbTextSize
        '
        Me.lbTextSize.AutoSize = True
        Me.lbTextSize.Location = New System.Drawing.Point(198, 129)
        Me.lbTextSize.Name = "lbTextSize"
        Me.lbTextSize.Size = New System.Drawing.Size(113, 13)
        Me.lbTextSize.TabIndex = 17
        Me.lbTextSize.Text = "Text size (auto-shrink):"
        '
        'cbElevations
        '
        Me.cbElevations.AutoSize = True
        Me.cbElevations.Location = New System.Drawing.Point(313, 104)
        Me.cbElevations.Name = "cbElevations"
        Me.cbElevations.Size = New System.Drawing.Size(75, 17)
        Me.cbElevations.TabIndex = 15
        Me.cbElevations.Text = "Elevations"
        Me.cbElevations.UseVisualStyleBackColor = True
        '
        'cbRomanS
        '
        Me.cbRomanS.AutoSize = True
        Me.cbRomanS.Location = New System.Drawing.Point(12, 105)
        Me.cbRomanS.Name = "cbRomanS"
        Me.cbRomanS.Size = New System.Drawing.Size(129, 17)
        Me.cbRomanS.TabIndex = 3
        Me.cbRomanS.Text = "Use RomanS.shx font"
        Me.cbRomanS.UseVisualStyleBackColor = True
        '
        'btnDefaults
        '
        Me.btnDefaults.Location = New System.Drawing.Point(344, 145)
        Me.btnDefaults.Name = "btnDefaults"
        Me.btnDefaults.Size = New System.Drawing.Size(26, 26)
        Me.btnDefaults.TabIndex = 19
        Me.btnDefaults.Text = "D"
        Me.ToolTip.SetToolTip(Me.btnDefaults, "Defaults")
        Me.btnDefaults.UseVisualStyleBackColor = True
        '
        'btnRedraw
        '
        Me.btnRedraw.Image = CType(resources.GetObject("btnRedraw.Image"), System.Drawing.Image)
        Me.btnRedraw.Location = New System.Drawing.Point(376, 145)
        Me.btnRedraw.Name = "btnRedraw"
        Me.btnRedraw.Size = New System.Drawing.Size(26, 26)
        Me.btnRedraw.TabIndex = 20
        Me.ToolTip.SetToolTip(Me.btnRedraw, "Redraw")
        Me.btnRedraw.UseVisualStyleBackColor = True
        '
        'btnColor
        '
        Me.btnColor.Location = New System.Drawing.Point(312, 145)
        Me.btnColor.Name = "btnColor"
        Me.btnColor.Size = New System.Drawing.Size(26, 26)
        Me.btnColor.TabIndex = 18
        Me.btnColor.Text = "C"
        Me.ToolTip.SetToolTip(Me.btnColor, "Color")
        Me.btnColor.UseVisualStyleBackColor = True
        '
        'cbLayer
        '
        Me.cbLayer.AutoSize = True
        Me.cbLayer.Location = New System.Drawing.Point(201, 104)
        Me.cbLayer.Name = "cbLayer"
        Me.cbLayer.Size = New System.Drawing.Size(52, 17)
        Me.cbLayer.TabIndex = 10
        Me.cbLayer.Text = "Layer"
        Me.cbLayer.UseVisualStyleBackColor = True
        '
        'FigureLabelOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 177)
        Me.Controls.Add(Me.cbLayer)
        Me.Controls.Add(Me.btnColor)
        Me.Controls.Add(Me.btnRedraw)
        Me.Controls.Add(Me.btnDefaults)
        Me.Controls.Add(Me.cbRomanS)
        Me.Controls.Add(Me.cbElevations)
        Me.Controls.Add(Me.lbTextSize)
        Me.Controls.Add(Me.txtSize)
        Me.Controls.Add(Me.cbFlip)
        Me.Controls.Add(Me.cbAlign)
        Me.Controls.Add(Me.cbFlow)
        Me.Controls.Add(Me.cbDelta)
        Me.Controls.Add(Me.cbRadius)
        Me.Controls.Add(Me.cbSlope)
        Me.Controls.Add(Me.cbBearing)
        Me.Controls.Add(Me.cbDistance)
        Me.Controls.Add(Me.cbDescription)
        Me.Controls.Add(Me.cbName)
        Me.Controls.Add(Me.cb2DPoly)
        Me.Controls.Add(Me.cb3DPoly)
        Me.Controls.Add(Me.cbFigures)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FigureLabelOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Figure Label Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbFigures As System.Windows.Forms.CheckBox
    Friend WithEvents cb3DPoly As System.Windows.Forms.CheckBox
    Friend WithEvents cb2DPoly As System.Windows.Forms.CheckBox
    Friend WithEvents cbName As System.Windows.Forms.CheckBox
    Friend WithEvents cbDescription As System.Windows.Forms.CheckBox
    Friend WithEvents cbDistance As System.Windows.Forms.CheckBox
    Friend WithEvents cbBearing As System.Windows.Forms.CheckBox
    Friend WithEvents cbSlope As System.Windows.Forms.CheckBox
    Friend WithEvents cbRadius As System.Windows.Forms.CheckBox
    Friend WithEvents cbDelta As System.Windows.Forms.CheckBox
    Friend WithEvents cbFlow As System.Windows.Forms.CheckBox
    Friend WithEvents cbAlign As System.Windows.Forms.CheckBox
    Friend WithEvents cbFlip As System.Windows.Forms.CheckBox
    Friend WithEvents txtSize As System.Windows.Forms.TextBox
    Friend WithEvents lbTextSize As System.Windows.Forms.Label
    Friend WithEvents cbElevations As System.Windows.Forms.CheckBox
    Friend WithEvents cbRomanS As System.Windows.Forms.CheckBox
    Friend WithEvents btnDefaults As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnRedraw As System.Windows.Forms.Button
    Friend WithEvents btnColor As System.Windows.Forms.Button
    Friend WithEvents cbLayer As System.Windows.Forms.CheckBox
End Class
End Namespace
