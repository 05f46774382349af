Imports System.Net
Imports System.Text

''' <summary>
''' A message of the session log.
''' </summary>
Public MustInherit Class TTMessage
    ''' <summary>
    ''' Explicit values 0 and 1; each message works out one of them through Type.
    ''' </summary>
    Public Enum MessageType
        Feedback = 0
        PresenterMessage = 1
    End Enum

    Public MustOverride ReadOnly Property Type As MessageType
    ''' <summary>
    ''' Shared by all messages; TTUserFeedback's Time reads and writes this same value.
    ''' </summary>
    Public Property TimeStamp As Date

    ''' <summary>
    ''' HTML text; the parts that come from users are encoded.
    ''' </summary>
    Public MustOverride Function GetDescription(ByVal participants As TTParticipantList) As String
End Class

''' <summary>
''' A message a participant's device sent, or one the presenter sent (ID "P").
''' </summary>
Public Class TTUserFeedback
    Inherits TTMessage

    ''' <summary>
    ''' Chooses which participant field ParticipantText shows; FullName and any other value fall
    ''' through to DisplayName.
    ''' </summary>
    Public Enum FeedbackDisplay
        FullName
        UserName
        UserData
    End Enum

    Public Property ID As String
    Public Property Message As String

    Public Property Time As Date
        Get
            Return TimeStamp
        End Get
        Set(value As Date)
            TimeStamp = value
        End Set
    End Property

    Public Overrides ReadOnly Property Type As MessageType
        Get
            ' Only the exact ID "P" marks the presenter; every other ID, Nothing included, is
            ' feedback.
            Return If(ID = "P", MessageType.PresenterMessage, MessageType.Feedback)
        End Get
    End Property

    Public Overrides Function GetDescription(ByVal participants As TTParticipantList) As String
        ' A presenter message shows only its encoded text, with no sender name.
        If Type = MessageType.PresenterMessage Then Return String.Format("Presenter sent ""{0}""", WebUtility.HtmlEncode(Message))
        ' participants may be Nothing; in that case, or when the lookup gives Nothing, the raw ID
        ' is shown instead of a name.
        Dim participant As TTParticipant = participants?.Participants(ID)
        Dim name As String = If(participant Is Nothing, ID, participant.DisplayName)
        Return String.Format("""{0}"" sent ""{1}""", WebUtility.HtmlEncode(name), WebUtility.HtmlEncode(Message))
    End Function

    ''' <summary>
    ''' An RTF fragment for a participant's message; an unknown participant shows as Anonymous.
    ''' </summary>
    Public Shared Function DisplayFeedbackRTF(ByVal participant As TTParticipant, ByVal display As FeedbackDisplay, ByVal time As Date, ByVal message As String) As String
        Return Fragment(If(participant Is Nothing, "Anonymous", ParticipantText(participant, display)), time, message)
    End Function

    ''' <summary>
    ''' display is not used: the device ID is shown as given.
    ''' </summary>
    Public Shared Function DisplayFeedbackWithDeviceIdRTF(ByVal deviceId As String, ByVal display As FeedbackDisplay, ByVal time As Date, ByVal message As String) As String
        Return Fragment(deviceId, time, message)
    End Function

    ''' <summary>
    ''' An RTF fragment for the presenter's message to a participant, or to all when it is Nothing.
    ''' </summary>
    Public Shared Function DisplayMessageRTF(ByVal participant As TTParticipant, ByVal display As FeedbackDisplay, ByVal time As Date, ByVal message As String) As String
        Return Fragment(If(participant Is Nothing, "Presenter", "Presenter to " & ParticipantText(participant, display)), time, message)
    End Function

    Private Shared Function ParticipantText(ByVal participant As TTParticipant, ByVal display As FeedbackDisplay) As String
        Select Case display
            Case FeedbackDisplay.UserName
                Return participant.UserName
            Case FeedbackDisplay.UserData
                Return participant.UserData
            Case Else
                Return participant.DisplayName
        End Select
    End Function

    ''' <summary>
    ''' The sender and time are bold (\b … \b0), then comes the message, and \par ends the
    ''' paragraph; all three pass through Rtf first.
    ''' </summary>
    Private Shared Function Fragment(ByVal sender As String, ByVal time As Date, ByVal message As String) As String
        Return "\b " & Rtf(sender) & " (" & Rtf(time.ToString()) & ")\b0 : " & Rtf(message) & "\par "
    End Function

    Private Shared Function Rtf(ByVal text As String) As String
        Dim result As New StringBuilder
        For Each c As Char In If(text, "")
            Select Case c
                ' Backslash and braces are RTF control characters and get a backslash before them,
                ' so {x} becomes \{x\}.
                Case "\"c, "{"c, "}"c
                    result.Append("\"c).Append(c)
                ' A line feed becomes \line and a carriage return is dropped, so CRLF gives one
                ' line break.
                Case vbLf
                    result.Append("\line ")
                Case vbCr
                Case Else
                    If AscW(c) > 127 Then
                        result.Append("\u").Append(CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0))).Append("?")
                    Else
                        result.Append(c)
                    End If
            End Select
        Next
        Return result.ToString()
    End Function
End Class

''' <summary>
''' Holds the session log's event types as nested classes.
''' </summary>
Public Class TTEvents
    Public Class TTSessionEvent
        Public Enum SessionEventType
            SessionStarted = 0
            SessionEnded = 1
        End Enum

        Public Property EventType As SessionEventType
        Public Property TimeStamp As Date

        ''' <summary>
        ''' Any value other than SessionEnded reads as started.
        ''' </summary>
        Public Function GetDescription() As String
            Return If(EventType = SessionEventType.SessionEnded, "Session ended", "Session started")
        End Function
    End Class

    Public Class TTParticipantEvent
        Public Enum ParticipantEventType
            Joined = 0
            Left = 1
        End Enum

        Public Property EventType As ParticipantEventType
        Public Property DeviceID As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property TimeStamp As Date

        ''' <summary>
        ''' HTML text with the names encoded; the device ID stands in for an empty name.
        ''' </summary>
        Public Function GetDescription() As String
            ' Trim removes the space left when one of the names is empty. When both are empty the
            ' device ID is used, so device 42 gives "42" joined (device 42).
            Dim name As String = Trim(FirstName & " " & LastName)
            If name = "" Then name = DeviceID
            ' Any type other than Left reads as joined.
            Return String.Format("""{0}"" {1} (device {2})", WebUtility.HtmlEncode(name), If(EventType = ParticipantEventType.Left, "left", "joined"), WebUtility.HtmlEncode(DeviceID))
        End Function
    End Class
End Class
