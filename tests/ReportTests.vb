Imports System.IO
Imports System.Text.RegularExpressions
Imports Lorvonia.TTReports
Imports Lorvonia.TTSessionLibrary
Imports Xunit

Public Class ReportTests
    Implements IDisposable

    ''' <summary>
    ''' Two participants, on A1 and B2, both responders; Load uses them unless a test passes its own
    ''' list.
    ''' </summary>
    Private Const People As String = "<participants><participant device='A1' firstName='Ann' lastName='Lee' responder='true'/>" &
        "<participant device='B2' firstName='Ben' lastName='Ortiz' responder='true'/></participants>"
    ''' <summary>
    ''' A fresh folder for each test instance, deleted in Dispose.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' The report settings are a shared global, so each test starts from defaults; the session
        ' log and team tests change them.
        g_oSettings = New TTReportSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Writes one session file, Week 1.xml, holding the people and the given body, loads it and
    ''' wraps it as Version B, so reports title it "Week 1 Version B". attributes is pasted into the
    ''' root tag, so it needs its leading space, as in " versions='2'".
    ''' </summary>
    Private Function Load(ByVal body As String, Optional ByVal people As String = People, Optional ByVal attributes As String = "") As TTSessionVersion
        Dim file As String = Path.Combine(_dir, "Week 1.xml")
        ' Each call overwrites the same file.
        IO.File.WriteAllText(file, "<TTSession version='1' name='T'" & attributes & ">" & people & body & "</TTSession>")
        Dim session As TTSession = TTSession.Load(file)
        Assert.NotNull(session)
        Return New TTSessionVersion(session, "Version B")
    End Function

    Private Shared Function Run(ByVal report As TTBaseReport) As String
        Dim html As String = Nothing
        ' InitiateReport writes the finished page into the variable passed to it.
        report.InitiateReport(html)
        Return html
    End Function

    Private Shared Function Cells(ByVal html As String, ByVal pattern As String) As List(Of String)
        ' Singleline lets the dot cross line breaks, and the lazy .*? stops each capture at the
        ' first closing tag, so each cell comes out separately, in page order.
        Return (From m As Match In Regex.Matches(html, pattern, RegexOptions.Singleline) Select m.Groups(1).Value).ToList()
    End Function

    Private Function AnswerKey(ByVal questions As String) As List(Of String)
        Dim report As New TTAnswerKeyQuestionListReport With {.Session = Load("<questions>" & questions & "</questions>")}
        ' One cell per question, in question order.
        Return Cells(Run(report), "<td style='padding-bottom: 10px;'>(.*?)</td>")
    End Function

    Private Function Log(ByVal body As String) As List(Of String)
        Dim report As New TTSessionLogReport With {.Session = Load(body)}
        ' One log entry per cell, trimmed of surrounding whitespace.
        Return Cells(Run(report), "padding-left: 10px;'>\s*(.*?)\s*</td>")
    End Function

    Private Shared Function Q(ByVal attributes As String, ByVal inner As String, Optional ByVal start As String = "10:01:00", Optional ByVal [end] As String = "10:02:00") As String
        ' All times fall on the same day; a question opens at 10:01:00 and closes at 10:02:00
        ' unless the test passes other times. inner takes answers, matches, keywords and responses
        ' alike.
        Return String.Format("<question {0} start='2024-03-01T{2}' end='2024-03-01T{3}'>{1}</question>", attributes, inner, start, [end])
    End Function

    Private Shared Function R(ByVal device As String, ByVal time As String, ByVal value As String) As String
        ' value is the raw answer text, such as "2" for the second answer or "21" for two answers
        ' to a multi-response question.
        Return String.Format("<response device='{0}' time='2024-03-01T{1}'>{2}</response>", device, time, value)
    End Function

    <Fact>
    Public Sub AnswerKeyListsTheCorrectAnswerOfEachQuestion()
        Dim version As TTSessionVersion = Load("<questions>" &
            Q("type='SingleResponse' bullets='UpperAlpha'", "<answer>x</answer><answer correct='true'>y</answer>") &
            Q("type='MultiResponse'", "<answer correct='true'/><answer/><answer correct='true'/>") &
            Q("type='SingleResponse' trueFalse='true'", "<answer correct='true'>True</answer><answer>False</answer>") &
            Q("type='Matching' bullets='LowerAlpha'", "<answer>x</answer><answer>y</answer><match answer='1'>p</match><match answer='0'>q</match>") &
            Q("type='Numeric' acceptable='5' minimum='1' maximum='10'", "") &
            Q("type='ShortAnswer'", "<keyword>sun</keyword><keyword>a&amp;b</keyword>") &
            Q("type='Essay'", "<rationale>&lt;p&gt;Why&lt;/p&gt;</rationale>") &
            Q("type='PriorityRanking'", "<answer correct='true'/>") &
            Q("type='SingleResponse'", "<answer/><answer/>") & "</questions>", People, " versions='2'")
        Dim html As String = Run(New TTAnswerKeyQuestionListReport With {.Session = version})
        ' Traced: the UpperAlpha question's second answer is correct, giving B; without bullets
        ' answers are numbered from 1, so the first and third give "1; 3"; match answers are
        ' zero-based, so '1' then '0' under LowerAlpha give "b, a"; keywords keep their escaping
        ' and are joined by "; "; the rationale is unescaped into HTML; questions with no correct
        ' answer show "-".
        Assert.Equal({"B", "1; 3", "1", "b, a", "Acceptable value: 5<br>Range: {1, 10}", "Keywords: sun; a&amp;b", "<p>Why</p>", "-", "-"},
                     Cells(html, "<td style='padding-bottom: 10px;'>(.*?)</td>"))
        Assert.Contains("Week 1 Version B</td>", html)
        ' The counts come from the session: nine questions, and the versions from the root
        ' attribute.
        Assert.Contains("Questions:</b></td><td class='data' nowrap>9</td>", html)
        Assert.Contains("Versions:</b></td><td class='data' nowrap>2</td>", html)
        ' The date shown is the session file's last write time, in the current culture's format.
        Assert.Contains(File.GetLastWriteTime(version.BaseSession.FileName).ToString(), html)
    End Sub

    <Fact>
    Public Sub AnswerKeyShowsWhatIsGivenWhenAnswersAreMissing()
        ' A numeric question shows only the parts it has, and "-" with neither; a match without an
        ' answer leaves its letter empty, hence ", a"; a graded multi-response question with no
        ' correct answer gives an empty cell rather than "-".
        Assert.Equal({"Acceptable value: 5", "Range: {1, 10}", "-", ", a", ""}, AnswerKey(Q("type='Numeric' acceptable='5'", "") &
            Q("type='Numeric' minimum='1' maximum='10'", "") & Q("type='Numeric'", "") &
            Q("type='Matching' bullets='LowerAlpha'", "<answer>x</answer><answer>y</answer><match>p</match><match answer='0'>q</match>") &
            Q("type='MultiResponse' graded='true'", "<answer/><answer/>")))
    End Sub

    <Fact>
    Public Sub SessionLogListsEachKindInTimeOrderAndExportsIt()
        Dim body As String = "<questions>" &
            Q("type='SingleResponse' bullets='UpperAlpha'", "<answer/><answer/>" & R("A1", "10:01:10", "2")) &
            Q("type='MultiResponse' bullets='Zero'", "<answer/><answer/><answer/>" & R("B2", "10:03:10", "02"), "10:03:00", "10:04:00") &
            "</questions><feedback><message id='A1' time='2024-03-01T10:00:50'>hi &lt;b&gt;</message></feedback><events>" &
            "<participantEvent type='Joined' device='A1' time='2024-03-01T10:00:30'/><sessionEvent type='SessionStarted' time='2024-03-01T10:00:00'/></events>"
        Dim report As New TTSessionLogReport With {.Session = Load(body)}
        Dim html As String = Run(report)
        ' Entries sorted by time: start at 10:00:00, join at 10:00:30, message at 10:00:50, then
        ' each question's open, response and close. Response "2" under UpperAlpha shows as B, and
        ' "02" under Zero bullets as "0; 2"; the message keeps its HTML escaping.
        Dim expected() As String = {"Session started", """Ann Lee"" joined (device A1)", """Ann Lee"" sent ""hi &lt;b&gt;""", "Question 1 opened",
            """Ann Lee"" responded ""B"" to Question 1", "Question 1 closed", "Question 2 opened", """Ben Ortiz"" responded ""0; 2"" to Question 2", "Question 2 closed"}
        Assert.Equal(expected, Cells(html, "padding-left: 10px;'>\s*(.*?)\s*</td>"))
        ' Times are shown in brackets, formatted by Date.ToString in the current culture.
        Assert.Contains("[" & New Date(2024, 3, 1, 10, 0, 0).ToString() & "]", html)
        Dim export As TTJavaLibrary.TTSessionLogExportData = Assert.IsType(Of TTJavaLibrary.TTSessionLogExportData)(report.ExportData)
        ' The export data holds the same entries, in the same order, as the page.
        Assert.Equal(expected, export.sessionEvents.Select(Function(e) e.text))
        Assert.Equal("Week 1", export.sessionName)

        g_oSettings.ShowMessaging = False
        g_oSettings.ShowSessionEvents = False
        g_oSettings.ShowParticipantEvents = False
        ' Without messaging, session and participant events the first three entries go, which here
        ' are exactly the first three by time.
        Assert.Equal(expected.Skip(3), Cells(Run(report), "padding-left: 10px;'>\s*(.*?)\s*</td>"))
        g_oSettings.ShowResponseEvents = False
        g_oSettings.ShowMessaging = True
        ' The settings are global, so the report built by Log sees them too, and only the message
        ' remains.
        Assert.Equal({expected(2)}, Log(body))
    End Sub

    <Fact>
    Public Sub SessionLogFilterKeepsOneRespondersEntriesAndNoMessages()
        Dim version As TTSessionVersion = Load("<questions>" & Q("type='ShortAnswer'", R("A1", "10:01:10", "sun") & R("B2", "10:01:20", "moon")) &
            "</questions><feedback><message id='B2' time='2024-03-01T10:00:50'>hi</message></feedback><events>" &
            "<participantEvent type='Joined' device='A1' time='2024-03-01T10:00:30'/><participantEvent type='Joined' device='B2' time='2024-03-01T10:00:40'/></events>")
        g_oSettings.ResponderFilter = version.BaseSession.Responders(1)
        ' Responders(1) is the B2 responder. The filter keeps that responder's join and response
        ' and the question's open and close, and drops everyone else's entries as well as B2's own
        ' message.
        Assert.Equal({"""Ben Ortiz"" joined (device B2)", "Question 1 opened", """Ben Ortiz"" responded ""moon"" to Question 1", "Question 1 closed"},
                     Cells(Run(New TTSessionLogReport With {.Session = version}), "padding-left: 10px;'>\s*(.*?)\s*</td>"))
    End Sub

    <Fact>
    Public Sub SessionLogKeepsGatheringOrderForEqualTimesAndSkipsUnknownEvents()
        ' Every entry except the question's close falls at 10:01:00, so the expected list shows
        ' the order entries are gathered in: messages, session events, questions with their
        ' responses, then participant events. Unknown types 7 and 9 produce nothing, and an empty
        ' response shows as "".
        Assert.Equal({"""Ann Lee"" sent ""hi""", "Session started", "Question 1 opened", """Ann Lee"" responded """" to Question 1", """Ann Lee"" joined (device A1)", "Question 1 closed"},
            Log("<questions>" & Q("type='SingleResponse'", "<answer/>" & "<response device='A1' time='2024-03-01T10:01:00'/>", "10:01:00") &
            "</questions><feedback><message id='A1' time='2024-03-01T10:01:00'>hi</message></feedback><events>" &
            "<participantEvent type='Joined' device='A1' time='2024-03-01T10:01:00'/><participantEvent type='7' device='A1' time='2024-03-01T10:01:00'/>" &
            "<sessionEvent type='9' time='2024-03-01T10:01:00'/><sessionEvent type='SessionStarted' time='2024-03-01T10:01:00'/></events>"))
    End Sub

    <Fact>
    Public Sub SessionLogOptionsChangeTheSettingsAndRunTheReportAgain()
        Dim report As New TTSessionLogReport With {.Session = Load("<questions/>")}
        Dim runs As Integer = 0
        ' ReportStarted fires once per run, so runs counts how often a change reran the report.
        AddHandler report.ReportStarted, Sub(r) runs += 1
        Using form As New Form, browser As New WebBrowser
            Dim panel As BaseReportOptions = report.GetOptions(browser)
            form.Controls.Add(panel)
            ' Creates the form and its child controls before the test changes them.
            form.CreateControl()
            Assert.True(CType(panel.Controls("chkResponseEvents"), CheckBox).Checked)
            CType(panel.Controls("chkMessaging"), CheckBox).Checked = False
            ' Unchecking a box changes the shared setting at once and reruns the report.
            Assert.False(g_oSettings.ShowMessaging)
            Assert.Equal(1, runs)
            Dim responders As ComboBox = CType(panel.Controls("cboResponders"), ComboBox)
            ' Three entries, one more than the two responders.
            Assert.Equal(3, responders.Items.Count)
            ' Index 2 picks the second responder, which becomes the filter and causes a second
            ' run.
            responders.SelectedIndex = 2
            Assert.Same(report.Session.BaseSession.Responders(1), g_oSettings.ResponderFilter)
            Assert.Equal(2, runs)
            ' With neither participant nor response events shown, in either order, the list is off.
            CType(panel.Controls("chkParticipants"), CheckBox).Checked = False
            CType(panel.Controls("chkResponseEvents"), CheckBox).Checked = False
            Assert.False(responders.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TeamPointsRankTeamsByPointsAndFollowTheOptions()
        ' Four participants named after their devices, A to D, all responders.
        Dim people As String = "<participants>" & String.Join("", From d In {"A", "B", "C", "D"} Select String.Format("<participant device='{0}' firstName='{0}' responder='true'/>", d)) & "</participants>"
        ' The team question puts A on Red and B, C and D on Yellow; the other two questions are
        ' scored, and D answers neither of them.
        Dim report As New TTTeamPointsReport With {.Session = Load("<questions>" &
            Q("type='SingleResponse' team='true'", "<answer>Red</answer><answer>Yellow</answer>" & R("A", "10:01:01", "1") & R("B", "10:01:02", "2") & R("C", "10:01:03", "2") & R("D", "10:01:04", "2")) &
            Q("type='SingleResponse'", "<answer/><answer correct='true'/>" & R("A", "10:01:05", "2") & R("B", "10:01:06", "2") & R("C", "10:01:07", "1") & R("C", "10:01:08", "2")) &
            Q("type='MultiResponse'", "<answer correct='true'/><answer correct='true'/><answer/>" & R("A", "10:01:09", "21") & R("B", "10:01:10", "1") & R("C", "10:01:11", "12")) &
            "</questions>", people)}
        Dim html As String = Run(report)
        ' Columns are rank, team, members counted and total points: Yellow ranks first with 3
        ' points from two counted members, Red second with 2 from one; D, who answered no scored
        ' question, is not counted yet.
        Assert.Contains("<tr><td>1</td><td>Yellow</td><td>2</td><td>3</td></tr>", html)
        Assert.True(html.IndexOf("Yellow") < html.IndexOf("Red"))
        Assert.Contains("<td>2</td><td>Red</td><td>1</td><td>2</td>", html)
        Assert.DoesNotContain("Average points", html)
        Using browser As New WebBrowser
            Dim panel As BaseReportOptions = report.GetOptions(browser)
            ' Summary type 1 switches to average points: Red's 2 over one member gives 2.00, which
            ' beats Yellow's 3 over two, so Red now ranks first.
            CType(panel.Controls("cboSummaryType"), ComboBox).SelectedIndex = 1
            html = Run(report)
            Assert.Contains("<tr><td>1</td><td>Red</td><td>1</td><td>2.00</td></tr>", html)
            Assert.DoesNotContain("Total points", html)
            ' Type 2 shows total and average together. The sort type puts Red before Yellow
            ' although Yellow ranks first, top scores mark the rank-1 row with class top, and
            ' counting non-responders adds D to Yellow, so 3 points over three members gives 1.00.
            CType(panel.Controls("cboSummaryType"), ComboBox).SelectedIndex = 2
            CType(panel.Controls("cboSortType"), ComboBox).SelectedIndex = 1
            CType(panel.Controls("chkTopScores"), CheckBox).Checked = True
            CType(panel.Controls("chkNonResponders"), CheckBox).Checked = True
        End Using
        ' The chosen options stay on the report after the options panel and browser are disposed.
        html = Run(report)
        Assert.Contains("<tr><td>2</td><td>Red</td><td>1</td><td>2</td><td>2.00</td></tr>", html)
        Assert.Contains("<tr class='top'><td>1</td><td>Yellow</td><td>3</td><td>3</td><td>1.00</td></tr>", html)
        Assert.True(html.IndexOf("Red") < html.IndexOf("Yellow"))
    End Sub

    Private Class CourseReport
        Inherits TTBaseCourseReport
        Public Sub New()
            _reportTitle = "Course"
        End Sub
        Protected Overrides Sub DisplayReport()
            _htmlString.Append("COURSE BODY")
        End Sub
        Protected Overrides Function InitializeExportData() As TTJavaLibrary.TTBaseExportData
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub CourseReportWithNoCourseSaysSoAndNeverExports()
        Dim report As New CourseReport With {.ExportFileName = Path.Combine(_dir, "course.html")}
        Dim html As String = Run(report)
        Dim messageIndex As Integer = html.IndexOf("No course is loaded.")
        ' The message must come after the start of the title heading and before the end of the
        ' body.
        Assert.InRange(messageIndex, html.IndexOf("<h1 class='reportTitle'>Course</h1>") + 1, html.IndexOf("</body>"))
        Assert.DoesNotContain("COURSE BODY", html)
        ' With no course, exporting fails and writes no file.
        Assert.False(report.ExportAsHtml(html))
        Assert.False(File.Exists(report.ExportFileName))
    End Sub
End Class
