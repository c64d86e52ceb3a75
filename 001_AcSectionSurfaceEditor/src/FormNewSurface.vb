' Dialog for naming a new TIN surface, choosing a surface style and a section style, then creating
' the surface. The new surface is attached as a sampled surface to the sample line group of the
' current section surface info's alignment. Surfaces, styles and the current section info come
' from the parent form's Editor and are read in the constructor and again on Load. The combo
' selection handlers keep each style name and its style object in step. The OK button checks the
' typed name against existing surfaces, formats it and calls CreateNewSurface, and both style
' combos are owner-drawn with an icon beside each name.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Civil = Autodesk.Civil
Imports Autodesk.AECC.Interop.Land
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class FormNewSurface

#Region "private variables"
    ''' <summary>
    ''' The owning editor form; surfaces, styles and the current section surface info are all read
    ''' through its Editor, so it must be set before LoadStyles runs.
    ''' </summary>
    Friend m_parent As FormEditSectionSurfaces = Nothing
    Private m_allSurfaces As AeccSurfaces
    Private m_surfaceStyles As AeccSurfaceStyles
    Private m_sectionStyles As AeccSectionStyles
    ''' <summary>
    ''' Holds the TIN made by the latest CreateNewSurface call and stays Nothing until one runs;
    ''' NewSurface returns it.
    ''' </summary>
    Private m_newTinSurface As AeccTinSurface = Nothing
    Private m_sSurfacesToAdd As IList(Of String) = New List(Of String)()
    Private m_sSurfaceStyleName As String = String.Empty
    Private m_sSectionStyleName As String = String.Empty
    ''' <summary>
    ''' Captured at load; supplies the alignment, the sample line group and the sample increment
    ''' used during creation.
    ''' </summary>
    Private m_ssi As SectionSurfaceInfo = Nothing
    ''' <summary>
    ''' Name given to the TIN creation data; taken from the text box on OK and replaced by its
    ''' formatted form before creation.
    ''' </summary>
    Private m_sectionBasedSurfaceName As String = String.Empty
    Private m_align As AeccAlignment = Nothing
    Private m_surfaceStyle As AeccSurfaceStyle = Nothing
    Private m_sectionStyle As AeccSectionStyle = Nothing
#End Region

#Region "constructor"
    ''' <summary>
    ''' Styles are loaded here so the style properties have values before the form is shown, and OK
    ''' stays disabled until a name is typed.
    ''' </summary>
    Public Sub New(ByVal parentForm As FormEditSectionSurfaces)
        InitializeComponent()
        m_parent = parentForm
        LoadStyles()
        m_btnOK.Enabled = False
    End Sub
#End Region

#Region "properties"

    Public ReadOnly Property NewSurface() As AeccTinSurface
        Get
            Return Me.m_newTinSurface
        End Get
    End Property

    ''' <summary>
    ''' A collection set here is replaced by the Editor's styles when the Load handler runs, so it
    ''' lasts only until the form loads.
    ''' </summary>
    Public WriteOnly Property SurfaceStyles() As AeccSurfaceStyles
        Set(ByVal value As AeccSurfaceStyles)
            Me.m_surfaceStyles = value
        End Set
    End Property

    Public ReadOnly Property SurfaceStyleName() As String
        Get
            Return Me.m_sSurfaceStyleName
        End Get
    End Property

    Public ReadOnly Property SurfaceStyle() As AeccSurfaceStyle
        Get
            Return Me.m_surfaceStyle
        End Get
    End Property

    Public ReadOnly Property SectionStyle() As AeccSectionStyle
        Get
            Return Me.m_sectionStyle
        End Get
    End Property

    Public WriteOnly Property SectionStyles() As AeccSectionStyles
        Set(ByVal value As AeccSectionStyles)
            Me.m_sectionStyles = value
        End Set
    End Property

    Public ReadOnly Property SectionStyleName() As String
        Get
            Return Me.m_sSectionStyleName
        End Get
    End Property

#End Region

#Region "load form, control loads"
    ''' <summary>
    ''' Repeats the reads done by LoadStyles so the combos reflect the Editor's state at the moment
    ''' the form is shown.
    ''' </summary>
    Private Sub FormNewSurface_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        m_ssi = Me.m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo
        m_allSurfaces = Me.m_parent.Editor.Surfaces
        m_align = m_ssi.Alignment
        m_surfaceStyles = Me.m_parent.Editor.SurfaceStyles
        m_sectionStyles = Me.m_parent.Editor.SectionStyles

        ' The style collections must be assigned before these calls, because selecting index 0
        ' raises SelectedIndexChanged, whose handler looks the selected name up in those
        ' collections.
        LoadSurfaceStyles()
        LoadSectionStyles()

        ' Reading the selection back relies on each style collection holding at least one style,
        ' so that index 0 was selected.
        m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString()
        m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
        m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString()
        m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)
    End Sub

    ''' <summary>
    ''' Lists surface style names in collection order, so index 0 is the collection's first style.
    ''' </summary>
    Private Sub LoadSurfaceStyles()
        m_cbSurfaceStyles.Items.Clear()
        For Each surfaceStyle As AeccSurfaceStyle In m_surfaceStyles
            m_cbSurfaceStyles.Items.Add(surfaceStyle.Name)
        Next

        ' select the first item, which is the current total surface style
        If m_cbSurfaceStyles.Items.Count > 0 Then
            m_cbSurfaceStyles.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadSectionStyles()
        m_cbSectionStyles.Items.Clear()
        For Each sectionStyle As AeccSectionStyle In m_sectionStyles
            m_cbSectionStyles.Items.Add(sectionStyle.Name)
        Next

        ' select the first item, which is the current total section style
        If m_cbSectionStyles.Items.Count > 0 Then
            m_cbSectionStyles.SelectedIndex = 0
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The shared loading path run by the constructor; the Load handler performs the same steps in
    ''' the same order.
    ''' </summary>
    Public Sub LoadStyles()
        m_ssi = Me.m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo
        m_allSurfaces = Me.m_parent.Editor.Surfaces
        m_align = m_ssi.Alignment
        m_surfaceStyles = Me.m_parent.Editor.SurfaceStyles
        m_sectionStyles = Me.m_parent.Editor.SectionStyles

        LoadSurfaceStyles()
        LoadSectionStyles()

        m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString()
        m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
        m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString()
        m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)
    End Sub

    ''' <summary>
    ''' Creates a TIN on the drawing's configured TIN surface layer with the current name and
    ''' surface style, then adds it to the alignment's sample line group with the chosen section
    ''' style and turns sampling on for it; the OK handler calls this after formatting the name.
    ''' </summary>
    Public Sub CreateNewSurface()
        m_sSurfaceStyleName = Me.SurfaceStyleName
        m_sSectionStyleName = Me.SectionStyleName

        ' Fill in surface creation data
        Dim tinCreationData As New AeccTinCreationData()
        Dim sampledSurface As AeccSampledSurface = Nothing
        Dim sampleLineGroup As AeccSampleLineGroup
        Dim startSampleLine As String = Nothing
        Dim endSampleLine As String = Nothing
        With tinCreationData
            .BaseLayer = Me.m_parent.Editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
            .Layer = Me.m_parent.Editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
            .Description = String.Empty
            .Name = Me.m_sectionBasedSurfaceName
            .Style = Me.m_sSurfaceStyleName
            ' Create the TIN surface
            Me.m_newTinSurface = m_allSurfaces.AddTinSurface(tinCreationData)
        End With

        ' Get the name of the Sample Line Group
        Dim increment As Double = Me.m_ssi.SampleIncrement()
        sampleLineGroup = m_align.SampleLineGroups.Item(Me.m_ssi.SampleLineGroup.Name)
        sampledSurface = sampleLineGroup.SampledSurfaces.Add(Me.m_newTinSurface, Me.SectionStyle)
        sampledSurface.Sample = True
    End Sub

    ''' <summary>
    ''' Unlike the parameterless overload, this one also caps the triangle length and puts the new
    ''' surface into the given combo box; the OK handler uses the other overload.
    ''' </summary>
    Public Sub CreateNewSurface(ByVal comboBoxSurface As System.Windows.Forms.ComboBox)
        m_sSurfaceStyleName = Me.SurfaceStyleName
        m_sSectionStyleName = Me.SectionStyleName

        ' Fill in surface creation data
        Dim tinCreationData As New AeccTinCreationData()
        Dim sampledSurface As AeccSampledSurface = Nothing
        Dim sampleLineGroup As AeccSampleLineGroup
        Dim startSampleLine As String = Nothing
        Dim endSampleLine As String = Nothing
        With tinCreationData
            .BaseLayer = Me.m_parent.Editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
            .Layer = Me.m_parent.Editor.CivilDocument.Settings.DrawingSettings.ObjectLayerSettings.TinSurfaceLayer.Layer
            .Description = String.Empty
            .Name = Me.m_sectionBasedSurfaceName
            .Style = Me.m_sSurfaceStyleName
            ' Create the TIN surface
            Me.m_newTinSurface = m_allSurfaces.AddTinSurface(tinCreationData)
        End With

        ' Get the name of the Sample Line Group
        Dim increment As Double = Me.m_ssi.SampleIncrement()
        ' A sample increment of 10 gives a cap of 15, about one and a half sample spacings; with
        ' an increment of zero this code sets no cap.
        If Not increment = 0.0 Then
            Dim maxTriangleLength As Double = increment * 1.5
            Me.m_newTinSurface.DefinitionProperties.UseMaximumTriangleLength = True
            Me.m_newTinSurface.DefinitionProperties.MaximumTriangleLength = maxTriangleLength
        End If
        sampleLineGroup = m_align.SampleLineGroups.Item(Me.m_ssi.SampleLineGroup.Name)
        sampledSurface = sampleLineGroup.SampledSurfaces.Add(Me.m_newTinSurface, Me.SectionStyle)
        sampledSurface.Sample = True
        comboBoxSurface.Items.Add(m_newTinSurface.Name)
        comboBoxSurface.SelectedItem = m_newTinSurface.Name
        ' The second array holds the first and last section indices of the current sample line,
        ' for example {0, 4} when it has 5 sections.
        m_parent.LoadSurfaceComboBoxes(New ComboBox() {comboBoxSurface}, New Integer() {0, m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLine.Sections.Count - 1})
        ' Selecting the name again after the parent's reload keeps the new surface chosen,
        ' whatever that reload left selected.
        comboBoxSurface.SelectedItem = m_newTinSurface.Name


    End Sub

#Region "Surface / Section style combos: styling items"

    ' Draw combobox item for surface style customization with surface style icon shown
    Private Sub m_cbSurfaceStyles_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles m_cbSurfaceStyles.DrawItem
        ' An index of -1 means no item is being drawn, so nothing is painted.
        If e.Index <> -1 Then
            ' Selected items use the system highlight colours and other items the window colours;
            ' the background is filled before the text and icon are drawn over it.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' The text starts at 17, clear of the icon column at the left.
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                e.Graphics.DrawString(m_cbSurfaceStyles.Items(e.Index).ToString(), m_cbSurfaceStyles.Font, SystemBrushes.HighlightText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(m_cbSurfaceStyles.Items(e.Index).ToString(), m_cbSurfaceStyles.Font, SystemBrushes.WindowText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If

            ' Image 0 marks surface styles and is drawn one pixel in from the left, inside the
            ' 17-pixel gap left for it.
            e.Graphics.DrawImage(ImageListIcons.Images(0), e.Bounds.Left + 1, e.Bounds.Top)
            e.DrawFocusRectangle()
        End If
    End Sub

    ' Draw combobox item for section style customization with section style icon shown
    Private Sub m_cbSectionStyles_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles m_cbSectionStyles.DrawItem
        If e.Index <> -1 Then
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                e.Graphics.DrawString(m_cbSectionStyles.Items(e.Index).ToString(), m_cbSectionStyles.Font, SystemBrushes.HighlightText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(m_cbSectionStyles.Items(e.Index).ToString(), m_cbSectionStyles.Font, SystemBrushes.WindowText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If

            ' Image 1 marks section styles; otherwise drawing matches the surface style combo.
            e.Graphics.DrawImage(ImageListIcons.Images(1), e.Bounds.Left + 1, e.Bounds.Top)
            e.DrawFocusRectangle()
        End If
    End Sub

    ''' <summary>
    ''' WinForms raises MeasureItem only in OwnerDrawVariable mode; only the surface style combo
    ''' handles it here, giving each item 22 pixels.
    ''' </summary>
    Private Sub m_cbSurfaceStyles_MeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs) Handles m_cbSurfaceStyles.MeasureItem
        e.ItemHeight = 22
    End Sub

#End Region


    Private Sub m_txtSurfaceName_TextChanged(sender As Object, e As EventArgs) Handles m_txtSurfaceName.TextChanged
        ' Any non-empty text, spaces included, enables OK; clearing the box after creation
        ' disables it again.
        If m_txtSurfaceName.Text = "" Then
            m_btnOK.Enabled = False
        Else
            m_btnOK.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Also runs when LoadSurfaceStyles selects index 0, so the name and style fields follow every
    ''' selection change.
    ''' </summary>
    Private Sub m_cbSurfaceStyles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbSurfaceStyles.SelectedIndexChanged
        m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString()
        m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)
    End Sub

    Private Sub m_cbSectionStyles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbSectionStyles.SelectedIndexChanged
        m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString()

        m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
    End Sub

    ''' <summary>
    ''' Checks the typed name against existing surfaces and, when no match stops it, formats the
    ''' name and creates the surface.
    ''' </summary>
    Private Sub m_btnOK_Click(sender As Object, e As EventArgs) Handles m_btnOK.Click
        ' True lets creation go ahead; only a matching name sets it False, and with no surfaces
        ' the loop is skipped so it stays True.
        Dim duplicateSurfaceExists As Boolean = True

        Me.m_sectionBasedSurfaceName = Me.m_txtSurfaceName.Text

        For Each oSurface As AeccSurface In m_allSurfaces
            Dim formattedSurfaceName As String = Nothing
            ' The comparison below uses the formatted form and the name as typed. The message shows
            ' the formatted form.
            formattedSurfaceName = UtilitySectionSurface.FormatSectionBasedSurfaceName(Me.m_sectionBasedSurfaceName)
            ' Comparing both forms catches an existing surface whether it was named with or
            ' without the formatting applied.
            If oSurface.Name = formattedSurfaceName OrElse oSurface.Name = Me.m_sectionBasedSurfaceName Then
                Dim sMessage As String = Nothing
                Dim sCaption As String = Nothing

                sMessage = "A surface with the following name already exists:" & vbCr & _
                    vbCr & """" & formattedSurfaceName & """" & vbCr & _
                    vbCr & "Please enter a different name."
                sCaption = "New Surface"

                System.Windows.Forms.MessageBox.Show(sMessage, sCaption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                ' Resetting the result keeps the dialog from closing with an OK result, so the
                ' user can enter another name.
                Me.DialogResult = Windows.Forms.DialogResult.None
                duplicateSurfaceExists = False
                Exit For
            Else
                duplicateSurfaceExists = True
                ' Close is called for each non-matching surface the loop visits before a match or
                ' the end.
                Me.Close()
            End If
        Next

        If duplicateSurfaceExists = True Then
            ' A name that already contains "-Section Based" skips creation, so nothing is added
            ' for it.
            If Not Me.m_sectionBasedSurfaceName.Contains("-Section Based") Then

                Me.m_sectionBasedSurfaceName = UtilitySectionSurface.FormatSectionBasedSurfaceName(Me.m_sectionBasedSurfaceName)

                ' Re-reading both combos makes CreateNewSurface use exactly what is shown at click
                ' time.
                m_sSectionStyleName = m_cbSectionStyles.SelectedItem.ToString()
                m_sectionStyle = m_sectionStyles(m_sSectionStyleName)
                m_sSurfaceStyleName = m_cbSurfaceStyles.SelectedItem.ToString()
                m_surfaceStyle = m_surfaceStyles(m_sSurfaceStyleName)

                CreateNewSurface()

                ' Clearing the box disables OK through the TextChanged handler.
                m_txtSurfaceName.Text = ""

            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes without creating anything; NewSurface keeps whatever an earlier creation set.
    ''' </summary>
    Private Sub m_btnCancel_Click(sender As Object, e As EventArgs) Handles m_btnCancel.Click
        Me.Close()
    End Sub
End Class
