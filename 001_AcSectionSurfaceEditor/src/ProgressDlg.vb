''' <summary>
''' Shows a modeless progress window with a task label, a progress bar and a Cancel button for work
''' running on the UI thread. Callers set the owner with setParent and call startProgress to show
''' the window centered over that owner. They then update it through the setters and increment while
''' working, poll IsCancelled or getCancelState, and end with stopProgress. Most members call
''' Application.DoEvents before and after their change, so the window repaints and a Cancel click is
''' handled between the caller's steps.
''' </summary>
Public Class ProgressDlg
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        'Add any initialization after the InitializeComponent() call.
        InitializeComponent()

        'clean up UI
        m_lblTask.Text = ""
        m_pb.Minimum = 0
        m_pb.Maximum = 100
        m_pb.ForeColor = System.Drawing.Color.Blue

        'init vars
        m_bCancel = False
    End Sub

    'ser or g our parent form
    Public Sub setParent(ByVal formParent As Form)
        ' Must run before startProgress, which shows the window owned by this form and centers on
        ' it; setLocation reads its Location, so Nothing here throws there.
        m_formParent = formParent
    End Sub

    'our location
    Public Sub setLocation(ByVal formParent As Form)
        ' Centers this window on the parent: a parent at (100, 50) sized 800 by 600 with a 300 by
        ' 120 dialog gives (100+400-150, 50+300-60) = (350, 290).
        Dim ptNewLoc As New Drawing.Point(CInt(formParent.Location.X + formParent.Width / 2.0 - Me.Width / 2.0), CInt(formParent.Location.Y + formParent.Height / 2.0 - Me.Height / 2.0))
        Me.Location = ptNewLoc
    End Sub

    Public Sub setCaption(ByVal sText As String)
        System.Windows.Forms.Application.DoEvents()
        Me.Text = sText
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub setTaskText(ByVal sTask As String)
        System.Windows.Forms.Application.DoEvents()
        m_lblTask.Text = sTask
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub setMin(ByVal iMin As Integer)
        System.Windows.Forms.Application.DoEvents()
        m_pb.Minimum = iMin
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub setMax(ByVal iMax As Integer)
        System.Windows.Forms.Application.DoEvents()
        m_pb.Maximum = iMax
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub increment()
        System.Windows.Forms.Application.DoEvents()
        ' Wraps around instead of stopping, so repeated calls cycle the bar for work of unknown
        ' length: with range 0..100 a value of 100 resets to 0 and then becomes 1.
        If m_pb.Value = m_pb.Maximum Then
            'reset if we are at end
            setValue(m_pb.Minimum)      'start again
        End If
        m_pb.Increment(1)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub increment(ByVal iValue As Integer)
        System.Windows.Forms.Application.DoEvents()
        ' Unlike the parameterless overload this does not wrap; ProgressBar.Increment clamps the
        ' result to the range.
        m_pb.Increment(iValue)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Function getCancelState() As Boolean
        Return m_bCancel
    End Function

    ''' <summary>
    ''' Only stored and returned here; nothing in this class reads it.
    ''' </summary>
    Public Property pStop() As Boolean
        Get
            Return m_bStop
        End Get
        Set(ByVal value As Boolean)
            m_bStop = value
        End Set
    End Property

    Public Property IsCancelled() As Boolean
        Get
            Return m_bCancel
        End Get
        Set(ByVal value As Boolean)
            m_bCancel = value
        End Set
    End Property

    Public Sub showCancel(ByVal bShow As Boolean)
        System.Windows.Forms.Application.DoEvents()
        If bShow = True Then
            m_btnCancel.Visible = True
        Else
            m_btnCancel.Visible = False
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub setProgressType(ByVal iType As UInt32)
        System.Windows.Forms.Application.DoEvents()
        ' Types 1 and 2 behave alike: marquee when visual styles are on, since marquee needs them,
        ' else a continuous bar; 0 and any other value give blocks.
        Select Case iType
            Case 0
                'segmented
                m_pb.Style = ProgressBarStyle.Blocks
                Exit Select
            Case 1
                If Application.RenderWithVisualStyles = True Then
                    'marquee
                    m_pb.Style = ProgressBarStyle.Marquee  ' should be marquee
                Else
                    m_pb.Style = ProgressBarStyle.Continuous
                End If
                Exit Select
            Case 2
                If Application.RenderWithVisualStyles = True Then
                    'marquee
                    m_pb.Style = ProgressBarStyle.Marquee  ' should be marquee
                Else
                    m_pb.Style = ProgressBarStyle.Continuous
                End If
                Exit Select
            Case Else
                m_pb.Style = ProgressBarStyle.Blocks
                Exit Select
        End Select
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub startProgress()
        System.Windows.Forms.Application.DoEvents()
        ' Clears a cancel left from an earlier run so the new run does not stop at once.
        IsCancelled = False
        Me.Show(m_formParent)
        setLocation(m_formParent)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub stopProgress()
        System.Windows.Forms.Application.DoEvents()
        ' Resets the label and minimum but leaves Maximum and Value as they were, so the next run
        ' should set its own range and value.
        setTaskText("")
        setMin(0)
        IsCancelled = False
        Me.Hide()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Function getValue() As Integer
        System.Windows.Forms.Application.DoEvents()
        Return m_pb.Value
    End Function

    Public Sub setValue(ByVal iValue As Integer)
        System.Windows.Forms.Application.DoEvents()
        ' ProgressBar.Value must lie within the current Minimum..Maximum or it throws, so set the
        ' range first.
        m_pb.Value = iValue
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub m_btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_btnCancel.Click
        System.Windows.Forms.Application.DoEvents()
        ' Only raises the flag and hides the window; the running work stops only when the caller
        ' polls IsCancelled.
        IsCancelled = True
        Me.Hide()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' On mouseover give cancel button focus in case user want's to cancel right away
    Private Sub m_btnCancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnCancel.MouseEnter
        System.Windows.Forms.Application.DoEvents()
        m_btnCancel.Focus()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub ProgressDlg_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        System.Windows.Forms.Application.DoEvents()
        'Cancel edge case
        m_btnCancel.Focus()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    'ome private vars
    Dim m_bCancel As Boolean = False
    Dim m_formParent As Form = Nothing
    Dim m_bStop As Boolean = False
End Class
