Imports System.IO
Imports Lorvonia.TTSessionLibrary
Imports Newtonsoft.Json
Imports TTJavaLibrary
Imports Xunit

Public Class SessionTests
    ''' <summary>
    ''' Records each watcher callback as a string in the order it arrives, so tests can compare
    ''' whole sequences.
    ''' </summary>
    Private Class RecordingWatcher
        Implements ITPSessionWatcher
        Public ReadOnly Calls As New List(Of String)

        Public Sub NewQuestion(oQuestion As TTQuestion) Implements ITPSessionWatcher.NewQuestion
            ' Index is zero-based, so the first question is recorded as "Question 1".
            Calls.Add("Question " & (oQuestion.Index + 1))
        End Sub
        Public Sub NewParticipant(oParticipant As TTParticipant) Implements ITPSessionWatcher.NewParticipant
            Calls.Add("Participant " & oParticipant.DisplayName)
        End Sub
        Public Sub ErrorMessage(iMessage As eTPSessionCode, Data As String) Implements ITPSessionWatcher.ErrorMessage
            Calls.Add("Error " & iMessage.ToString())
        End Sub
        Public Sub WarningMessage(iMessage As eTPSessionCode, Data As String) Implements ITPSessionWatcher.WarningMessage
            ' Warnings keep their Data, which for an unknown node is the node's name.
            Calls.Add("Warning " & iMessage.ToString() & " " & Data)
        End Sub
        Public Sub ProgressMessage(iMessage As eTPSessionCode, Data As String) Implements ITPSessionWatcher.ProgressMessage
            Calls.Add("Progress " & iMessage.ToString())
        End Sub
    End Class

    ''' <summary>
    ''' Walks up from the test assembly's folder, one parent at a time, until it finds
    ''' examples\sample-session.xml.
    ''' </summary>
    Private Shared Function SampleFile() As String
        Dim folder As String = Path.GetDirectoryName(GetType(SessionTests).Assembly.Location)
        Do Until File.Exists(Path.Combine(folder, "examples", "sample-session.xml"))
            folder = Path.GetDirectoryName(folder)
        Loop
        Return Path.Combine(folder, "examples", "sample-session.xml")
    End Function

    <Fact>
    Public Sub LoadingTheSampleReportsEachStepInOrder()
        Dim watcher As New RecordingWatcher
        TTSession.Load(SampleFile(), watcher)
        ' The expected order is: loading the file, the participant list, each participant, the
        ' questions, ten numbered questions, then the responses and success.
        Dim expected As New List(Of String) From {"Progress LoadingSessionFile", "Progress LoadingParticipantList",
            "Participant Ann Lee", "Participant Ben Ortiz", "Participant Cara Diaz", "Progress LoadingQuestions"}
        For i As Integer = 1 To 10
            expected.Add("Question " & i)
        Next
        expected.AddRange({"Progress LoadingResponses", "Progress Success"})
        Assert.Equal(expected, watcher.Calls)
    End Sub

    <Fact>
    Public Sub SavedSessionIsTheFileItWasReadFrom()
        Dim file As String = Path.GetTempFileName()
        Try
            TTSession.Load(SampleFile()).Save(file)
            ' DeepEquals compares the element trees, so the saved file must match the original in
            ' structure and content, not byte for byte.
            Assert.True(XNode.DeepEquals(XElement.Load(SampleFile()), XElement.Load(file)))
        Finally
            ' The temp file is deleted in Finally, so a failed assertion does not leave it behind.
            Common.DeleteIfExists(file)
        End Try
    End Sub

    <Fact>
    Public Sub EachKindOfTheSampleGetsItsExportCode()
        Dim session As TTSession = TTSession.Load(SampleFile())
        ' The sample's ten questions are in this order, one of each kind, and each maps to its own
        ' export code.
        Assert.Equal({TTBaseExportData.MULTIPLE_CHOICE_SINGLE_RESPONSE, TTBaseExportData.MULTIPLE_CHOICE_MULTIPLE_RESPONSE,
                      TTBaseExportData.TRUE_FALSE, TTBaseExportData.MATCHING, TTBaseExportData.NUMERIC_RESPONSE,
                      TTBaseExportData.SHORT_ANSWER, TTBaseExportData.ESSAY, TTBaseExportData.TEAM, TTBaseExportData.DEMOGRAPHIC, TTBaseExportData.MOMENT_TO_MOMENT},
                     session.Questions.Select(Function(q) TTBaseExportData.getQuestionType(q)))
    End Sub

    <Fact>
    Public Sub SessionLogExportJsonLeavesOutType()
        Dim data As New TTSessionLogExportData With {.sessionEvents = New List(Of SessionEventData) From {New SessionEventData With {.text = "Session started"}}}
        Dim json As String = JsonConvert.SerializeObject(data)
        ' Only text is set, yet each event is serialised with "time" as its first property.
        Assert.Contains("""sessionEvents"":[{""time"":", json)
        Assert.DoesNotContain("Type", json)
    End Sub

    <Theory>
    <InlineData("not xml at all", eTPSessionCode.NotSessionFile)>
    <InlineData("<Report version=""1""/>", eTPSessionCode.NotSessionFile)>
    <InlineData("<TTSession version=""9""/>", eTPSessionCode.UnsupportedVersion)>
    <InlineData("<TTSession version=""1""><questions><question type=""Hotspot""/></questions></TTSession>", eTPSessionCode.UnknownQuestionType)>
    <InlineData("<TTSession version=""1""><questions><question type=""SingleResponse""/></questions></TTSession>", eTPSessionCode.InvalidQuestionStructure)>
    <InlineData("<TTSession version=""1""><questions><question type=""Matching""><answer/><match answer=""1""/></question></questions></TTSession>", eTPSessionCode.InvalidQuestionStructure)>
    Public Sub ReaderRejectsWhatIsNotAKnownSession(xml As String, code As eTPSessionCode)
        Dim watcher As New RecordingWatcher
        ' On rejection Parse returns Nothing, and the last watcher call is the error.
        Assert.Null(TTSession.Parse(xml, watcher))
        Assert.Equal("Error " & code.ToString(), watcher.Calls.Last())
    End Sub

    <Fact>
    Public Sub ReaderWarnsOfAnUnknownNodeAndGoesOn()
        Dim watcher As New RecordingWatcher
        ' The unknown agenda and hint nodes sit at session level and at question level.
        Dim session As TTSession = TTSession.Parse("<TTSession version=""1""><agenda/><questions><question type=""Essay""><hint/></question></questions></TTSession>", watcher)
        Assert.Single(session.Questions)
        Assert.Contains("Warning UnknownXMLNode agenda", watcher.Calls)
        Assert.Contains("Warning UnknownXMLNode hint", watcher.Calls)
        ' Parsing carries on past the warnings and still reports success.
        Assert.Equal("Progress Success", watcher.Calls.Last())
    End Sub

    <Fact>
    Public Sub BulletsFollowTheStyle()
        Dim q As New MultiChoiceQuestion
        ' The lambda changes the shared question's style and then reads its bullets for indexes 0,
        ' 1, 3, 25, 26 and 27.
        Dim bullets = Function(style As eBulletStyle)
                          q.BulletStyle = style
                          Return String.Join(",", {0, 1, 3, 25, 26, 27}.Select(Function(i) q.GetBullet(i)))
                      End Function
        ' Normal numbers from one and Zero from zero, so index 25 gives 26 and 25.
        Assert.Equal("1,2,4,26,27,28", bullets(eBulletStyle.Normal))
        Assert.Equal("0,1,3,25,26,27", bullets(eBulletStyle.Zero))
        ' Letters continue past Z the same way as spreadsheet columns: index 25 gives Z and index
        ' 26 gives AA.
        Assert.Equal("A,B,D,Z,AA,AB", bullets(eBulletStyle.UpperAlpha))
        Assert.Equal("a,b,d,z,aa,ab", bullets(eBulletStyle.LowerAlpha))
        ' Roman numerals use index + 1, so index 25 gives XXVI.
        Assert.Equal("I,II,IV,XXVI,XXVII,XXVIII", bullets(eBulletStyle.UpperRoman))
        Assert.Equal("i,ii,iv,xxvi,xxvii,xxviii", bullets(eBulletStyle.LowerRoman))
    End Sub
End Class
