' Hosts one lazily created messaging window and gives the rest of the program module-level calls
' to drive it. Init must run first: it stores the response source and attaches its channel
' manager, whose DevicesChanged event turns the send controls on or off by connection state.
' SetSession binds a session to the form and replays its stored feedback through AddFeedback,
' which appends RTF text to the history box. Listeners are told through events about unseen
' feedback, showing, closing, messages to send and viewed messages.
Imports Turning.TTResponseSources
Imports System.Windows.Forms
Imports Lorvonia.TTSessionLibrary
Imports TTUserControls.MessagingForm.My.Resources

Public Module MessagingForm
    ''' <summary>
    ''' The single form instance shared by all members. Create makes it on demand and Dispose
    ''' releases it.
    ''' </summary>
    Private oForm As frmMessaging

    Private _RS As TTResponseSource 'Response Source must be set upon creation
    ''' <summary>
    ''' Only for use by the RWW Messaging Form.
    ''' </summary>
    ''' <remarks></remarks>
    Friend WithEvents ChannelManager As TTChannelManager

    ''' <summary>
    ''' Must be called before Display, because the device handler reads _RS.RWWConnected. Assigning
    ''' ChannelManager hooks its DevicesChanged event through WithEvents.
    ''' </summary>
    Public Sub Init(ByVal oRS As TTResponseSource)
        _RS = oRS
        ChannelManager = oRS.ChannelManager
    End Sub

    ''' <summary>
    ''' Each member that writes to the form calls this first. The query members instead return False
    ''' or do nothing when no form exists.
    ''' </summary>
    Private Sub Create()
        If oForm Is Nothing Then oForm = New frmMessaging()
    End Sub

    Public Event NewFeedback()
    Public Event Showing()
    Public Event Closing()
    Public Event SendSessionMessage(ByVal sMessage As String)
    Public Event SendDeviceMessage(ByVal sDeviceID As String, ByVal sMessage As String)
    Public Event MessagesViewed()

    ''' <summary>
    ''' RaiseEvent works only inside the declaring module, so these Friend wrappers let other code
    ''' in the assembly fire the public events.
    ''' </summary>
    Friend Sub RaiseSendSessionMessage(ByVal sMessage As String)
        RaiseEvent SendSessionMessage(sMessage)
    End Sub
    Friend Sub RaiseSendDeviceMessage(ByVal sDeviceID As String, ByVal sMessage As String)
        RaiseEvent SendDeviceMessage(sDeviceID, sMessage)
    End Sub
    Friend Sub RaiseClosing()
        RaiseEvent Closing()
    End Sub
    Friend Sub RaiseMessagesViewedEvent()
        RaiseEvent MessagesViewed()
    End Sub


    Public Property Anonymous As Boolean

    Public Sub Display()
        Create()
        oForm.InitializeParticipantInfo()
        ' Called directly so the send controls match the current connection state each time the
        ' window opens.
        ChannelManager_DevicesChanged() 'Reset the recipient drop down
        oForm.Show()
        RaiseEvent Showing()
        oForm.BringToFront()
    End Sub

    Public Sub Hide()
        Create()
        oForm.Visible = False
    End Sub
    ''' <summary>
    ''' Also clears the response source and channel manager, so Init is needed again before the next
    ''' Display.
    ''' </summary>
    Public Sub Dispose()
        If Not oForm Is Nothing Then
            oForm.Dispose()
            oForm = Nothing
        End If

        _RS = Nothing
        ChannelManager = Nothing
    End Sub
    Public Sub SetSession(ByVal oSession As TTSession)
        Create()
        oForm._Session = oSession
        ClearFeedback()
        GetFeedbackFromSession()
    End Sub

    Public Sub AddFeedback(ByVal Sender As String, ByVal Destination As String, ByVal Message As String, ByVal TimeStamp As System.DateTime)
        Create()

        ' This selection decides whether senders are shown by user name or user data. Full name is
        ' the default.
        Dim sSelectedItem As String = oForm.cboParticipantInformation.SelectedItem

        Dim fb As TTUserFeedback.FeedbackDisplay = TTUserFeedback.FeedbackDisplay.FullName
        ' A non-empty Sender is feedback from a device. An empty one is a message sent from here
        ' to Destination.
        If Sender <> "" Then
            'If Deleted this participant will return nothing
            Dim oPart As TTParticipant = oForm._Session.ParticipantList.Participants(Sender)
            If oPart IsNot Nothing Then
                ' A participant counts only if it has a responder and its assigned device is this
                ' Sender. Otherwise the entry is shown by device ID.
                If oPart.Responder Is Nothing OrElse Not oPart.AssignedDeviceID = Sender Then
                    oPart = Nothing
                End If
            End If
            oForm.AddRecipient(Sender, oPart)
            Select Case sSelectedItem
                Case Localization.FieldUserName
                    fb = TTUserFeedback.FeedbackDisplay.UserName
                Case Localization.FieldUserData
                    fb = TTUserFeedback.FeedbackDisplay.UserData
            End Select

            ' In an anonymous session the participant is dropped, so DisplayFeedbackRTF gets
            ' Nothing instead of the identity.
            If oForm._Session.IsAnonymous Then oPart = Nothing
            Dim sText As String = oForm.txtMsgHistory.Rtf
            ' A minimal RTF document used when the box is empty. Inserting at Length - 3 puts new
            ' text before the last three characters, which in this literal is just before the
            ' closing brace.
            If String.IsNullOrEmpty(sText) Then sText = "{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fnil\fcharset0 Tahoma;}}  \viewkind4\uc1\pard\f0\fs17\par  }  "
            If oPart Is Nothing AndAlso Not oForm._Session.IsAnonymous Then
                'Blank Device
                sText = sText.Insert(sText.Length - 3, TTUserFeedback.DisplayFeedbackWithDeviceIdRTF(Sender, fb, TimeStamp, Message))
            Else
                sText = sText.Insert(sText.Length - 3, TTUserFeedback.DisplayFeedbackRTF(oPart, fb, TimeStamp, Message))
            End If

            oForm.txtMsgHistory.Rtf = sText
            ' Moving the caret to the end and scrolling keeps the newest entry in view.
            oForm.txtMsgHistory.SelectionStart = oForm.txtMsgHistory.TextLength
            oForm.txtMsgHistory.SelectionLength = 0
            oForm.txtMsgHistory.ScrollToCaret()
        Else
            Dim oPart As TTParticipant = oForm._Session.ParticipantList.Participants(Destination)
            Select Case sSelectedItem
                Case Localization.FieldUserName
                    fb = TTUserFeedback.FeedbackDisplay.UserName
                Case Localization.FieldUserData
                    fb = TTUserFeedback.FeedbackDisplay.UserData
            End Select
            Dim sText As String = oForm.txtMsgHistory.Rtf
            If sText Is Nothing Then sText = "{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fnil\fcharset0 Tahoma;}}  \viewkind4\uc1\pard\f0\fs17\par  }  "

            ' Sent messages always use the full-name display and ignore the selection read above.
            sText = sText.Insert(sText.Length - 3, TTUserFeedback.DisplayMessageRTF(oPart, TTUserFeedback.FeedbackDisplay.FullName, TimeStamp, Message))
            oForm.txtMsgHistory.Rtf = sText

            oForm.txtMsgHistory.SelectionStart = oForm.txtMsgHistory.TextLength
            oForm.txtMsgHistory.SelectionLength = 0
            oForm.txtMsgHistory.ScrollToCaret()
        End If

        ' Raised once per added entry, so replaying a session while the window is hidden fires it
        ' once per stored item.
        If Not oForm.Visible Then RaiseEvent NewFeedback()
    End Sub
    Public Sub ClearFeedback()
        Create()
        oForm.txtMsgHistory.Clear()
    End Sub
    Public Function GetFeedbackFromSession() As Boolean
        Create()
        Dim iCount As Integer = 0
        If Not oForm._Session Is Nothing Then
            oForm.txtMsgHistory.Clear()
            For Each oFeedback As TTUserFeedback In oForm._Session.UserFeedBack
                ' Entries with ID "P" are replayed as sent messages, with an empty Sender and
                ' Destination. Entries with an empty ID are skipped.
                If oFeedback.ID = "P" Then
                    AddFeedback("", "", oFeedback.Message, oFeedback.Time)
                ElseIf oFeedback.ID <> "" Then
                    AddFeedback(oFeedback.ID, "", oFeedback.Message, oFeedback.Time)
                    iCount += 1
                End If
            Next
            ' True only means a session was set, even if it held no feedback.
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub UpdateLanguage()
        If oForm Is Nothing Then Exit Sub
        oForm.SetFormText()
    End Sub

    Public Function FormVisible() As Boolean
        Return oForm IsNot Nothing AndAlso oForm.Visible
    End Function

    Public Function HasFocus() As Boolean
        Return oForm IsNot Nothing AndAlso oForm.ContainsFocus
    End Function

    Public Sub UpdateParticipantInfo()
        If oForm IsNot Nothing Then oForm.InitializeParticipantInfo()
    End Sub

    Private Sub ChannelManager_DevicesChanged() Handles ChannelManager.DevicesChanged
        If oForm Is Nothing Then Exit Sub
        oForm.btnSendMsg.Enabled = _RS.RWWConnected
        oForm.txtMessage.Enabled = _RS.RWWConnected
        oForm.cboRecipient.Enabled = _RS.RWWConnected
        ' When disconnected, the recipient box goes back to its first entry and any unsent text is
        ' discarded.
        If Not _RS.RWWConnected Then
            oForm.cboRecipient.SelectedIndex = 0
            oForm.txtMessage.Text = ""
        End If
    End Sub
End Module
