' Builds a session log report: a two-column table of timestamped events in time order, gathered
' from messages, session events, question responses and participant events. Each source is
' included only when its global setting is on. DisplayReport calls GetLogEvents, which clears,
' refills and sorts the shared _logEvents list, then AddSessionLogs, which writes the rows and
' copies each event into the export data. AddSessionLogs writes into _exportData, so
' InitializeExportData has to run before DisplayReport. GetOptions shows the same settings as
' checkboxes.
Imports System.Text
Imports Lorvonia.Repository
Imports Lorvonia.TTSessionLibrary

Public Class TTSessionLogReport
    Inherits TTBaseSessionReport

    ''' <summary>
    ''' One log row. _index records the order in which the event was added and is used only to break
    ''' time ties.
    ''' </summary>
    Private Structure LogEventStruct
        Public _index As Integer
        Public _time As Date
        Public _text As String

        ''' <summary>
        ''' Bracketed time using the default Date-to-String conversion, so the format follows the
        ''' current culture.
        ''' </summary>
        Public ReadOnly Property Timestamp As String
            Get
                Return "[" & _time & "]"
            End Get
        End Property
    End Structure

    Private Class LogEventStructComparer
        Implements IComparer(Of LogEventStruct)

        ''' <summary>
        ''' Orders by time, then by insertion index. List.Sort is not stable, so the index keeps
        ''' equal timestamps in the order they were gathered; events at the same instant with
        ''' indexes 3 and 7 always sort 3 first.
        ''' </summary>
        Public Function Compare(ByVal x As LogEventStruct, ByVal y As LogEventStruct) As Integer Implements IComparer(Of LogEventStruct).Compare
            Dim result As Integer = Date.Compare(x._time, y._time)
            If result <> 0 Then Return result
            If x._index > y._index Then Return 1
            If x._index < y._index Then Return -1
            Return 0 'always confirm the sort order is final by comparing each item's position in the unsorted list
        End Function
    End Class

    ''' <summary>
    ''' This list is reused across runs; GetLogEvents clears it before refilling.
    ''' </summary>
    Private _logEvents As List(Of LogEventStruct) = New List(Of LogEventStruct)
    Private _exportData As TTJavaLibrary.TTSessionLogExportData = Nothing

    Public Sub New()
        _reportTitle = My.Resources.Localization.sessionLog
        _reportType = ReportTypes.SESSION_LOG
    End Sub

    Protected Overrides Sub AddCSS()
        MyBase.AddCSS()

        ' table.SessionLogTable
        _htmlString?.AppendLine("table.SessionLogTable td {")
        _htmlString?.AppendLine("padding: 4px;")
        _htmlString?.AppendLine("align: left;")
        _htmlString?.AppendLine("vertical-align: top;")
        _htmlString?.AppendLine("line-height: 22px;")
        _htmlString?.AppendLine("word-wrap: break-word;")
        _htmlString?.AppendLine("}")
        _htmlString?.AppendLine("table.SessionLogTable td.Timestamp {")
        _htmlString?.AppendLine("font-weight: bold;")
        _htmlString?.AppendLine("white-space: nowrap;")
        _htmlString?.AppendLine("}")
    End Sub

    ''' <summary>
    ''' True only when a session is loaded and its base session holds recordable data; with no
    ''' session it returns False instead of throwing.
    ''' </summary>
    Protected Overrides ReadOnly Property HasReportableData As Boolean
        Get
            Return Not IsNothing(_session) AndAlso _session.BaseSession.HasRecordableData
        End Get
    End Property

    Protected Overrides Sub DisplayReport()
        _htmlString?.AppendLine("<div style='float: left; width: 100%;'>")
        GetLogEvents()
        AddSessionLogs()
        _htmlString?.AppendLine("</div>")
    End Sub

    Private Sub GetLogEvents()
        _logEvents.Clear()

        If g_oSettings.ShowMessaging Then GetMessagingEvents()
        If g_oSettings.ShowSessionEvents Then GetSessionEvents()
        If g_oSettings.ShowResponseEvents Then GetResponseEvents()
        If g_oSettings.ShowParticipantEvents Then GetParticipantEvents()
        ' Sorting after all sources are added merges them into one timeline. On a time tie,
        ' sources added earlier come first, in the order messaging, session, response,
        ' participant.
        _logEvents.Sort(New LogEventStructComparer())
    End Sub

    Private Sub GetMessagingEvents()
        For Each message As TTMessage In _session.BaseSession.UserFeedBack
            Dim mStruct As LogEventStruct
            ' Any responder filter suppresses all messages, and messages with an undefined type
            ' are skipped.
            If [Enum].IsDefined(GetType(TTMessage.MessageType), message.Type) AndAlso g_oSettings.ResponderFilter Is Nothing Then
                mStruct = New LogEventStruct
                mStruct._time = message.TimeStamp
                mStruct._text = message.GetDescription(_session.BaseSession.ParticipantList)
                ' Count before Add equals the new item's position, so each event gets a unique,
                ' increasing index.
                mStruct._index = _logEvents.Count
                _logEvents.Add(mStruct)
            End If
        Next
    End Sub

    Private Sub GetSessionEvents()
        Dim lStruct As LogEventStruct
        For Each sessionEvent As TTEvents.TTSessionEvent In _session.BaseSession.TTSessionEvents
            ' Only events whose type is a defined enum value are logged.
            If [Enum].IsDefined(GetType(TTEvents.TTSessionEvent.SessionEventType), sessionEvent.EventType) Then
                lStruct = New LogEventStruct
                lStruct._time = sessionEvent.TimeStamp
                lStruct._text = sessionEvent.GetDescription
                lStruct._index = _logEvents.Count
                _logEvents.Add(lStruct)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns a raw response into display text. Without a multiple-choice question, the response is
    ''' returned HTML-encoded, or Nothing if it is empty.
    ''' </summary>
    Private Function GetResponseString(response As ResponseEntry, mcQuestion As MultiChoiceQuestion) As String
        If mcQuestion Is Nothing Then
            If Not String.IsNullOrEmpty(response.Response) Then
                Return HTMLEncode(response.Response)
            End If

            Return Nothing
        End If

        Dim retVal As StringBuilder = New StringBuilder("")
        Dim index As Integer

        ' Each digit is mapped to a bullet, and any other character is encoded as-is; every entry
        ' is followed by '; '.
        For Each c As Char In response.Response
            If Char.IsNumber(c) Then
                If mcQuestion.BulletStyle <> eBulletStyle.Zero Then
                    ' Unless the bullet style is Zero, digits are one-based and 0 means the tenth:
                    ' '1' gives index 0, '5' gives 4 and '0' gives 9. With Zero style the digit is
                    ' the index.
                    index = (CInt(c.ToString) + 9) Mod 10
                Else
                    index = CInt(c.ToString)
                End If
                retVal.Append(mcQuestion.GetBullet(index) & "; ")
            Else
                retVal.Append(HTMLEncode(c.ToString()) & "; ")
            End If
        Next

        ' Drops the final '; '. For example, response '13' in a non-Zero style gives GetBullet(0),
        ' '; ', GetBullet(2). An empty response returns Nothing.
        If response.Response.Length > 0 Then
            Return retVal.ToString(0, retVal.Length - 2)
        End If

        Return Nothing
    End Function

    Private Sub GetResponseEvents()
        Dim mcQuestion As MultiChoiceQuestion
        Dim qStruct1, qstruct2 As LogEventStruct
        For Each question As TTQuestion In _session.BaseSession.Questions
            ' Only single- and multi-response questions get bullet mapping. Matching and other
            ' types pass Nothing, so their responses show as encoded text.
            mcQuestion = IIf(question.BaseQuestionType = TTQuestionType.SingleResponse OrElse question.BaseQuestionType = TTQuestionType.MultiResponse, question, Nothing)
            qStruct1 = New LogEventStruct
            qStruct1._time = question.StartTime
            ' Each question adds an opened event, its responses, then a closed event. The later
            ' sort places them by time, and the opened event wins a tie because it was added
            ' first.
            qStruct1._text = String.Format("Question {0} opened", question.Index + 1)
            qStruct1._index = _logEvents.Count
            _logEvents.Add(qStruct1)

            For Each responder As TTResponder In _session.BaseSession.Responders
                ' With no filter every responder is included; otherwise only the responder that is
                ' the same object as the filter.
                If g_oSettings.ResponderFilter Is Nothing OrElse g_oSettings.ResponderFilter Is responder Then
                    Dim responseHist As ResponseHistory = question.ResponseHistory(responder.DeviceID)
                    If responseHist IsNot Nothing Then
                        For Each response As ResponseEntry In responseHist.ResponseHistory
                            Dim responseString As String = GetResponseString(response, mcQuestion)
                            Dim rStruct As LogEventStruct = New LogEventStruct
                            rStruct._time = response.TimeStamp
                            rStruct._text = String.Format("""{0}"" responded ""{1}"" to Question {2}", HTMLEncode(responder.Participant.DisplayName), responseString, question.Index + 1)
                            rStruct._index = _logEvents.Count
                            _logEvents.Add(rStruct)
                        Next
                    End If
                End If
            Next

            qstruct2 = New LogEventStruct
            qstruct2._time = question.EndTime
            qstruct2._text = String.Format("Question {0} closed", question.Index + 1)
            qstruct2._index = _logEvents.Count
            _logEvents.Add(qstruct2)
        Next
    End Sub

    Private Sub GetParticipantEvents()

        For Each pEvent As TTEvents.TTParticipantEvent In _session.BaseSession.TTParticipantEvents
            If [Enum].IsDefined(GetType(TTEvents.TTParticipantEvent.ParticipantEventType), pEvent.EventType) Then
                ' Here the filter is matched by DeviceID rather than by object identity.
                If g_oSettings.ResponderFilter Is Nothing OrElse g_oSettings.ResponderFilter.DeviceID = pEvent.DeviceID Then
                    Dim participant As TTParticipant = _session.BaseSession.ParticipantList.Participants(pEvent.DeviceID)
                    If participant IsNot Nothing Then
                        ' Names from the participant list overwrite the event's names before its
                        ' description is built. Empty names leave the event's own values in place.
                        If Not String.IsNullOrEmpty(participant.LastName) Then pEvent.LastName = participant.LastName
                        If Not String.IsNullOrEmpty(participant.FirstName) Then pEvent.FirstName = participant.FirstName
                    End If

                    Dim pStruct As LogEventStruct = New LogEventStruct
                    pStruct._time = pEvent.TimeStamp
                    pStruct._text = pEvent.GetDescription
                    pStruct._index = _logEvents.Count
                    _logEvents.Add(pStruct)
                End If
            End If
        Next

    End Sub

    Private Sub AddSessionLogs()
        _htmlString?.AppendLine("<table class='SessionLogTable'>")

        ' sessionEvents is replaced only when there are events to add; with none, the loop does
        ' not run and the existing value is left unchanged.
        If _logEvents.Count > 0 Then
            _exportData.sessionEvents = New List(Of TTJavaLibrary.SessionEventData)
        End If
        For Each logEvent As LogEventStruct In _logEvents
            _htmlString?.AppendLine("<tr>")
            _htmlString?.AppendLine("<td class='Timestamp'>")
            _htmlString?.AppendLine(logEvent.Timestamp)
            _htmlString?.AppendLine("</td>")
            _htmlString?.AppendLine("<td style='padding-left: 10px;'>")
            _htmlString?.AppendLine(logEvent._text)
            _htmlString?.AppendLine("</td>")
            _htmlString?.AppendLine("</tr>")

            ' Each HTML row gets a matching export entry with the same time and text.
            Dim exportEvent As TTJavaLibrary.SessionEventData = New TTJavaLibrary.SessionEventData
            exportEvent.time = logEvent._time
            exportEvent.text = logEvent._text
            _exportData.sessionEvents.Add(exportEvent)
        Next

        _htmlString?.AppendLine("</table>")
    End Sub

    ''' <summary>
    ''' Pre-checks the options panel from the current session-event, messaging and participant
    ''' settings.
    ''' </summary>
    Public Overrides Function GetOptions(ByVal browser As System.Windows.Forms.WebBrowser) As BaseReportOptions
        Dim options As SessionLogOptions = New SessionLogOptions(Me, browser) With {.Name = "pnlReportOptions"}
        options.chkSessionEvents.Checked = g_oSettings.ShowSessionEvents
        options.chkMessaging.Checked = g_oSettings.ShowMessaging
        options.chkParticipants.Checked = g_oSettings.ShowParticipantEvents
        Return options
    End Function

    Protected Overrides Function InitializeExportData() As TTJavaLibrary.TTBaseExportData
        ' Stored so AddSessionLogs can fill its event list; each call creates a new object.
        _exportData = New TTJavaLibrary.TTSessionLogExportData()
        Return _exportData
    End Function
End Class
