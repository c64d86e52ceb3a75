''' <summary>
''' Confirmation dialog whose caller sets ActionId, Message and CancelAllowed before showing it. On
''' Load those values set the caption, label, button texts and whether Cancel is enabled. Each
''' button click stores Yes, No or Cancel in DialogResult and closes the form, so the caller reads
''' the answer from that result.
''' </summary>
Public Class DialogConfirmAction

    'default values
    Private m_actionId As ActionId = ActionId.SurfaceHasBeenEdited
    ''' <summary>
    ''' Empty by default; Load copies it into the label only for PolylineHasBeenSelected, so other
    ''' actions ignore it.
    ''' </summary>
    Private m_message As String = String.Empty
    Private m_cancelAllowed As Boolean = True

#Region "Properties"
    Public Property ActionId() As ActionId
        Get
            Return (m_actionId)
        End Get
        Set(ByVal Value As ActionId)
            m_actionId = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return (m_message)
        End Get
        Set(ByVal Value As String)
            m_message = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only in Load, so changing it after the form has loaded does not re-enable or disable
    ''' Cancel.
    ''' </summary>
    Public Property CancelAllowed() As Boolean
        Get
            Return (m_cancelAllowed)
        End Get
        Set(ByVal Value As Boolean)
            m_cancelAllowed = Value
        End Set
    End Property
#End Region


    Private Sub ButtonYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonYes.Click
        Me.DialogResult = DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub ButtonNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNo.Click
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogConfirmAction_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Removes the title-bar buttons, leaving the three dialog buttons as the usual way to
        ' answer.
        Me.ControlBox = False

        'Enable or disable cancel button
        Me.ButtonCancel.Enabled = Me.CancelAllowed

        ' Only PolylineHasBeenSelected changes the texts; the default SurfaceHasBeenEdited and any
        ' other value keep the designer's texts.
        Select Case m_actionId
            Case ActionId.PolylineHasBeenSelected
                Me.Text = "Confirm Selection"
                Me.LabelMessage.Text = m_message
                Me.ButtonYes.Text = "&Accept Selection"
                Me.ButtonNo.Text = "&Make Another Selection"
        End Select
    End Sub
End Class
