' Writes events to the editor's database event log when their level passes a numeric threshold. It
' also remembers the last non-default event and counts every logging call. GetLastMessage turns
' that remembered state into a MessageInfo for a message box. Batch operations get a generic
' summary; other operations get the last event's source, text and matching icon. ClearLastMessage
' resets both the remembered event and the count, so what GetLastMessage reports covers only calls
' made since the last reset.
Imports Autodesk.AECC.Interop.Land
Imports System.Windows.Forms

Public Structure MessageInfo
       Public Caption As String
       Public Text As String
       Public Buttons As MessageBoxButtons
       Public Icon As MessageBoxIcon

       ''' <summary>
       ''' Fields of a new structure are Nothing or zero, so callers run this after New. It sets the
       ''' OK button, information icon, empty text and Editor.Name caption that GetLastMessage falls
       ''' back to.
       ''' </summary>
       Public Sub Initialize()
           Caption = Editor.Name
           Text = String.Empty
           Buttons = MessageBoxButtons.OK
           Icon = MessageBoxIcon.Information
       End Sub

   End Structure

   Public Class EventMessageLogger

       ''' <summary>
       ''' Threshold compared against the integer value of each event level; events whose value is
       ''' below it are counted but not written to the log.
       ''' </summary>
       Private m_logLevel As Integer = CInt(AeccEventMessageType.aeccEventMessageInformation)
       Private m_messageNumber As Integer = 0
       Private m_lastEventLevel As AeccEventMessageType = AeccEventMessageType.aeccEventMessageDefault
       Private m_lastEventSource As String = String.Empty
       Private m_lastEventDescription As String = String.Empty
       Private m_editor As Editor = Nothing

       Public Sub New(sectionSurfaceEditor As Editor)
           m_editor = sectionSurfaceEditor
       End Sub

       Public Property LogLevel As Integer
           Get
               Return m_logLevel
           End Get
           Set(value As Integer)
               m_logLevel = value
           End Set
       End Property

       Public Sub LogMessage(eventLevel As AeccEventMessageType, eventSource As String, eventDescription As String)
           ' Default-level events never replace the remembered message, so GetLastMessage keeps
           ' reporting the last real event.
           If eventLevel <> AeccEventMessageType.aeccEventMessageDefault Then
               m_lastEventLevel = eventLevel
               m_lastEventSource = eventSource
               m_lastEventDescription = eventDescription
           End If
           If CInt(eventLevel) >= m_logLevel Then
               ' A null description is swapped for an empty string before being handed to
               ' AddEvent.
               If eventDescription Is Nothing Then
                   eventDescription = String.Empty
               End If
               m_editor.Database.AddEvent(eventLevel, eventSource, eventDescription)
           End If
           ' Counted even when the threshold filters the event out, so the batch summary points to
           ' the event log after any logging call since the last reset.
           m_messageNumber += 1
       End Sub

       Public Sub ClearLastMessage()
           m_lastEventLevel = AeccEventMessageType.aeccEventMessageDefault
           m_lastEventSource = String.Empty
           m_lastEventDescription = String.Empty
           m_messageNumber = 0
       End Sub

       Public Function GetLastMessage(op As OperationBase) As MessageInfo
           Dim lastMessage As New MessageInfo()
           lastMessage.Initialize()
           ' Batch operations report a fixed summary under the operation's name instead of any
           ' single event.
           If op.IsBatchOperation Then
               lastMessage.Caption = op.Name
               lastMessage.Text = "Operation completed!"
               If m_messageNumber > 0 Then
                   lastMessage.Text += " Check the event log for more information."
               End If
           ElseIf m_lastEventLevel <> AeccEventMessageType.aeccEventMessageDefault Then
               lastMessage.Caption = m_lastEventSource
               lastMessage.Text = m_lastEventDescription
               If m_lastEventLevel = AeccEventMessageType.aeccEventMessageError Then
                   lastMessage.Icon = MessageBoxIcon.Error
               ElseIf m_lastEventLevel = AeccEventMessageType.aeccEventMessageWarning Then
                   lastMessage.Icon = MessageBoxIcon.Warning
               End If
           End If
           Return lastMessage
       End Function

       Public Function GetMessageNumber() As Integer
           Return m_messageNumber
       End Function

   End Class
