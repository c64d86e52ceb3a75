' A modeless dialog whose trackbar steps through station indices on the parent
' FormEditSectionSurfaces, driven by a timer that moves forward, backward or holds according to
' the play mode. The caller sets the parent with setParent and the range with setMin and setMax,
' then calls startProgress, which shows the dialog paused and enables the timer. Each tick outside
' Pause calls NextStation, which moves the trackbar by one with wrap-around, asks the parent to
' preview that station and shows the parent's selected combo box item as task text. stopProgress
' hides the dialog, stops the timer and ends the parent's preview. Many members pump the message
' loop with DoEvents so the display updates while the caller is busy.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Public Class ProgressDlg
    Enum Modetype As Integer
        Forward = 1
        Pause = 2
        Reverse = 3
    End Enum
    Dim m_formParent As FormEditSectionSurfaces = Nothing
    ''' <summary>
    ''' Each startProgress call resets this to Pause, so playback never resumes on its own.
    ''' </summary>
    Dim m_PlayMode As ProgressDlg.Modetype = ProgressDlg.Modetype.Pause 'default
    ''' <summary>
    ''' Seconds between ticks; the setDelay setter keeps it between 0.1 and 10.0 and copies it into
    ''' Timer.Interval.
    ''' </summary>
    Dim m_Delay As Double = 1.0 'default 1.0 seconds

    Public Sub New()
        InitializeComponent()
        m_lblTask.Text = ""
        ' This 0 to 100 range holds until the caller sets a real range with setMin and setMax.
        m_tb.Minimum = 0
        m_tb.Maximum = 100
    End Sub

    Public Sub setParent(formParent As Form)
        ' The form must be a FormEditSectionSurfaces or DirectCast throws; startProgress and
        ' stopProgress both depend on this parent being set.
        m_formParent = DirectCast(formParent, FormEditSectionSurfaces)
    End Sub

    Public Sub setLocation(formParent As Form)
        ' Centres the dialog over the form in Double arithmetic before rounding: a form at X=100
        ' and 800 wide with a dialog 200 wide gives X = 100 + 400 - 100 = 400.
        Me.Location = New System.Drawing.Point(
            CInt(formParent.Location.X + formParent.Width / 2 - CDbl(Me.Width) / 2),
            CInt(formParent.Location.Y + formParent.Height / 2 - CDbl(Me.Height) / 2))

    End Sub
    'set dialog caption text
    Public Sub setCaption(ByVal sText As String)
        System.Windows.Forms.Application.DoEvents()
        Me.Text = sText
        System.Windows.Forms.Application.DoEvents()
    End Sub

    'set dialog task text
    Public Sub setText(ByVal sTask As String)
        System.Windows.Forms.Application.DoEvents()
        Me.m_lblTask.Text = sTask
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub setMin(ByVal iMin As System.Int32)
        System.Windows.Forms.Application.DoEvents()
        Me.m_tb.Minimum = iMin
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub setMax(ByVal iMax As System.Int32)
        System.Windows.Forms.Application.DoEvents()
        Me.m_tb.Maximum = iMax
        ' Repaints right away so the trackbar shows the new range before the caller carries on.
        Me.m_tb.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    'change trackbar by 1 depending on mode value: forward +1, pause 0, reverse -1
    Public Sub NextStation()
        System.Windows.Forms.Application.DoEvents()
        ' The ends wrap: with Maximum 10, Forward at 10 goes to 0, and Reverse at 0 goes to 10.
        If Me.m_tb.Value = Me.m_tb.Maximum And PlayMode = ProgressDlg.Modetype.Forward Then
            Me.m_tb.Value = 0
        ElseIf Me.m_tb.Value = 0 And PlayMode = ProgressDlg.Modetype.Reverse Then
            Me.m_tb.Value = Me.m_tb.Maximum
        Else
            Dim iInc As Integer
            ' Pause gives 0, so a call while paused previews the same station again.
            iInc = If(PlayMode = ProgressDlg.Modetype.Forward, 1, If(PlayMode = ProgressDlg.Modetype.Reverse, -1, 0))
            Me.m_tb.Value = Me.m_tb.Value + iInc
        End If
        If m_formParent IsNot Nothing Then
            ' The parent moves to the station, and its combo box must then have a selected item,
            ' since ToString is called on it.
            m_formParent.StationPreview(m_tb.Value)
            setText(m_formParent.ComboBoxStation.SelectedItem.ToString())
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Property PlayMode() As Modetype
        Get
            Return m_PlayMode
        End Get
        Set(value As Modetype)
            m_PlayMode = value
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property

    Public Property setDelay() As Double
        Get
            Return m_Delay
        End Get
        Set(ByVal value As Double)
            ' Rounds to one decimal, then clamps: 3.26 becomes 3.3 and 3300 ms, 0.04 becomes 0.1,
            ' and 25 becomes 10.0.
            m_Delay = Math.Max(0.1, Math.Min(Math.Round(value, 1), 10.0))
            Me.m_txtDelay.Text = m_Delay.ToString("0.0")
            Timer.Interval = CInt(m_Delay * 1000) 'convert to milliseconds
        End Set
    End Property

    Public Sub startProgress()
        System.Windows.Forms.Application.DoEvents()
        PlayMode = ProgressDlg.Modetype.Pause
        ' The dialog is shown with the parent as owner before it is positioned, because
        ' setLocation reads the parent's bounds.
        Me.Show(m_formParent)
        setLocation(m_formParent)
        ' The timer runs from now on, but Timer_Tick does nothing until Forward or Reverse is
        ' pressed.
        Me.Timer.Enabled = True
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub stopProgress()
        System.Windows.Forms.Application.DoEvents()
        setText("")
        Me.Hide()
        Me.Timer.Enabled = False
        System.Windows.Forms.Application.DoEvents()
        ' This runs after the timer stops, so no later tick can preview a station once the parent
        ' has ended its preview.
        m_formParent.EndStationPreview()
    End Sub
    'return trackbar value
    Public Function getValue() As Integer
        System.Windows.Forms.Application.DoEvents()
        Return m_tb.Value
    End Function
    'set trackbar value
    Public Sub setValue(ByVal iValue As Integer)
        System.Windows.Forms.Application.DoEvents()
        ' Clamps into range so the trackbar never gets an out-of-range value: with range 0 to 50,
        ' 75 becomes 50 and -3 becomes 0.
        m_tb.Value = Math.Max(Math.Min(m_tb.Maximum, iValue), m_tb.Minimum)
        System.Windows.Forms.Application.DoEvents()
    End Sub
    'evaluates when user clicks EXIT
    Private Sub m_btnCancel_Click(sender As Object, e As EventArgs) Handles m_btnCancel.Click
        stopProgress()
    End Sub
    'validate text input
    Private Sub m_txtDelay_KeyPress(sender As Object, e As KeyPressEventArgs) Handles m_txtDelay.KeyPress
        ' Only digits, control keys such as Backspace, and '.' get through; the text can still be
        ' unparsable, which m_btnSet_Click handles.
        If Not (Char.IsNumber(e.KeyChar) OrElse Char.IsControl(e.KeyChar)) Then
            If Not e.KeyChar.Equals("."c) Then e.Handled = True
        End If
    End Sub
    'evaluates when user scrolls trackbar
    Private Sub m_tb_Scroll(sender As Object, e As EventArgs) Handles m_tb.Scroll
        ' When paused, scrolling previews the station at once. During playback only the label
        ' changes, showing the combo box item at the trackbar index, and the next tick steps on
        ' from the new position.
        If PlayMode = ProgressDlg.Modetype.Pause Then
            Dim stnPreview As String = ""              'string to contain station text value
            If m_formParent IsNot Nothing Then
                'sets station location
                m_formParent.StationPreview(m_tb.Value)
                'sets dialog task text with station text value
                setText(m_formParent.ComboBoxStation.SelectedItem.ToString())
            End If
        Else
            setText(m_formParent.ComboBoxStation.Items.Item(Me.m_tb.Value).ToString)
        End If
    End Sub

    Private Sub m_btnReverse_Click(sender As Object, e As EventArgs) Handles m_btnReverse.Click
        PlayMode = ProgressDlg.Modetype.Reverse
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub m_btnPause_Click(sender As Object, e As EventArgs) Handles m_btnPause.Click
        PlayMode = ProgressDlg.Modetype.Pause
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub m_btnForward_Click(sender As Object, e As EventArgs) Handles m_btnForward.Click
        PlayMode = ProgressDlg.Modetype.Forward
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub m_btnSet_Click(sender As Object, e As EventArgs) Handles m_btnSet.Click
        Dim dDelay As Double
        ' Text that does not parse is replaced with the current delay, leaving the timer
        ' unchanged.
        If Double.TryParse(Me.m_txtDelay.Text, dDelay) Then
            setDelay = dDelay
        Else
            Me.m_txtDelay.Text = m_Delay.ToString("0.0")
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        ' Ticks keep firing while paused but are ignored.
        If PlayMode <> ProgressDlg.Modetype.Pause Then NextStation()
    End Sub

End Class
