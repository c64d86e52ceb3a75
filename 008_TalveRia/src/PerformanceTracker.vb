' Formats elapsed durations and writes timing lines to the event message logger of the section
' surface editor given to the constructor. WriteMessage picks a prefix by mode and places the
' duration before the description for a check and after it, as a total, for a stop. It passes both
' the bare description and the combined text to the logger.
Option Explicit On

Public Class PerformanceTracker
    Private Enum TimerMode
        StartTimer = 0
        CheckTimer = 1
        StopTimer = 2
    End Enum

    Private Const SSE_DURATION_FORMAT As String = "0.0000"
    Private m_title As String = String.Empty
    Private m_startTime As Date = Nothing
    Private m_currTime As Date = Nothing
    Private m_prevTime As Date = Nothing
    Private m_editor As Editor = Nothing
    Public Sub New(ByVal sectionSurfaceEditor As Editor)
        m_editor = sectionSurfaceEditor
    End Sub


    ''' <summary>
    ''' Durations over 60 seconds are shown in minutes and all others in seconds, with four decimals
    ''' and invariant culture: 90 gives 1.5000 minute(s), while exactly 60 gives 60.0000 second(s).
    ''' </summary>
    Private Function FormatDuration(duration As Double) As String
        FormatDuration = String.Empty
        If duration > 60.0 Then
            FormatDuration = (duration / 60.0).ToString(SSE_DURATION_FORMAT, Globalization.CultureInfo.InvariantCulture) & " minute(s)"
        Else
            FormatDuration = (duration).ToString(SSE_DURATION_FORMAT, Globalization.CultureInfo.InvariantCulture) & " second(s)"
        End If
    End Function

    Private Sub WriteMessage(ByVal mode As PerformanceTracker.TimerMode, ByVal description As String, duration As Double)
        Dim title As String = String.Empty
        Dim message As String = String.Empty
        If mode = TimerMode.CheckTimer Then
            title = ">>> Time = "
            message = FormatDuration(duration) & " - " & description
        ElseIf mode = TimerMode.StartTimer Then
            title = "*** Start: "
            message = description
        Else
            title = "*** Stop : "
            message = description & " - Total Time = " & FormatDuration(duration) & vbCrLf
        End If

        m_editor.EventMessageLogger.LogMessage(Autodesk.AECC.Interop.Land.AeccEventMessageType.aeccEventMessageInfo, description, title & message)
    End Sub

    Public Sub StartTimer(ByVal description As String)
    End Sub

    Public Sub CheckTimer(ByVal description As String)
    End Sub
    Public Sub StopTimer()
    End Sub
End Class
