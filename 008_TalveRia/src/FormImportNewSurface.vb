' A dialog that lets the user pick a surface style and a section style by name. The caller must
' assign SurfaceStyles and SectionStyles before the form loads, because the Load handler
' enumerates both collections to fill the two combo boxes. After the dialog closes, SurfaceStyle
' and SectionStyle return the chosen names as strings, not style objects. Both lists are
' owner-drawn with an icon beside each name.
Imports Autodesk.AECC.Interop.Land
Public Class FormImportNewSurface

    ''' <summary>
    ''' Kept only so LoadSurfaceStyles can read it; if it is still Nothing when the form loads, the
    ''' For Each there throws.
    ''' </summary>
    Private m_surfaceStyles As AeccSurfaceStyles
    Public WriteOnly Property SurfaceStyles() As AeccSurfaceStyles
        Set(ByVal value As AeccSurfaceStyles)
            m_surfaceStyles = value
        End Set
    End Property
    ''' <summary>
    ''' Gives Nothing when no item is selected, which happens when the style collection was empty.
    ''' </summary>
    Public ReadOnly Property SurfaceStyle() As String
        Get
            Return DirectCast(ComboBoxSurfaceStyles.SelectedItem, String)
        End Get
    End Property

    Private m_sectionStyles As AeccSectionStyles
    Public WriteOnly Property SectionStyles() As AeccSectionStyles
        Set(ByVal value As AeccSectionStyles)
            m_sectionStyles = value
        End Set
    End Property
    Public ReadOnly Property SectionStyle() As String
        Get
            Return DirectCast(ComboBoxSectionStyles.SelectedItem, String)
        End Get
    End Property

    ''' <summary>
    ''' The two lists are filled independently, so the order of these calls does not matter.
    ''' </summary>
    Private Sub FormImportNewSurface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadSurfaceStyles()
        LoadSectionStyles()
    End Sub

    Private Sub LoadSurfaceStyles()
        For Each SurfaceStyle As AeccSurfaceStyle In m_surfaceStyles
            ComboBoxSurfaceStyles.Items.Add(SurfaceStyle.Name)
        Next

        ' Preselecting the first name means SurfaceStyle has a value even if the user never
        ' touches the list.
        If ComboBoxSurfaceStyles.Items.Count > 0 Then
            ComboBoxSurfaceStyles.SelectedIndex = 0
        End If
    End Sub
    Private Sub LoadSectionStyles()
        For Each SectionStyle As AeccSectionStyle In m_sectionStyles
            ComboBoxSectionStyles.Items.Add(SectionStyle.Name)
        Next

        If ComboBoxSectionStyles.Items.Count > 0 Then
            ComboBoxSectionStyles.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Handles the surface list despite its name; it mirrors the section handler except for the
    ''' icon index.
    ''' </summary>
    Private Sub ComboBoxAlignmentStyles_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ComboBoxSurfaceStyles.DrawItem
        If e.Index <> -1 Then ' if this isn't the selection line
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' The item is selected so draw with the system colors for selected text
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                ' The text starts 17 pixels in to leave room for the icon drawn at Left + 1; with
                ' Bounds.X = 0, the icon sits at x = 1 and the text starts at x = 17.
                e.Graphics.DrawString(ComboBoxSurfaceStyles.Items(e.Index).ToString(), ComboBoxSurfaceStyles.Font, SystemBrushes.HighlightText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(ComboBoxSurfaceStyles.Items(e.Index).ToString(), ComboBoxSurfaceStyles.Font, SystemBrushes.WindowText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
            ' Image 0 marks surface styles, while the section list uses image 1.
            e.Graphics.DrawImage(ImageListIcons.Images(0), e.Bounds.Left + 1, e.Bounds.Top)
            e.DrawFocusRectangle()
        End If
    End Sub

    Private Sub ComboBoxSectionStyles_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ComboBoxSectionStyles.DrawItem
        If e.Index <> -1 Then ' if this isn't the selection line
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' The item is selected so draw with the system colors for selected text
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                e.Graphics.DrawString(ComboBoxSectionStyles.Items(e.Index).ToString(), ComboBoxSectionStyles.Font, SystemBrushes.HighlightText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(ComboBoxSectionStyles.Items(e.Index).ToString(), ComboBoxSectionStyles.Font, SystemBrushes.WindowText, New RectangleF(e.Bounds.X + 17, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
            ' The icon is drawn after the background fill so the highlight does not cover it.
            e.Graphics.DrawImage(ImageListIcons.Images(1), e.Bounds.Left + 1, e.Bounds.Top)
            e.DrawFocusRectangle()
        End If
    End Sub

    Private Sub ComboBoxAlignmentStyles_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles ComboBoxSurfaceStyles.MeasureItem
        ' Only the surface list gets this fixed 22-pixel row height; the section list has no
        ' MeasureItem handler here.
        e.ItemHeight = 22
    End Sub
End Class
