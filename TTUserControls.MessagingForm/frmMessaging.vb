Imports Lorvonia.TTSessionLibrary
Imports TTUserControls.MessagingForm.My.Resources

''' <summary>
''' The window that MessagingForm drives: the message history and a box to send a message.
''' </summary>
Friend Class frmMessaging
    Friend _Session As TTSession

    ''' <summary>
    ''' A participant's device in the recipient list.
    ''' </summary>
    Private Class Recipient
        Public DeviceID As String
        Public Text As String
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Sub New()
        InitializeComponent()
        SetFormText()
    End Sub

    Friend Sub SetFormText()
        Text = Localization.Messaging
        lblParticipantInformation.Text = Localization.ParticipantInformation
        lblRecipient.Text = Localization.Recipient
        btnSendMsg.Text = Localization.Send
        If cboRecipient.Items.Count = 0 Then
            cboRecipient.Items.Add(Localization.AllParticipants)
            cboRecipient.SelectedIndex = 0
        Else
            cboRecipient.Items(0) = Localization.AllParticipants
        End If
        InitializeParticipantInfo()
    End Sub

    ''' <summary>
    ''' Fills the participant information choices in the current language, keeping the choice;
    ''' the user choosing another rebuilds the history.
    ''' </summary>
    Friend Sub InitializeParticipantInfo()
        Dim i As Integer = Math.Max(cboParticipantInformation.SelectedIndex, 0)
        cboParticipantInformation.Items.Clear()
        cboParticipantInformation.Items.AddRange(New Object() {Localization.FieldFullName, Localization.FieldUserName, Localization.FieldUserData})
        cboParticipantInformation.SelectedIndex = i
    End Sub

    Private Sub cboParticipantInformation_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cboParticipantInformation.SelectionChangeCommitted
        If _Session IsNot Nothing Then GetFeedbackFromSession()
    End Sub

    ''' <summary>
    ''' Adds a device that sent a message to the recipients, under the participant's name, or the
    ''' device ID when there is no participant or the session is anonymous.
    ''' </summary>
    Friend Sub AddRecipient(ByVal deviceId As String, ByVal participant As TTParticipant)
        For Each o As Object In cboRecipient.Items
            If TypeOf o Is Recipient AndAlso CType(o, Recipient).DeviceID = deviceId Then Exit Sub
        Next
        Dim r As New Recipient With {.DeviceID = deviceId, .Text = deviceId}
        If participant IsNot Nothing AndAlso Not (Anonymous OrElse _Session.IsAnonymous) Then r.Text = participant.DisplayName
        cboRecipient.Items.Add(r)
    End Sub

    Private Sub btnSendMsg_Click(sender As Object, e As EventArgs) Handles btnSendMsg.Click
        If txtMessage.Text = "" Then Exit Sub
        Dim r As Recipient = TryCast(cboRecipient.SelectedItem, Recipient)
        If r Is Nothing Then
            RaiseSendSessionMessage(txtMessage.Text)
        Else
            RaiseSendDeviceMessage(r.DeviceID, txtMessage.Text)
        End If
        txtMessage.Clear()
    End Sub

    Private Sub frmMessaging_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        RaiseMessagesViewedEvent()
    End Sub

    ''' <summary>
    ''' Closing by the user only hides the window, so it keeps its history.
    ''' </summary>
    Private Sub frmMessaging_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason <> CloseReason.UserClosing Then Exit Sub
        e.Cancel = True
        Hide()
        RaiseClosing()
    End Sub
End Class
