''' <summary>
''' A splash form that centres itself on a main window and shows the assembly version and a "...
''' text ..." progress label. The caller must set MainWindowLocation and MainWindowSize before the
''' form loads, because Load reads them to place the form: a main window at X=0 that is 1000 wide,
''' with a splash 400 wide, puts the splash at X=300. On Shown the form processes pending messages
''' and then sets IsLoaded, so a caller can poll until the splash is visible. Closing busy-waits
''' half a second while still handling messages, and IsClosed becomes true only after the form has
''' closed.
''' </summary>
Public Class SplashScreen

    Private m_IsLoaded As Boolean = False
    Private m_IsClosed As Boolean = False
    Private m_MainWindowSize As System.Windows.Size
    Private m_MainWindowLocation As System.Windows.Point

    Private Sub SplashScreen_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed
        m_IsClosed = True
    End Sub

    Private Sub SplashScreen_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing
        Wait(500)
    End Sub

    Private Sub SplashScreen_Load(sender As Object, e As System.EventArgs) _
        Handles Me.Load

        ProgressLabel = "loading"
        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim assemblyName As System.Reflection.AssemblyName = executingAssembly.GetName()
        Me.LabelVersion.Text = "Version: " + assemblyName.Version.ToString()

        Me.Location = New Point(CInt(Int(m_MainWindowLocation.X + 0.5 * m_MainWindowSize.Width - 0.5 * Me.Size.Width)), _
                                CInt(Int(m_MainWindowLocation.Y + 0.5 * m_MainWindowSize.Height - 0.5 * Me.Size.Height)))

    End Sub

    Public Property ProgressLabel() As String
        Get
            Return LabelLoading.Text
        End Get
        Set(ByVal value As String)
            LabelLoading.Text = "... " + value + " ..."
            LabelLoading.Refresh()
        End Set
    End Property

    Public Property MainWindowLocation() As System.Windows.Point
        Get
            Return m_MainWindowLocation
        End Get
        Set(ByVal value As System.Windows.Point)
            m_MainWindowLocation = value
        End Set
    End Property

    Public Property MainWindowSize() As System.Windows.Size
        Get
            Return m_MainWindowSize
        End Get
        Set(ByVal value As System.Windows.Size)
            m_MainWindowSize = value
        End Set
    End Property

    Public ReadOnly Property IsLoaded() As Boolean
        Get
            Return m_IsLoaded
        End Get
    End Property

    Public ReadOnly Property IsClosed() As Boolean
        Get
            Return m_IsClosed
        End Get
    End Property

    Private Sub SplashScreen_Shown(sender As Object, e As System.EventArgs) _
        Handles Me.Shown
        Application.DoEvents()
        m_IsLoaded = True
    End Sub

    Private Sub Wait(ByVal interval As Integer)
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            ' Allows UI to remain responsive
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub

End Class
