' Formats elapsed times and writes timer messages to the editor's event logger as information
' events, using the description as the event source. Each message gets a leader showing whether it
' marks a start, a checkpoint or a stop.
Imports Autodesk.AECC.Interop.Land
Public Class PerformanceTracker

        Private Const SSE_DURATION_FORMAT As String = "0.0000"

        Private m_title As String = String.Empty
        Private m_startTime As Date = New Date()
        Private m_currTime As Date = New Date()
        Private m_prevTime As Date = New Date()
        Private m_editor As Editor = Nothing

        Private Enum TimerMode
            StartTimer
            CheckTimer
            StopTimer
        End Enum

        Public Sub New(sectionSurfaceEditor As Editor)
            m_editor = sectionSurfaceEditor
        End Sub

        ''' <summary>
        ''' Durations are in seconds. Values above 60 are shown in minutes with four decimals, so 90
        ''' becomes "1.5000 minute(s)", while exactly 60 stays "60.0000 second(s)". Invariant
        ''' culture keeps the decimal separator a period.
        ''' </summary>
        Private Function FormatDuration(duration As Double) As String
            Dim durationString As String = String.Empty
            If duration > 60.0 Then
                durationString = (duration / 60.0).ToString(SSE_DURATION_FORMAT, System.Globalization.CultureInfo.InvariantCulture) & " minute(s)"
            Else
                durationString = duration.ToString(SSE_DURATION_FORMAT, System.Globalization.CultureInfo.InvariantCulture) & " second(s)"
            End If
            Return durationString
        End Function

        Private Sub WriteMessage(mode As TimerMode, description As String, duration As Double)
            Dim leader As String = String.Empty
            Dim message As String = String.Empty
            If mode = TimerMode.CheckTimer Then
                leader = ">>> Time = "
                message = FormatDuration(duration) & " - " & description
            ElseIf mode = TimerMode.StartTimer Then
                leader = "*** Start: "
                message = description
            Else
                leader = "*** Stop : "
                ' Stop messages put the total time last and end with a line break.
                message = description & " - Total Time = " & FormatDuration(duration) & vbCrLf
            End If
            m_editor.EventMessageLogger.LogMessage(AeccEventMessageType.aeccEventMessageInformation,
                                                   description, leader & message)
        End Sub

        Public Sub StartTimer(description As String)
        End Sub

        Public Sub CheckTimer(description As String)
        End Sub

        Public Sub StopTimer()
        End Sub
    End Class
