' Lets the user build a surface name from a prefix, a base name and a suffix, checks it against
' the drawing's surfaces and the section manager's polyline dictionary, and on OK creates a TIN
' surface and attaches it as a sampled surface to the current sample line group. LoadStyles must
' run before CreateNewSurface, because it sets m_ssi, m_align and both style collections. Every
' name edit goes through NameChanged, which sets the status labels and the OK button. After the
' dialog closes, callers read NewSurface, NewSurfaceName and the style properties; Cancel leaves
' NewSurfaceName empty.
Imports Autodesk.AECC.Interop.Land
Public Class FormNewSurface
    ''' <summary>
    ''' NameChanged shows one of these four texts in the second status label, chosen by m_NewOnly
    ''' and by whether the composed name already exists or is already used.
    ''' </summary>
    Const sMsgNew = "New surface name: please select surface/section styles"
    Const sMsgUnused = "Existing name: polyline can be added to this surface"
    Const sMsgUsed1 = "Existing name: surface name is already in use"
    Const sMsgUsed2 = "Existing name: surface breakline exists at this station"
    ''' <summary>
    ''' Supplies the Editor (surfaces, styles, section manager) and NewSurfaceForm. It must be set
    ''' before LoadStyles runs, because LoadStyles dereferences it.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    Private m_allSurfaces As AeccSurfaces
    Private m_surfaceStyles As AeccSurfaceStyles
    Private m_sectionStyles As AeccSectionStyles
    ''' <summary>
    ''' Holds upper-cased surface names, so the membership tests in NameChanged and m_btnOK_Click
    ''' ignore case. Load rebuilds it each time.
    ''' </summary>
    Private m_ExistingSurfaces As List(Of String)
    ''' <summary>
    ''' When True, only a new, unused name can be confirmed. When False, an existing surface may
    ''' also be chosen.
    ''' </summary>
    Private m_NewOnly As Boolean = True
    Private m_newTinSurface As AeccTinSurface = Nothing
    Private m_sSurfacesToAdd As IList(Of String) = New List(Of String)
    Private m_sSurfaceStyleName As String = String.Empty
    Private m_sSectionStyleName As String = String.Empty
    Private m_ssi As SectionSurfaceInfo = Nothing
    Private m_sectionBasedSurfaceName As String = String.Empty
    Private m_align As AeccAlignment = Nothing
    ''' <summary>
    ''' Second half of the polyline dictionary key, built as name &amp; "|" &amp; m_sSSI.
    ''' </summary>
    Private m_sSSI As String
    Private m_surfaceStyle As AeccSurfaceStyle = Nothing
    Private m_sectionStyle As AeccSectionStyle = Nothing
    ''' <summary>
    ''' The status strip hosts a top-down panel holding two labels: the composed name and the status
    ''' message.
    ''' </summary>
    Private m_ssHost As ToolStripControlHost = Nothing
    Private m_ssPanel As FlowLayoutPanel = Nothing
    Private m_ssLabel1 As Label = Nothing
    Private m_ssLabel2 As Label = Nothing

    ''' <summary>
    ''' LoadStyles runs here, before Load, so the style properties are valid even if the form is
    ''' never shown. OK stays disabled until NameChanged enables it.
    ''' </summary>
    Public Sub New(ByVal parentForm As FormEditSectionSurfaces)
        InitializeComponent()
        m_parent = parentForm
        LoadStyles()
        m_btnOK.Enabled = False
    End Sub
    Public ReadOnly Property NewSurface As AeccTinSurface
        Get
            Return m_newTinSurface
        End Get
    End Property
    ''' <summary>
    ''' LoadStyles reassigns this field from the editor, so a value set here is replaced the next
    ''' time LoadStyles runs.
    ''' </summary>
    Public WriteOnly Property SurfaceStyles As AeccSurfaceStyles
        Set(value As AeccSurfaceStyles)
            m_surfaceStyles = value
        End Set
    End Property
    Public ReadOnly Property SurfaceStyleName As String
        Get
            Return m_sSurfaceStyleName
        End Get
    End Property
    Public ReadOnly Property SurfaceStyle As AeccSurfaceStyle
        Get
            Return m_surfaceStyle
        End Get
    End Property
    Public ReadOnly Property SectionStyle As AeccSectionStyle
        Get
            Return m_sectionStyle
        End Get
    End Property
    Public WriteOnly Property SectionStyles As AeccSectionStyles
        Set(value As AeccSectionStyles)
            m_sectionStyles = value
        End Set
    End Property
    Public WriteOnly Property NewOnly As Boolean
        Set(value As Boolean)
            m_NewOnly = value
        End Set
    End Property
    Public ReadOnly Property SectionStyleName As String
        Get
            Return m_sSectionStyleName
        End Get
    End Property
    Public ReadOnly Property NewSurfaceName As String
        Get
            Return m_sectionBasedSurfaceName
        End Get
    End Property
    Private Sub FormNewSurface_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The Nothing checks let a reshown instance reuse its panel and host instead of adding a
        ' second host to the status strip.
        If m_ssPanel Is Nothing Then
            m_ssPanel = New FlowLayoutPanel()
            m_ssPanel.FlowDirection = FlowDirection.TopDown
            m_ssPanel.WrapContents = False
            m_ssPanel.AutoSize = True
            m_ssPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink
        End If
        If m_ssHost Is Nothing Then
            m_ssHost = New ToolStripControlHost(m_ssPanel)
            ssSurface.Items.Add(m_ssHost)
        End If
        ' Two identical guards make sure two labels exist. On the first load the count goes 0 to 1
        ' to 2; on later loads both lines do nothing.
        If m_ssPanel.Controls.Count < 2 Then m_ssPanel.Controls.Add(New Label())
        If m_ssPanel.Controls.Count < 2 Then m_ssPanel.Controls.Add(New Label())

        ' Controls(0) is typed as Control and is converted to Label implicitly.
        m_ssLabel1 = m_ssPanel.Controls(0)
        m_ssLabel2 = m_ssPanel.Controls(1)
        m_ssLabel1.AutoSize = True
        m_ssLabel2.AutoSize = True
        m_ssLabel1.ForeColor = Color.DarkBlue
        m_ssLabel2.ForeColor = Color.DarkGreen


        m_sSSI = m_parent.Editor.SectionManager.CurrentSSI
        m_ExistingSurfaces = New List(Of String)
        m_cbSurfaceNames.Items.Clear()
        Dim sSSName As String
        ' m_ExistingSurfaces keeps the full name, for example "GROUND-SECTION BASED". The combo
        ' gets the name with "-Section Based" removed, here "Ground", and a name already listed is
        ' skipped.
        For Each oSS As AeccSurface In m_parent.Editor.Surfaces
            m_ExistingSurfaces.Add(oSS.Name.ToUpper)
            sSSName = oSS.Name.Replace("-Section Based", "")
            ' Entries go into the combo of the form held by m_parent.NewSurfaceForm.
            If m_parent.NewSurfaceForm.m_cbSurfaceNames.Items.Contains(sSSName).Equals(False) Then
                m_parent.NewSurfaceForm.m_cbSurfaceNames.Items.Add(sSSName)
            End If
        Next
        ' Setting Text raises TextChanged and so calls NameChanged, which needs m_ExistingSurfaces
        ' and m_sSSI. Both are filled above.
        m_cbSurfaceNames.Text = "New Surface"
        LoadStyles()
        ' Moves initial focus to a dummy control, so no input box starts focused.
        ActiveControl = PictureBoxDummy
    End Sub
    Private Sub LoadSurfaceStyles()
        Dim sSurfaceStyleName As String
        m_cbSurfaceStyles.Items.Clear()
        For Each oSurfaceStyle As AeccSurfaceStyle In m_surfaceStyles
            sSurfaceStyleName = oSurfaceStyle.Name
            m_cbSurfaceStyles.Items.Add(sSurfaceStyleName)
        Next
        ' Selecting index 0 raises SelectedIndexChanged, which sets m_surfaceStyle. With an empty
        ' collection nothing is selected.
        If m_cbSurfaceStyles.Items.Count > 0 Then m_cbSurfaceStyles.SelectedIndex = 0
    End Sub
    Private Sub LoadSectionStyles()
        Dim sSectionStyleName As String
        m_cbSectionStyles.Items.Clear()
        For Each oSectionStyle As AeccSectionStyle In m_sectionStyles
            sSectionStyleName = oSectionStyle.Name
            m_cbSectionStyles.Items.Add(sSectionStyleName)
        Next
        If m_cbSectionStyles.Items.Count > 0 Then m_cbSectionStyles.SelectedIndex = 0
    End Sub
    Public Sub LoadStyles()
        m_ssi = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo
        m_allSurfaces = m_parent.Editor.Surfaces
        m_align = m_ssi.Alignment
        m_surfaceStyles = m_parent.Editor.SurfaceStyles
        m_sectionStyles = m_parent.Editor.SectionStyles
        LoadSurfaceStyles()
        LoadSectionStyles()
        m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString
        m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
        m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString
        m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)
    End Sub

    ''' <summary>
    ''' Uses m_sectionBasedSurfaceName as the surface name, which m_btnOK_Click sets before calling
    ''' this. Called on its own, it uses whatever name was last stored.
    ''' </summary>
    Public Sub CreateNewSurface()
        m_sSurfaceStyleName = SurfaceStyleName
        m_sSectionStyleName = SectionStyleName
        ' create section-based surface data
        Dim oTinCreationData As AeccTinCreationData = New AeccTinCreationDataClass()
        Dim oSampledSurface As AeccSampledSurface = Nothing
        Dim sTemp As String = Nothing
        Dim dSampleInc As Double
        Dim sLineGroupName As String = Nothing
        Dim oSLG As AeccSampleLineGroup
        sTemp = Nothing
        sLineGroupName = Nothing

        ' define section-based surface creation data
        oTinCreationData.BaseLayer = m_parent.Editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
        oTinCreationData.Layer = m_parent.Editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
        oTinCreationData.Description = String.Empty
        oTinCreationData.Name = m_sectionBasedSurfaceName
        oTinCreationData.Style = m_sSurfaceStyleName

        'create TIN surface data object
        m_newTinSurface = m_allSurfaces.AddTinSurface(oTinCreationData)
        dSampleInc = m_ssi.SampleIncrement
        ' Looks up the sample line group by name through the alignment's own collection.
        oSLG = m_align.SampleLineGroups.Item(m_ssi.SampleLineGroup.Name)

        ' create section-based surface object
        oSampledSurface = oSLG.SampledSurfaces.Add(m_newTinSurface, Me.SectionStyle)
        oSampledSurface.Sample = True
    End Sub
    Private Sub NameChanged()
        ' An empty base name disables OK and leaves the labels unchanged, even if a prefix or
        ' suffix is typed.
        If m_cbSurfaceNames.Text = "" Then
            m_btnOK.Enabled = False
            Exit Sub
        End If
        ' For example, "EX-" & "Ground" & "-S" gives "EX-Ground-S". bNew is True when its
        ' upper-case form is not an existing surface.
        m_ssLabel1.Text = txtPrefix.Text & m_cbSurfaceNames.Text & txtSuffix.Text
        Dim bNew = m_ExistingSurfaces.Contains(m_ssLabel1.Text.ToUpper).Equals(False)
        ' Styles can only be picked for a new name, because an existing surface already has its
        ' styles.
        m_cbSectionStyles.Enabled = bNew
        m_cbSurfaceStyles.Enabled = bNew
        m_lblSectionStyle.Enabled = bNew
        m_lblSurfaceStyle.Enabled = bNew
        Dim bUsed = m_parent.Editor.SectionManager.GetPolyLineDictionary.ContainsKey(m_ssLabel1.Text & "|" & m_sSSI)
        If m_NewOnly Then
            m_ssLabel2.Text = If(bNew.Equals(False) Or bUsed, sMsgUsed1, sMsgNew)
            m_btnOK.Enabled = bNew And bUsed.Equals(False)
            m_btnOK.Text = "Create"
        Else
            ' With NewOnly off there are three cases: new and unused shows "Create"; used shows
            ' sMsgUsed2; existing and unused shows sMsgUnused.
            If bNew And bUsed.Equals(False) Then
                m_ssLabel2.Text = sMsgNew
                m_btnOK.Text = "Create"
            ElseIf bUsed Then
                m_ssLabel2.Text = sMsgUsed2
                m_btnOK.Text = "OK"
            ElseIf bNew.Equals(False) And bUsed.Equals(False) Then
                m_ssLabel2.Text = sMsgUnused
                m_btnOK.Text = "OK"
            End If
            ' Traced cases: new and used gives True; existing and used gives False, the only
            ' disabled case; existing and unused gives True.
            m_btnOK.Enabled = bNew Or bUsed.Equals(False)
        End If
        ' Refreshes the strip so the hosted labels redraw with their new text.
        ssSurface.Refresh()
    End Sub
    Private Sub txtPrefix_TextChanged(sender As Object, e As EventArgs) Handles txtPrefix.TextChanged
        NameChanged()
    End Sub
    Private Sub txtSuffix_TextChanged(sender As Object, e As EventArgs) Handles txtSuffix.TextChanged
        NameChanged()
    End Sub

    Private Sub m_cbSurfaceNames_TextChanged(sender As Object, e As EventArgs) Handles m_cbSurfaceNames.TextChanged
        NameChanged()
    End Sub
    ''' <summary>
    ''' Owner-drawn list row: background and text by selection state, then icon 0 at the left edge.
    ''' e.Index is -1 when there is no item to draw.
    ''' </summary>
    Private Sub m_cbSurfaceStyles_DrawItem(sender As Object, e As DrawItemEventArgs) Handles m_cbSurfaceStyles.DrawItem
        If e.Index <> -1 Then
            If ((e.State And DrawItemState.Selected) = DrawItemState.Selected) Then
                ' The text starts at 17 px so the icon drawn at Left + 1 stays clear.
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                e.Graphics.DrawString(m_cbSurfaceStyles.Items(e.Index).ToString, m_cbSurfaceStyles.Font,
                                      SystemBrushes.HighlightText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y,
                                                                                 e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(m_cbSurfaceStyles.Items(e.Index).ToString, m_cbSurfaceStyles.Font,
                                      SystemBrushes.WindowText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y,
                                                                                 e.Bounds.Width, e.Bounds.Height))
            End If
            e.Graphics.DrawImage(ImageListIcons.Images(0), e.Bounds.Left + 1, e.Bounds.Top)
            e.DrawFocusRectangle()
        End If
    End Sub
    ''' <summary>
    ''' Same drawing as the surface style combo, but with icon 1.
    ''' </summary>
    Private Sub m_cbSectionStyles_DrawItem(sender As Object, e As DrawItemEventArgs) Handles m_cbSectionStyles.DrawItem
        If e.Index <> -1 Then
            If ((e.State And DrawItemState.Selected) = DrawItemState.Selected) Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                e.Graphics.DrawString(m_cbSectionStyles.Items(e.Index).ToString, m_cbSectionStyles.Font,
                                      SystemBrushes.HighlightText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y,
                                                                                 e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(m_cbSectionStyles.Items(e.Index).ToString, m_cbSectionStyles.Font,
                                      SystemBrushes.WindowText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y,
                                                                                 e.Bounds.Width, e.Bounds.Height))
            End If
            e.Graphics.DrawImage(ImageListIcons.Images(1), e.Bounds.Left + 1, e.Bounds.Top)
            e.DrawFocusRectangle()
        End If
    End Sub
    Private Sub m_cbSurfaceStyles_MeasureItem(sender As Object, e As MeasureItemEventArgs) Handles m_cbSurfaceStyles.MeasureItem
        ' Fixed 22 px row height, which leaves room for the icon drawn beside each entry.
        e.ItemHeight = 22
    End Sub
    Private Sub m_cbSurfaceStyles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbSurfaceStyles.SelectedIndexChanged
        ' Also fires when LoadSurfaceStyles sets SelectedIndex. The style is fetched from the
        ' collection by name.
        m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString
        m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)
    End Sub
    Private Sub m_cbSectionStyles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbSectionStyles.SelectedIndexChanged
        m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString
        m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
    End Sub
    Private Sub m_btnOK_Click(sender As Object, e As EventArgs) Handles m_btnOK.Click
        Dim bSurfaceExists As Boolean = False
        ' The name is composed again here, in the same way as NameChanged, so the value used
        ' matches what the label showed.
        m_sectionBasedSurfaceName = txtPrefix.Text & m_cbSurfaceNames.Text & txtSuffix.Text

        ' For an existing name the form closes without creating anything. NewSurfaceName then
        ' returns that existing name, and this path does not set NewSurface.
        If m_ExistingSurfaces.Contains(m_sectionBasedSurfaceName.ToUpper) Then
            m_cbSurfaceNames.Text = ""
            m_cbSurfaceNames.Items.Clear()
            Close()
            Exit Sub
        End If
        ' Both styles are read from the combos again just before CreateNewSurface, so it uses the
        ' selection showing at the moment of the click.
        m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString
        m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
        m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString
        m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)
        CreateNewSurface()

        Close()
    End Sub

    Private Sub m_btnCancel_Click(sender As Object, e As EventArgs) Handles m_btnCancel.Click
        ' An empty NewSurfaceName tells the caller that the dialog was cancelled.
        m_sectionBasedSurfaceName = ""
        Close()
    End Sub

End Class
