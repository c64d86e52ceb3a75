' Shows station counts for a cleanup run and lets the user choose which cleanup options to apply.
' The caller sets the five count properties before showing the form. Load writes those counts into
' the stats label and restores the checkbox states saved under ENGTools/BCFixRXL. The Clean and
' Cancel buttons set Clean and close the form. On closing, each item's state is saved back, and
' the caller then reads Clean and CleanItem1 to CleanItem3.
Namespace PribeNia_Civil_3D_Utilities_2015
Public Class CheckBoxList
    ''' <summary>
    ''' Keeps the label's original text with its XXX, YYY, ZZZ, VVV and UUU placeholders. It is
    ''' captured on the first Load, so a later Load substitutes into the template rather than into
    ''' numbers already written.
    ''' </summary>
    Dim m_defaultStats As String = ""

    Dim m_Result As Boolean = False
    Dim m_numStations As Integer = 0
    Dim m_numStationsGood As Integer = 0
    Dim m_numStationsEmpty As Integer = 0
    Dim m_numStationsGoodPlusNone As Integer = 0
    Dim m_numStationsGoodPlusInterpolated As Integer = 0

    Public Property NumStations() As Integer
        Get
            Return m_numStations
        End Get
        Set(ByVal Value As Integer)
            m_numStations = Value
        End Set
    End Property
    Public Property NumStationsGood() As Integer
        Get
            Return m_numStationsGood
        End Get
        Set(ByVal Value As Integer)
            m_numStationsGood = Value
        End Set
    End Property
    Public Property NumStationsEmpty() As Integer
        Get
            Return m_numStationsEmpty
        End Get
        Set(ByVal Value As Integer)
            m_numStationsEmpty = Value
        End Set
    End Property
    Public Property NumStationsGoodPlusNone() As Integer
        Get
            Return m_numStationsGoodPlusNone
        End Get
        Set(ByVal Value As Integer)
            m_numStationsGoodPlusNone = Value
        End Set
    End Property
    Public Property NumStationsGoodPlusInterpolated() As Integer
        Get
            Return m_numStationsGoodPlusInterpolated
        End Get
        Set(ByVal Value As Integer)
            m_numStationsGoodPlusInterpolated = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts False and only ButtonClean sets it True, so on a first showing, closing the window
    ''' without either button reads as a cancel.
    ''' </summary>
    Public Property Clean() As Boolean
        Get
            Return m_Result
        End Get
        Set(ByVal Value As Boolean)
            m_Result = Value
        End Set
    End Property
    ''' <summary>
    ''' Each CleanItem property checks Items.Count first, so it returns False instead of throwing
    ''' when the list has fewer items than its index.
    ''' </summary>
    Public ReadOnly Property CleanItem1() As Boolean
        Get
            Return (CheckedListBoxChoice.Items.Count > 0 AndAlso CheckedListBoxChoice.GetItemChecked(0))
        End Get
    End Property
    Public ReadOnly Property CleanItem2() As Boolean
        Get
            Return (CheckedListBoxChoice.Items.Count > 1 AndAlso CheckedListBoxChoice.GetItemChecked(1))
        End Get
    End Property
    Public ReadOnly Property CleanItem3() As Boolean
        Get
            Return (CheckedListBoxChoice.Items.Count > 2 AndAlso CheckedListBoxChoice.GetItemChecked(2))
        End Get
    End Property
    Private Sub CheckBoxList_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        For I As Integer = 0 To CheckedListBoxChoice.Items.Count - 1
            ' Item 0 is always saved as "True" whatever its box shows, so it comes back checked on
            ' the next Load; the other items save their current state.
            Dim itmStr As String = If(I = 0, "True", If(CheckedListBoxChoice.GetItemChecked(I), "True", "False"))
            SaveSetting("ENGTools", "BCFixRXL", "DefaultCleanItem" & I.ToString("0"), itmStr)
        Next
    End Sub


    Private Sub CheckBoxList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If m_defaultStats = "" Then
            m_defaultStats = LabelStats.Text
        End If

        ' pad values for spaces, so the string is always 1 line
        Dim n As Integer = m_numStations.ToString("0").Length
        LabelStats.Text = m_defaultStats.Replace("XXX", CommonCode.PadLeftSpaces(n, m_numStations))
        LabelStats.Text = LabelStats.Text.Replace("YYY", CommonCode.PadLeftSpaces(n, m_numStationsGood))
        LabelStats.Text = LabelStats.Text.Replace("ZZZ", CommonCode.PadLeftSpaces(n, m_numStationsEmpty))
        LabelStats.Text = LabelStats.Text.Replace("VVV", CommonCode.PadLeftSpaces(n, m_numStationsGoodPlusInterpolated))
        LabelStats.Text = LabelStats.Text.Replace("UUU", CommonCode.PadLeftSpaces(n, m_numStationsGoodPlusNone))

        For I As Integer = 0 To CheckedListBoxChoice.Items.Count - 1
            ' A missing setting defaults to item 0 checked and the rest unchecked; only the exact
            ' string "True" checks a box.
            Dim itmStr As String = GetSetting("ENGTools", "BCFixRXL", "DefaultCleanItem" & I.ToString("0"), If(I = 0, "True", "False"))
            CheckedListBoxChoice.SetItemChecked(I, itmStr = "True")
        Next
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Clean = False
        Me.Close()
    End Sub

    Private Sub ButtonClean_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClean.Click
        Clean = True
        Me.Close()
    End Sub

End Class
End Namespace
