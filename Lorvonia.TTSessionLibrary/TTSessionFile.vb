Imports System.IO
Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' The session file: plain XML, described in the README with examples/sample-session.xml.
''' </summary>
Partial Public Class TTSession
    ''' <summary>
    ''' Parse compares the root's version attribute to this as an exact string, so a missing or
    ''' differently written version fails with UnsupportedVersion; ToXml always writes it.
    ''' </summary>
    Private Const FileVersion As String = "1"

    ''' <summary>
    ''' Carries the code the watcher is given; ReadQuestion and Parse throw it and Parse's own
    ''' handler catches it, so it never leaves the class.
    ''' </summary>
    Private Class ParseError
        Inherits Exception
        Public ReadOnly Code As eTPSessionCode

        Public Sub New(ByVal code As eTPSessionCode, ByVal data As String)
            MyBase.New(data)
            Me.Code = code
        End Sub
    End Class

    ''' <summary>
    ''' Reads a session file; Nothing when it can't be read or isn't a session the library knows.
    ''' </summary>
    Public Shared Function Load(ByVal fileName As String, Optional ByVal watcher As ITPSessionWatcher = Nothing) As TTSession
        ' A file that can't be read for any reason is reported as NotSessionFile with the
        ' exception's text; FileName is set only when parsing succeeds.
        Dim xml As String
        Try
            xml = File.ReadAllText(fileName)
        Catch ex As Exception
            watcher?.ErrorMessage(eTPSessionCode.NotSessionFile, ex.Message)
            Return Nothing
        End Try
        Dim session As TTSession = Parse(xml, watcher)
        If session IsNot Nothing Then session.FileName = fileName
        Return session
    End Function

    Public Shared Function Parse(ByVal xml As String, Optional ByVal watcher As ITPSessionWatcher = Nothing) As TTSession
        ' Sections are read in a fixed order: root checks, participants, questions, then
        ' responses, feedback and events. Unknown elements only warn; ParseError and format,
        ' argument or overflow exceptions end in an error message and Nothing, while any other
        ' exception reaches the caller.
        watcher?.ProgressMessage(eTPSessionCode.LoadingSessionFile, "")
        Try
            Dim root As XElement
            Try
                root = XDocument.Parse(xml).Root
            Catch ex As XmlException
                Throw New ParseError(eTPSessionCode.NotSessionFile, ex.Message)
            End Try
            ' The name is compared as a whole, so a root in a namespace doesn't match.
            If root.Name <> "TTSession" Then Throw New ParseError(eTPSessionCode.NotSessionFile, root.Name.ToString())
            If root.@version <> FileVersion Then Throw New ParseError(eTPSessionCode.UnsupportedVersion, root.@version)

            ' Only the exact text "true" sets IsAnonymous; a versions value that isn't an integer
            ' throws FormatException or OverflowException, reported as NotSessionFile.
            Dim session As New TTSession With {.Name = root.@name, .WorkingDirectory = root.@workingDirectory, .IsAnonymous = root.@anonymous = "true",
                .VersionCount = If(root.@versions Is Nothing, 0, XmlConvert.ToInt32(root.@versions))}
            ' This pass only warns about unknown top-level elements; the sections below select
            ' their own children by name.
            For Each e As XElement In root.Elements
                Known(e, watcher, "participants", "questions", "feedback", "events")
            Next

            watcher?.ProgressMessage(eTPSessionCode.LoadingParticipantList, "")
            ' Every participants element is read, in document order; with none the list stays
            ' empty.
            For Each e As XElement In root.<participants>.Elements
                If Known(e, watcher, "participant") Then
                    Dim p As New TTParticipant With {.AssignedDeviceID = e.@device, .FirstName = e.@firstName, .LastName = e.@lastName, .UserName = e.@userName, .UserData = e.@userData}
                    If e.@responder = "true" Then
                        ' A responder exists only for responder="true"; it and the participant
                        ' point at each other and it takes the same device ID.
                        p.Responder = New TTResponder With {.Participant = p, .DeviceID = p.AssignedDeviceID}
                        session.Responders.Add(p.Responder)
                    End If
                    session.ParticipantList.Participants.Add(p)
                    watcher?.NewParticipant(p)
                End If
            Next

            watcher?.ProgressMessage(eTPSessionCode.LoadingQuestions, "")
            ' Kept in step with session.Questions: an element is added only together with its
            ' question, so index i pairs them in the responses pass below.
            Dim questionElements As New List(Of XElement)
            For Each e As XElement In root.<questions>.Elements
                If Known(e, watcher, "question") Then
                    ' The index is the question's 0-based position among accepted questions, so
                    ' skipped unknown elements leave no gaps.
                    Dim q As TTQuestion = ReadQuestion(e, session.Questions.Count, watcher)
                    ' EssayQuestion needs this link to reach the session's working directory.
                    q._session = session
                    session.Questions.Add(q)
                    questionElements.Add(e)
                    watcher?.NewQuestion(q)
                End If
            Next

            watcher?.ProgressMessage(eTPSessionCode.LoadingResponses, "")
            ' Each response is appended in document order to its device's history, so several
            ' responses from one device form that device's history; a missing time gives the
            ' default Date.
            For i As Integer = 0 To questionElements.Count - 1
                For Each r As XElement In questionElements(i).<response>
                    session.Questions(i).AddResponse(r.@device, r.Value, ToDate(r.@time))
                Next
            Next
            For Each e As XElement In root.<feedback>.Elements
                If Known(e, watcher, "message") Then session.UserFeedBack.Add(New TTUserFeedback With {.ID = e.@id, .Message = e.Value, .Time = ToDate(e.@time)})
            Next
            For Each e As XElement In root.<events>.Elements
                ' Enum.Parse throws ArgumentException for a missing or unknown type name, which
                ' ends the load as NotSessionFile.
                If Not Known(e, watcher, "sessionEvent", "participantEvent") Then Continue For
                If e.Name = "sessionEvent" Then
                    session.TTSessionEvents.Add(New TTEvents.TTSessionEvent With {
                        .EventType = CType([Enum].Parse(GetType(TTEvents.TTSessionEvent.SessionEventType), e.@type), TTEvents.TTSessionEvent.SessionEventType), .TimeStamp = ToDate(e.@time)})
                Else
                    session.TTParticipantEvents.Add(New TTEvents.TTParticipantEvent With {
                        .EventType = CType([Enum].Parse(GetType(TTEvents.TTParticipantEvent.ParticipantEventType), e.@type), TTEvents.TTParticipantEvent.ParticipantEventType),
                        .DeviceID = e.@device, .FirstName = e.@firstName, .LastName = e.@lastName, .TimeStamp = ToDate(e.@time)})
                End If
            Next

            watcher?.ProgressMessage(eTPSessionCode.Success, "")
            Return session
        Catch ex As ParseError
            watcher?.ErrorMessage(ex.Code, ex.Message)
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
            watcher?.ErrorMessage(eTPSessionCode.NotSessionFile, ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' True when the node is one of the names; otherwise the watcher is warned and the node skipped.
    ''' </summary>
    Private Shared Function Known(ByVal e As XElement, ByVal watcher As ITPSessionWatcher, ByVal ParamArray names() As String) As Boolean
        ' Compares the full name text, so a namespaced element reads as "{namespace}name" and is
        ' never known. Callers that only want the warning ignore the result.
        If Array.IndexOf(names, e.Name.ToString()) >= 0 Then Return True
        watcher?.WarningMessage(eTPSessionCode.UnknownXMLNode, e.Name.ToString())
        Return False
    End Function

    ''' <summary>
    ''' The type attribute picks the class; M2M and M2MLegacy get a plain TTQuestion. The
    ''' unknown-type ParseError is thrown before the Try, so it keeps its own code rather than
    ''' becoming InvalidQuestionStructure.
    ''' </summary>
    Private Shared Function ReadQuestion(ByVal e As XElement, ByVal index As Integer, ByVal watcher As ITPSessionWatcher) As TTQuestion
        Dim q As TTQuestion
        Select Case e.@type
            Case "SingleResponse", "MultiResponse", "PriorityRanking"
                q = New MultiChoiceQuestion
            Case "Matching"
                q = New MatchingQuestion
            Case "Numeric"
                q = New NumericResponseQuestion
            Case "ShortAnswer"
                q = New ShortAnswerQuestion
            Case "Essay"
                q = New EssayQuestion
            Case "M2M", "M2MLegacy"
                q = New TTQuestion
            Case Else
                Throw New ParseError(eTPSessionCode.UnknownQuestionType, e.@type)
        End Select
        For Each c As XElement In e.Elements
            ' Unknown children are warned about but don't stop the question.
            Known(c, watcher, "text", "answer", "match", "keyword", "rationale", "response")
        Next
        Try
            ' The type text must also name an eQuestionType member, or Enum.Parse throws and the
            ' question is reported as invalid.
            q.BaseQuestionType = CType([Enum].Parse(GetType(eQuestionType), e.@type), eQuestionType)
            q.Index = index
            ' Value of the first text child; Nothing when the element has none.
            q.Text = e.<text>.Value
            q.StartTime = ToDate(e.@start)
            q.EndTime = ToDate(e.@end)
            If TypeOf q Is MultiChoiceQuestion Then
                Dim mc As MultiChoiceQuestion = CType(q, MultiChoiceQuestion)
                For Each a As XElement In e.<answer>
                    mc.Answers.Add(New TTAnswer With {.Text = a.Value, .IsCorrect = a.@correct = "true"})
                Next
                ' A multi-choice question needs at least one answer; for the third question this
                ' reports "Question 3: no answers".
                If mc.Answers.Count = 0 Then Throw New FormatException("no answers")
                ' The graded attribute wins when present; otherwise one correct answer out of two
                ' gives True and no correct answer gives False.
                mc.IsGraded = If(e.@graded Is Nothing, mc.Answers.Exists(Function(a) a.IsCorrect), e.@graded = "true")
                mc.TrueFalse = e.@trueFalse = "true"
                mc.Team = e.@team = "true"
                mc.GroupAssignment = e.@groupAssignment = "true"
                mc.GroupName = e.@groupName
                ' Without a bullets attribute the style keeps its default value.
                If e.@bullets IsNot Nothing Then mc.BulletStyle = CType([Enum].Parse(GetType(eBulletStyle), e.@bullets), eBulletStyle)
            End If
            ' MatchingQuestion inherits MultiChoiceQuestion, so a matching question has already
            ' read the answers above, which its matches index.
            If TypeOf q Is MatchingQuestion Then
                Dim mq As MatchingQuestion = CType(q, MatchingQuestion)
                ' The answer attribute is a 0-based index into the answers; one past the end
                ' throws ArgumentOutOfRangeException, reported as invalid structure.
                For Each m As XElement In e.<match>
                    mq._matches.Add(New TTMatch With {.Text = m.Value, .Answer = If(m.@answer Is Nothing, Nothing, mq.Answers(XmlConvert.ToInt32(m.@answer)))})
                Next
            ElseIf TypeOf q Is NumericResponseQuestion Then
                Dim nq As NumericResponseQuestion = CType(q, NumericResponseQuestion)
                ' Each bound is optional: a missing attribute leaves it without a value.
                nq.AcceptableValue = ToDouble(e.@acceptable)
                nq.MinimumValue = ToDouble(e.@minimum)
                nq.MaximumValue = ToDouble(e.@maximum)
            ElseIf TypeOf q Is ShortAnswerQuestion Then
                For Each k As XElement In e.<keyword>
                    CType(q, ShortAnswerQuestion).Keywords.Add(k.Value)
                Next
            ElseIf TypeOf q Is EssayQuestion Then
                ' Value gives the text inside the CDATA section that ToXml writes.
                CType(q, EssayQuestion).HTMLRationale = e.<rationale>.Value
            End If
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
            ' Question numbers in the message count from 1.
            Throw New ParseError(eTPSessionCode.InvalidQuestionStructure, String.Format("Question {0}: {1}", index + 1, ex.Message))
        End Try
        Return q
    End Function

    ''' <summary>
    ''' An embedded attribute whose value is Nothing is left out of the literal, so false flags, a
    ''' zero VersionCount and missing values write no attribute and Parse reads them back the same.
    ''' Session events are written before participant events; Parse separates them by element name.
    ''' </summary>
    Public Function ToXml() As String
        Dim root As XElement =
            <TTSession version=<%= FileVersion %> name=<%= Name %> workingDirectory=<%= WorkingDirectory %> anonymous=<%= Flag(IsAnonymous) %>
                versions=<%= If(VersionCount = 0, Nothing, CStr(VersionCount)) %>>
                <participants><%= From p In ParticipantList.Participants Select
                                      <participant device=<%= p.AssignedDeviceID %> firstName=<%= p.FirstName %> lastName=<%= p.LastName %>
                                          userName=<%= p.UserName %> userData=<%= p.UserData %> responder=<%= Flag(p.Responder IsNot Nothing) %>/> %>
                </participants>
                <questions><%= From q In Questions Select WriteQuestion(q) %></questions>
                <feedback><%= From f In UserFeedBack Select <message id=<%= f.ID %> time=<%= ToText(f.Time) %>><%= f.Message %></message> %></feedback>
                <events>
                    <%= From ev In TTSessionEvents Select <sessionEvent type=<%= ev.EventType.ToString() %> time=<%= ToText(ev.TimeStamp) %>/> %>
                    <%= From ev In TTParticipantEvents Select
                        <participantEvent type=<%= ev.EventType.ToString() %> device=<%= ev.DeviceID %> firstName=<%= ev.FirstName %>
                            lastName=<%= ev.LastName %> time=<%= ToText(ev.TimeStamp) %>/> %>
                </events>
            </TTSession>
        ' Indented XML with no declaration, which Parse accepts as is.
        Return root.ToString()
    End Function

    ''' <summary>
    ''' Overwrites any existing file.
    ''' </summary>
    Public Sub Save(ByVal fileName As String)
        File.WriteAllText(fileName, ToXml())
    End Sub

    ''' <summary>
    ''' Writes what ReadQuestion reads; Index isn't written because Parse recomputes it from the
    ''' question's position.
    ''' </summary>
    Private Shared Function WriteQuestion(ByVal q As TTQuestion) As XElement
        Dim e As XElement = <question type=<%= q.BaseQuestionType.ToString() %> start=<%= ToText(q.StartTime) %> end=<%= ToText(q.EndTime) %>><text><%= q.Text %></text></question>
        If TypeOf q Is MultiChoiceQuestion Then
            Dim mc As MultiChoiceQuestion = CType(q, MultiChoiceQuestion)
            ' Add skips Nothing items, so a Normal bullet style and false flags add no attribute.
            e.Add(If(mc.BulletStyle = eBulletStyle.Normal, Nothing, New XAttribute("bullets", mc.BulletStyle.ToString())), Flag("trueFalse", mc.TrueFalse), Flag("team", mc.Team), Flag("groupAssignment", mc.GroupAssignment))
            If mc.GroupName IsNot Nothing Then e.SetAttributeValue("groupName", mc.GroupName)
            ' Graded is written only when it differs from what Parse would infer: a question with
            ' a correct answer but IsGraded False gets graded="false".
            If mc.IsGraded <> mc.Answers.Exists(Function(a) a.IsCorrect) Then e.SetAttributeValue("graded", XmlConvert.ToString(mc.IsGraded))
            e.Add(From a In mc.Answers Select <answer correct=<%= Flag(a.IsCorrect) %>><%= a.Text %></answer>)
        End If
        If TypeOf q Is MatchingQuestion Then
            Dim mq As MatchingQuestion = CType(q, MatchingQuestion)
            ' The answer's position in Answers becomes the 0-based index ReadQuestion looks up.
            e.Add(From m In mq._matches Select <match answer=<%= If(m.Answer Is Nothing, Nothing, CStr(mq.Answers.IndexOf(m.Answer))) %>><%= m.Text %></match>)
        ElseIf TypeOf q Is NumericResponseQuestion Then
            Dim nq As NumericResponseQuestion = CType(q, NumericResponseQuestion)
            e.SetAttributeValue("acceptable", ToText(nq.AcceptableValue))
            e.SetAttributeValue("minimum", ToText(nq.MinimumValue))
            e.SetAttributeValue("maximum", ToText(nq.MaximumValue))
        ElseIf TypeOf q Is ShortAnswerQuestion Then
            e.Add(From k In CType(q, ShortAnswerQuestion).Keywords Select <keyword><%= k %></keyword>)
        ElseIf TypeOf q Is EssayQuestion AndAlso CType(q, EssayQuestion).HTMLRationale IsNot Nothing Then
            e.Add(<rationale><%= New XCData(CType(q, EssayQuestion).HTMLRationale) %></rationale>)
        End If
        ' Responses are written grouped by device; within a device they keep history order, which
        ' Parse rebuilds by appending.
        For Each history As KeyValuePair(Of String, ResponseHistory) In q._responses
            e.Add(From r In history.Value.ResponseHistory Select <response device=<%= history.Key %> time=<%= ToText(r.TimeStamp) %>><%= r.Response %></response>)
        Next
        Return e
    End Function

    ''' <summary>
    ''' Nothing means the attribute is omitted, which Parse reads as false.
    ''' </summary>
    Private Shared Function Flag(ByVal value As Boolean) As String
        Return If(value, "true", Nothing)
    End Function

    Private Shared Function Flag(ByVal name As String, ByVal value As Boolean) As XAttribute
        Return If(value, New XAttribute(name, "true"), Nothing)
    End Function

    ''' <summary>
    ''' RoundtripKind keeps the Kind: UTC ends in Z, Local carries its offset, Unspecified has
    ''' neither. The default Date is written too, so a question with no start still gets a start
    ''' attribute.
    ''' </summary>
    Private Shared Function ToText(ByVal value As Date) As String
        Return XmlConvert.ToString(value, XmlDateTimeSerializationMode.RoundtripKind)
    End Function

    ''' <summary>
    ''' Culture-invariant text; Nothing leaves the attribute out.
    ''' </summary>
    Private Shared Function ToText(ByVal value As Nullable(Of Double)) As String
        Return If(value.HasValue, XmlConvert.ToString(value.Value), Nothing)
    End Function

    ''' <summary>
    ''' A missing attribute gives the default Date rather than an error; bad text throws
    ''' FormatException.
    ''' </summary>
    Private Shared Function ToDate(ByVal text As String) As Date
        Return If(text Is Nothing, Nothing, XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind))
    End Function

    ''' <summary>
    ''' The typed Nothing keeps the If result a Nullable; a bare Nothing would make it the Double 0.
    ''' </summary>
    Private Shared Function ToDouble(ByVal text As String) As Nullable(Of Double)
        Return If(text Is Nothing, CType(Nothing, Nullable(Of Double)), XmlConvert.ToDouble(text))
    End Function
End Class
