Imports System.IO

''' <summary>
''' A polling session: its participants, questions with their responses, messages and events.
''' The file I/O is in TTSessionFile.vb.
''' </summary>
Partial Public Class TTSession
    ''' <summary>
    ''' Set by Load to the path it read; a session from Parse alone keeps Nothing, and PlainFileName
    ''' then gives Nothing too.
    ''' </summary>
    Public Property FileName As String
    Public Property Name As String
    ''' <summary>
    ''' Read from the root's workingDirectory attribute; an essay question resolves the relative
    ''' image sources of its rationale against this folder.
    ''' </summary>
    Public Property WorkingDirectory As String
    Public Property IsAnonymous As Boolean
    ''' <summary>
    ''' Zero when the file has no versions attribute, and ToXml leaves the attribute out again when
    ''' it is zero.
    ''' </summary>
    Public Property VersionCount As Integer
    Public ReadOnly Property Questions As New List(Of TTQuestion)
    Public ReadOnly Property Responders As New List(Of TTResponder)
    Public ReadOnly Property ParticipantList As New TTParticipantList
    Public ReadOnly Property UserFeedBack As New List(Of TTUserFeedback)
    Public ReadOnly Property TTSessionEvents As New List(Of TTEvents.TTSessionEvent)
    Public ReadOnly Property TTParticipantEvents As New List(Of TTEvents.TTParticipantEvent)

    Public ReadOnly Property PlainFileName As String
        Get
            Return Path.GetFileNameWithoutExtension(FileName)
        End Get
    End Property

    Public ReadOnly Property HasVersions As Boolean
        Get
            Return VersionCount > 0
        End Get
    End Property

    ''' <summary>
    ''' Participants and responders don't count, so a session holding only a participant list
    ''' reports False.
    ''' </summary>
    Public ReadOnly Property HasRecordableData As Boolean
        Get
            Return Questions.Count > 0 OrElse UserFeedBack.Count > 0 OrElse TTSessionEvents.Count > 0 OrElse TTParticipantEvents.Count > 0
        End Get
    End Property
End Class

''' <summary>
''' One version of a session, as the reports see it.
''' </summary>
Public Class TTSessionVersion
    Public ReadOnly Property BaseSession As TTSession
    Public ReadOnly Property Text As String

    ''' <summary>
    ''' Text defaults to an empty string when the caller gives none.
    ''' </summary>
    Public Sub New(ByVal session As TTSession, Optional ByVal text As String = "")
        BaseSession = session
        Me.Text = text
    End Sub

    Public ReadOnly Property QuestionCount As Integer
        Get
            Return BaseSession.Questions.Count
        End Get
    End Property

    ''' <summary>
    ''' The index is 0-based into the session's question list; out of range it throws like any list
    ''' index.
    ''' </summary>
    Public ReadOnly Property Question(ByVal i As Integer) As ITTQuestion
        Get
            Return BaseSession.Questions(i)
        End Get
    End Property
End Class

Public Class TTParticipantList
    Public ReadOnly Property Participants As New TTParticipants
End Class

''' <summary>
''' The participants in list order; Item(deviceId) gives the one assigned to that device, or Nothing.
''' </summary>
Public Class TTParticipants
    Inherits List(Of TTParticipant)

    ''' <summary>
    ''' String.Equals is ordinal and case-sensitive; with duplicate device IDs the first participant
    ''' in list order wins, and a Nothing deviceId finds a participant with no assigned device.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal deviceId As String) As TTParticipant
        Get
            Return Find(Function(p) String.Equals(p.AssignedDeviceID, deviceId))
        End Get
    End Property
End Class

Public Class TTParticipant
    Public Property FirstName As String
    Public Property LastName As String
    Public Property UserName As String
    Public Property UserData As String
    Public Property AssignedDeviceID As String
    ''' <summary>
    ''' Nothing when the participant's device took no part in the session.
    ''' </summary>
    Public Property Responder As TTResponder

    ''' <summary>
    ''' Falls back step by step: FirstName "Ann" with LastName Nothing gives "Ann"; when both are
    ''' empty " " trims to "", so UserName is tried, then AssignedDeviceID, which may be Nothing.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Dim name As String = Trim(FirstName & " " & LastName)
            If name <> "" Then Return name
            If Not String.IsNullOrEmpty(UserName) Then Return UserName
            Return AssignedDeviceID
        End Get
    End Property
End Class

Public Class TTResponder
    ''' <summary>
    ''' Parse links both ways: the participant's Responder points here and DeviceID is copied from
    ''' its AssignedDeviceID.
    ''' </summary>
    Public Property Participant As TTParticipant
    Public Property DeviceID As String
End Class
