''' <summary>
''' A dialog for choosing a sample line group on the alignment currently chosen on the parent form,
''' and then one of that group's section view groups. Each string from the section manager holds a
''' group name, optionally followed by line-feed-separated section view group names. LoadSLG fills
''' the first combo box and preselects the group stored in the current section surface info. Each
''' change of that selection runs LoadSVG, which rebuilds the second combo box from the same cached
''' list.
''' </summary>
Public Class FormPickSampleLineGroup

    Sub New(ByVal parentForm As FormEditSectionSurfaces)

        ' This call is required by the designer.
        InitializeComponent()

        m_parent = parentForm

        ' Add any initialization after the InitializeComponent() call.
        LoadSLG()
    End Sub

    Public ReadOnly Property SLG As String
        Get
            If m_cbSVG.SelectedIndex < 0 Then Return ""
            Return m_cbSLG.Text
        End Get
    End Property

    Public ReadOnly Property SVG As String
        Get
            ' Index 0 is the "< All >" entry, so both that entry and no selection yield an empty
            ' string.
            If m_cbSVG.SelectedIndex < 1 Then Return ""
            Return m_cbSVG.Text
        End Get
    End Property

    Friend m_parent As FormEditSectionSurfaces = Nothing
    Private m_svg As String = ""
    Private m_slg As String = ""
    Private m_slgList As List(Of String)
    Private m_align As Autodesk.AECC.Interop.Land.AeccAlignment = Nothing

    Private Sub FormNewSurface_Load(sender As Object, e As EventArgs) Handles Me.Load

        LoadSLG()

    End Sub

    Public Sub LoadSLG()

        Dim defaultSLG As String = ""
        Dim defaultSVG As String = ""

        Text = "Alignment - " & m_parent.ComboBoxAlignment.Text

        ' The list is cached in m_slgList because LoadSVG re-reads it to find the section view
        ' names for the chosen group.
        m_slgList = m_parent.Editor.SectionManager.GetSampleLineGroups(m_parent.ComboBoxAlignment.Text, defaultSLG, defaultSVG)

        Dim sourceSlg As String = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLineGroupName

        m_cbSLG.Items.Clear()

        For Each slg As String In m_slgList

            Dim str As String = slg

            ' Only the part before the first line feed is shown, so "SLG1" & vbLf & "SV A" is
            ' listed as "SLG1".
            If str.Contains(vbLf) Then

                str = str.Substring(0, str.IndexOf(vbLf))

            End If

            m_cbSLG.Items.Add(str)

        Next

        If m_cbSLG.Items.Count > 0 Then

            If m_cbSLG.Items.Contains(sourceSlg) Then

                ' Setting SelectedIndex raises SelectedIndexChanged, which is what first fills the
                ' section view combo box.
                m_cbSLG.SelectedIndex = m_cbSLG.FindStringExact(sourceSlg)

            Else

                m_cbSLG.SelectedIndex = 0

            End If

        End If

    End Sub

    Private Sub LoadSVG()

        m_cbSVG.Items.Clear()

        m_cbSVG.Items.Add("< All >")

        Dim sourceSvg = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SampleLineGroupName

        ' The stored section view group is only preselected when the chosen sample line group is
        ' the stored one; otherwise the selection falls back to "< All >".
        If sourceSvg = m_cbSLG.Text Then

            sourceSvg = m_parent.Editor.SectionManager.CurrentSectionSurfaceInfo.SectionViewGroupName

        Else

            sourceSvg = ""

        End If

        For Each slg As String In m_slgList

            Dim str As String = slg

            If str.Contains(vbLf) Then

                str = str.Substring(0, str.IndexOf(vbLf))

            End If

            ' Only entries that carry section view names match, because an entry without a line
            ' feed adds nothing beyond "< All >".
            If str.Equals(m_cbSLG.Text) And slg.Contains(vbLf) Then

                Dim arr As String() = slg.Split(New Char() {Chr(10)})

                ' Starting at 1 skips the group name itself, so "SLG1" & vbLf & "SV A" & vbLf &
                ' "SV B" adds "SV A" and "SV B" after "< All >".
                For i As Integer = 1 To arr.Count - 1

                    m_cbSVG.Items.Add(arr(i))

                Next

                Exit For

            End If

        Next

        ' This always holds, because "< All >" was added first.
        If m_cbSVG.Items.Count > 0 Then

            If sourceSvg.Equals("").Equals(False) AndAlso m_cbSVG.Items.Contains(sourceSvg) Then

                m_cbSVG.SelectedIndex = m_cbSVG.FindStringExact(sourceSvg)

            Else

                m_cbSVG.SelectedIndex = 0

            End If

        End If

    End Sub

    Private Sub m_cbSLG_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cbSLG.SelectedIndexChanged

        LoadSVG()

    End Sub

    Private Sub m_btnOK_Click(sender As Object, e As EventArgs) Handles m_btnOK.Click

        Me.Close()

    End Sub

End Class
