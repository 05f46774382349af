Imports System.IO
Imports Lorvonia.TTSessionLibrary
Imports Newtonsoft.Json.Linq
Imports PPTAddin
Imports Xunit
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' The PowerPoint add-in (PPTAddin): the results-slide options panel and the log. TTLog is one log for
''' the whole process, so these run one at a time in the "TTLog" collection.
''' </summary>
<Collection("TTLog")>
Public Class AddinTests
    Implements IDisposable

    Private Const ServiceSetting As String = "TT_POLLING_SERVICE_GROUPS"
    ''' <summary>
    ''' OpenDeck gives this GUID to two polling slides so the deck holds a repeated GUID. The first
    ''' test expects slides(1) to keep it and slides(2) to get a new one.
    ''' </summary>
    Private Const SharedGuid As String = "0b6f3c2e-1d4a-4e8b-9f7a-2c5d8e1f3a60"
    Private Shared ReadOnly AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Private Shared ReadOnly LogFolder As String = Path.Combine(AppData, "DraleZa8", "Repositories", "Logs")
    ''' <summary>
    ''' Full paths in LogFolder before the test ran. xUnit builds a new instance for each test, so
    ''' each test gets its own snapshot, and Dispose removes only the files that test created.
    ''' </summary>
    Private ReadOnly _logsBefore As String()

    Public Sub New()
        ' Created first because Directory.GetFiles throws when the folder does not exist yet.
        Directory.CreateDirectory(LogFolder)
        _logsBefore = Directory.GetFiles(LogFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ended before the cleanup, so the name the log settles on is the one NewLogs finds. The
        ' log tests expect Terminate to rename the file to .CLOSED.
        TTLog.Terminate()
        For Each name As String In NewLogs()
            File.Delete(Path.Combine(LogFolder, name))
        Next
    End Sub

    Private Function NewLogs() As String()
        ' Set difference on full paths, then bare names in ordinal order, so assertions compare a
        ' stable order whatever order the file system returns.
        Return Directory.GetFiles(LogFolder).Except(_logsBefore).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray
    End Function

    Private Shared Function NewSlide(ParamArray tags() As String) As PowerPoint.Slide
        Dim slide As New PowerPoint.Slide
        ' Tags come in name, value pairs: NewSlide("A", "1", "B", "2") adds A=1 and B=2.
        For i As Integer = 0 To tags.Length - 1 Step 2
            slide.Tags.Add(tags(i), tags(i + 1))
        Next
        Return slide
    End Function

    Private Shared Function PollingSlide(guid As String, text As String, groupName As String, assign As Boolean, ParamArray answers() As String) As PowerPoint.Slide
        ' In a VB XML literal, an attribute whose embedded value is Nothing is left out. So assign
        ' = False gives a question with no groupAssignment, and a Nothing groupName gives no
        ' groupName.
        Dim question = <TTSession version="1"><questions>
                           <question type="SingleResponse" groupAssignment=<%= If(assign, "true", Nothing) %> groupName=<%= groupName %>>
                               <text><%= text %></text><%= From a In answers Select <answer><%= a %></answer> %></question>
                       </questions></TTSession>
        Return NewSlide("TPSlideType", "MultiChoiceSlide", "TPSlideGUID", guid, "TPQuestion", question.ToString)
    End Function

    ''' <summary>
    ''' A plain slide, group-assignment questions (two sharing a GUID, one named only by its long
    ''' text, one named like a service group), a question that assigns no group, and a results slide.
    ''' </summary>
    Private Shared Function OpenDeck() As PowerPoint.Application
        ' The tests index into this list: 0 is a plain slide, 1 and 2 share SharedGuid, 3 is the
        ' Age question, 4 assigns no group, and 5 is the results slide set to Year/Second with
        ' slicing on.
        Dim app As New PowerPoint.Application With {.ActivePresentation = New PowerPoint.Presentation}
        app.ActivePresentation.Slides.AddRange({NewSlide(),
            PollingSlide(SharedGuid, "Which year are you in?", "Year", True, "First", "Second", "Third"),
            PollingSlide(SharedGuid, "Which faculty do you study in at this university?", Nothing, True, "Arts", "Science"),
            PollingSlide(Guid.NewGuid.ToString, "How old are you?", "Age", True, "Under 18", "18 or over"),
            PollingSlide(Guid.NewGuid.ToString, "Did you enjoy it?", "Mood", False, "Yes", "No"),
            NewSlide("TPSlideType", "MultiChoiceResultSlide", "TPDemographicGroup", "Year", "TPDemographic", "Second", "TPUseDemographic", "True")})
        Return app
    End Function

    Private Shared Function Find(Of T As Control)(pane As Control, name As String) As T
        ' Searches all descendants. A name that matches nothing makes the (0) index throw
        ' IndexOutOfRangeException, which fails the test.
        Return CType(pane.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub ResultSlideOptionsFollowTheSelectedSlideAndAreSavedToIt()
        Dim service As String = Path.GetTempFileName()
        ' Age and Campus have several values; Staff has only one, and the test expects that line
        ' to be skipped. The service's Age also collides with the deck's Age question.
        File.WriteAllLines(service, {"Age" & vbTab & "18-24" & vbTab & "25-34" & vbTab & "35+", "Campus" & vbTab & "North" & vbTab & "South", "Staff" & vbTab & "Yes"})
        Environment.SetEnvironmentVariable(ServiceSetting, service)
        Try
            Dim app = OpenDeck()
            Dim slides = app.ActivePresentation.Slides
            Dim addin As New Connect
            addin.OnConnection(app)
            ' The add-in's only task pane. Its first child is the panel whose Visible the test
            ' checks for each selected slide.
            Dim pane As Control = app.TaskPanes(0)
            Dim panel As Control = pane.Controls(0)
            Dim group = Find(Of ComboBox)(pane, "cboDemographicGroup")
            Dim value = Find(Of ComboBox)(pane, "cboDemographic")
            Dim slice = Find(Of CheckBox)(pane, "chkDemographic")

            ' Selecting the results slide is expected to load its three tags into the panel, and
            ' to fill the value list from the answers of the Year question on slides(1).
            app.SelectSlide(slides(5))
            Assert.True(panel.Visible)
            Assert.Equal(New Object() {"Year", "Second", True}, {group.Text, value.Text, slice.Checked})
            Assert.Equal({"First", "Second", "Third"}, value.Items.Cast(Of String))
            ' Service groups first, short lines skipped; then the deck's, cut, the first of a name winning.
            Assert.Equal({"Age", "Campus", "Year", "Which faculty do you study in ..."}, group.Items.Cast(Of String))
            ' The repeated GUID is replaced and saved; the slide still reads back whole.
            Assert.Equal(SharedGuid, slides(1).Tags("TPSlideGUID"))
            ' Reads the saved tags of slides(2) back. A new GUID with unchanged answers shows that
            ' replacing the GUID rewrote nothing else of the question.
            Dim renewed = CType(LoadSlide(slides(2), False), TPPollingSlide)
            Assert.NotEqual(New Guid(SharedGuid), renewed.SlideGUID)
            Assert.Equal("Arts", CType(renewed.Question, MultiChoiceQuestion).Answers(0).Text)

            ' The value list is expected to refill from the service's Age values, not the deck's
            ' "Under 18"/"18 or over", and to select the first value.
            group.Text = "Age"
            Assert.Equal({"18-24", "25-34", "35+"}, value.Items.Cast(Of String))
            Assert.Equal("18-24", value.Text)
            value.Text = "35+"
            slice.Checked = False
            ' Each change is expected to be written to the slide's tags at once, with the check
            ' box stored as the text "False".
            Assert.Equal({"Age", "35+", "False"}, {slides(5).Tags("TPDemographicGroup"), slides(5).Tags("TPDemographic"), slides(5).Tags("TPUseDemographic")})

            ' Slide 0 has no type and slide 1 is a polling question. Both should hide the panel;
            ' only the results slide shows it.
            app.SelectSlide(slides(0))
            Assert.False(panel.Visible)
            app.SelectSlide(slides(1))
            Assert.False(panel.Visible)
            app.SelectSlide(slides(5))
            Assert.True(panel.Visible)
            ' The panel is expected to show the values saved on the slide earlier, not values kept
            ' from the slides selected in between.
            Assert.Equal(New Object() {"Age", "35+", False}, {group.Text, value.Text, slice.Checked})
            addin.OnDisconnection()
        Finally
            ' Runs even when an assertion fails, so the groups file and the setting never outlast
            ' this test.
            Environment.SetEnvironmentVariable(ServiceSetting, Nothing)
            File.Delete(service)
        End Try
    End Sub

    <Fact>
    Public Sub WithNoServiceOnlyTheDecksGroupsAreListed()
        Dim app = OpenDeck()
        Dim addin As New Connect
        addin.OnConnection(app)
        app.SelectSlide(app.ActivePresentation.Slides(5))
        Dim group = Find(Of ComboBox)(app.TaskPanes(0), "cboDemographicGroup")
        ' With no service, the list holds only the deck's assigning questions in slide order. It
        ' includes Age and leaves out Mood, which assigns no group.
        Assert.Equal({"Year", "Which faculty do you study in ...", "Age"}, group.Items.Cast(Of String))
        group.Text = "Age"
        ' The Age values now come from the deck's own question on slides(3).
        Assert.Equal({"Under 18", "18 or over"}, Find(Of ComboBox)(app.TaskPanes(0), "cboDemographic").Items.Cast(Of String))
        addin.OnDisconnection()
    End Sub

    <Fact>
    Public Sub LogWritesByLevelAndTerminateRenamesTheFile()
        ' Default level: the test expects ActionEvent traces to be dropped and ErrorEvent traces
        ' to be written.
        TTLog.Initialize()
        Dim name As String = Assert.Single(NewLogs())
        ' Expected name: "tpa " followed by a date and time such as 2000.01.01 00.00.05.
        Assert.Matches("^tpa \d{4}\.\d\d\.\d\d \d\d\.\d\d\.\d\d\.txt$", name)
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent, "hidden action")
        TTLog.LogTrace(TTLog.LogEventType.ErrorEvent, "traced error")
        TTLog.LogMessage(TTLog.LogEventType.Information, "message", "body")
        ' The test expects the stored data to join the message of each nested exception, outer
        ' first, with CRLF.
        TTLog.LogMessage(TTLog.LogEventType.Warning, "failure", New Exception("outer", New InvalidOperationException("inner")))
        TTLog.Terminate()

        ' Terminate is expected to rename the file rather than add one, so exactly one new file
        ' remains.
        Assert.Equal({name.Replace(".txt", ".CLOSED.txt")}, NewLogs())
        Dim text As String = File.ReadAllText(Path.Combine(LogFolder, NewLogs()(0)))
        Assert.DoesNotContain("hidden action", text)
        Assert.Contains("""name"": ""traced error""", text)
        Assert.Contains("""eventtype"": ""Information""", text)
        Assert.Contains("""data"": ""outer\r\ninner""", text)
        ' The test expects each entry to name its calling method.
        Assert.Contains("AddinTests." & NameOf(LogWritesByLevelAndTerminateRenamesTheFile), text)
    End Sub

    <Fact>
    Public Sub LogRestartKeepsTheOldFileAndStartsAtStandardLevel()
        ' Trace level keeps the first ActionEvent. After Restart the test expects the standard
        ' level again, which hides the second one.
        TTLog.Initialize(TTLog.LogEventDetail.Trace)
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent, "before restart")
        TTLog.Restart()
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent, "hidden after restart")
        TTLog.LogMessage(TTLog.LogEventType.DataEvent, "after restart")
        TTLog.Terminate()

        Dim logs = NewLogs()
        ' One file renamed .RESTART holding the entries from before, and one renamed .CLOSED by
        ' Terminate.
        Assert.Equal(2, logs.Length)
        Dim closed = File.ReadAllText(Path.Combine(LogFolder, logs.Single(Function(f) f.EndsWith(".CLOSED.txt"))))
        Assert.Contains("before restart", File.ReadAllText(Path.Combine(LogFolder, logs.Single(Function(f) f.EndsWith(".RESTART.txt")))))
        Assert.Contains("after restart", closed)
        Assert.DoesNotContain("hidden", closed)
    End Sub

    <Fact>
    Public Sub WriteErrorLogWritesTheLast100Messages()
        ' 104 messages plus the trace make 105 entries. Keeping the last 100 drops m1 to m5, so
        ' the file starts at m6 and ends with the trace.
        For i As Integer = 1 To 104
            TTLog.LogMessage(TTLog.LogEventType.DataEvent, "m" & i)
        Next
        ' Hidden from the log file at standard level, yet expected as the last error-log entry.
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent, "not in the file")
        TTLog.WriteErrorLog()

        Dim errorLog As String = Path.Combine(AppData, "DraleZa8", "Repositories", "AddInErrorLog.txt")
        Dim items = JArray.Parse(File.ReadAllText(errorLog))
        ' Deleted before the assertions, so a failing assertion still leaves no file behind.
        File.Delete(errorLog)
        Assert.Equal(100, items.Count)
        Assert.Equal("m6", items(0)("name").ToString)
        Assert.Equal("not in the file", items(99)("name").ToString)
    End Sub

    <Fact>
    Public Sub DeleteOldLogsKeepsTheNewest20()
        ' Seconds 00 to 24 are written in shuffled order, so write order does not match name
        ' order.
        For Each i As Integer In {7, 3, 24, 0, 12, 18, 1, 22, 9, 15, 5, 20, 2, 11, 23, 6, 17, 14, 4, 21, 8, 19, 10, 16, 13}
            File.WriteAllText(Path.Combine(LogFolder, String.Format("tpa 2000.01.01 00.00.{0:00}.txt", i)), "")
        Next
        ' The fixed-width date and time make ordinal name order equal to time order, so the last
        ' 20 are the newest. Here that is seconds 05 to 24, plus any later tpa files already
        ' present.
        Dim before = Directory.GetFiles(LogFolder, "tpa *.*").OrderBy(Function(f) f, StringComparer.Ordinal).ToList
        TTLog.DeleteOldLogs()
        ' Dispose later removes the files from this test that DeleteOldLogs keeps.
        Assert.Equal(before.Skip(before.Count - 20), Directory.GetFiles(LogFolder, "tpa *.*").OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub
End Class
