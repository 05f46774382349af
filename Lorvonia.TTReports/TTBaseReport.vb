Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Lorvonia.TTSessionLibrary

''' <summary>
''' Base of every report: builds the HTML page (header with CSS, the report's body, footer) and
''' hands the report's export data to the caller.
''' </summary>
Public MustInherit Class TTBaseReport

    ''' <summary>
    ''' The kind of report, which each report's constructor stores in _reportType;
    ''' TTTeamPointsReport sets TEAM_POINTS.
    ''' </summary>
    Public Enum ReportTypes
        ANSWER_KEY
        SESSION_LOG
        TEAM_POINTS
    End Enum

    ''' <summary>
    ''' Raised by InitiateReport before the export data or any HTML is built, with the report itself
    ''' as its argument.
    ''' </summary>
    Public Event ReportStarted(ByVal report As TTBaseReport)

    ''' <summary>
    ''' Collects the page while it is built; InitiateReport replaces it with a new builder after
    ''' each page, so every build starts from an empty page.
    ''' </summary>
    Protected _htmlString As StringBuilder = New StringBuilder()
    Protected _reportTitle As String
    Protected _reportType As ReportTypes
    ''' <summary>
    ''' Set again by each InitiateReport from InitializeExportData, and Nothing whenever that
    ''' returns Nothing.
    ''' </summary>
    Private _export As TTJavaLibrary.TTBaseExportData

    ''' <summary>
    ''' The export data of the last InitiateReport, Nothing for reports that supply none.
    ''' </summary>
    Public ReadOnly Property ExportData As TTJavaLibrary.TTBaseExportData
        Get
            Return _export
        End Get
    End Property

    ''' <summary>
    ''' The file that ExportAsHtml writes.
    ''' </summary>
    Public Property ExportFileName As String

    ''' <summary>
    ''' Builds the report into html. With exportOnly the page is written by ExportAsHtml as well.
    ''' </summary>
    Public Overridable Sub InitiateReport(ByRef html As String, Optional displayTitle As Boolean = True, Optional exportOnly As Boolean = False)
        ' The export data is filled before the page is built. The header must come first and the
        ' footer last, so the report's body lands inside the body element. When HasReportableData
        ' is False, DisplayReport is skipped and the localized no-data text takes its place.
        Try
            RaiseReportStartedEvent()
            _export = InitializeExportData()
            If _export IsNot Nothing Then FillExportData(_export)
            AddHeader(displayTitle)
            If HasReportableData Then
                DisplayReport()
            Else
                _htmlString?.Append(My.Resources.Localization.noData)
            End If
            AddFooter()
            ' The text is taken before the builder is replaced, so the caller gets this page and
            ' the next build starts empty; the ByRef html is the only way the page leaves this
            ' method.
            html = _htmlString?.ToString()
            _htmlString = New StringBuilder()
            ' With exportOnly the page is still returned in html; ExportAsHtml's result is ignored
            ' here, so an empty ExportFileName writes nothing and raises no error.
            If exportOnly Then ExportAsHtml(html)
        Catch ex As OutOfMemoryException
            ' On an out-of-memory failure the partly built page is dropped, html is set to empty
            ' and the user is told, with the product name; the exception does not reach the
            ' caller.
            _htmlString = New StringBuilder()
            html = ""
            TTUI.TTMsgBox.ShowForm(DisplayString(My.Resources.Localization.InsufficientMemory, My.Application.Info.ProductName), MsgBoxStyle.OkOnly, "", Nothing, "OK")
        End Try
    End Sub

    Protected Sub RaiseReportStartedEvent()
        RaiseEvent ReportStarted(Me)
    End Sub

    Protected Sub AddHeader(ByVal displayTitle As Boolean)
        _htmlString?.AppendLine("<!DOCTYPE html>")
        ' The title is HTML-encoded both in the title element and in the heading.
        _htmlString?.AppendLine("<html><head><meta charset='utf-8'><title>" & HTMLEncode(_reportTitle) & "</title>")
        _htmlString?.AppendLine("<style type='text/css'>")
        ' This runs between the style tags, so overrides must append only CSS rules.
        AddCSS()
        _htmlString?.AppendLine("</style></head><body>")
        If displayTitle Then _htmlString?.AppendLine("<h1 class='reportTitle'>" & HTMLEncode(_reportTitle) & "</h1>")
    End Sub

    Protected Sub AddFooter()
        _htmlString?.AppendLine("</body></html>")
    End Sub

    ''' <summary>
    ''' Overrides call MyBase first and then append their own rules, as TTTeamPointsReport does.
    ''' </summary>
    Protected Overridable Sub AddCSS()
        _htmlString?.AppendLine("body { font-family: Arial, Helvetica, sans-serif; font-size: 14px; }")
        _htmlString?.AppendLine("h1.reportTitle { font-size: 22px; }")
    End Sub

    Protected MustOverride Sub DisplayReport()

    ''' <summary>
    ''' True here; session reports make it depend on a session being set.
    ''' </summary>
    Protected Overridable ReadOnly Property HasReportableData As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Called at each InitiateReport; returning Nothing skips FillExportData and leaves ExportData
    ''' as Nothing.
    ''' </summary>
    Protected MustOverride Function InitializeExportData() As TTJavaLibrary.TTBaseExportData

    ''' <summary>
    ''' Overrides call this first, so the title and the no-data message are set before their own
    ''' fields.
    ''' </summary>
    Protected Overridable Sub FillExportData(ByVal data As TTJavaLibrary.TTBaseExportData)
        data.reportTitle = _reportTitle
        data.emptyDataMessage = My.Resources.Localization.noData
    End Sub

    ''' <summary>
    ''' Writes the page to ExportFileName; False when there is no page or no file name.
    ''' </summary>
    Public Overridable Function ExportAsHtml(ByVal html As String) As Boolean
        ' Nothing is written for an empty page or an empty file name; otherwise an existing file
        ' is overwritten.
        If String.IsNullOrEmpty(html) OrElse String.IsNullOrEmpty(ExportFileName) Then Return False
        File.WriteAllText(ExportFileName, html)
        Return True
    End Function

    ''' <summary>
    ''' The panel that changes this report's options, Nothing when it has none.
    ''' </summary>
    Public Overridable Function GetOptions(ByVal browser As WebBrowser) As BaseReportOptions
        Return Nothing
    End Function

    Protected Shared Function HTMLEncode(ByVal text As String) As String
        Return Net.WebUtility.HtmlEncode(text)
    End Function

    ''' <summary>
    ''' The page without its spans that hold nothing.
    ''' </summary>
    Protected Shared Function RemoveEmptySpans(ByVal html As StringBuilder) As String
        ' Removes spans that hold only whitespace, whatever their attributes or letter case: <span
        ' class='a'> </span> is removed, while <span><b></b></span> stays, because only whitespace
        ' may sit between the two tags.
        Return Regex.Replace(html.ToString(), "<span[^>]*>\s*</span>", "", RegexOptions.IgnoreCase)
    End Function
End Class

''' <summary>
''' Base of the reports on one session (or one of its versions).
''' </summary>
Public MustInherit Class TTBaseSessionReport
    Inherits TTBaseReport

    ''' <summary>
    ''' May be Nothing, which makes HasReportableData False, so DisplayReport never runs without a
    ''' session.
    ''' </summary>
    Protected _session As TTSessionVersion

    Public Property Session As TTSessionVersion
        Get
            Return _session
        End Get
        Set(value As TTSessionVersion)
            _session = value
        End Set
    End Property

    Protected Overrides ReadOnly Property HasReportableData As Boolean
        Get
            Return _session IsNot Nothing
        End Get
    End Property

    Protected Overrides Sub FillExportData(ByVal data As TTJavaLibrary.TTBaseExportData)
        MyBase.FillExportData(data)
        ' Without a session, only the base title and the no-data message are filled.
        If _session Is Nothing Then Return
        Dim session As TTSession = _session.BaseSession
        data.sessionName = session.PlainFileName
        data.dateCreated = File.GetCreationTime(session.FileName)
        data.questionCount = _session.QuestionCount
        data.totalParticipants = session.Responders.Count
        ' A responder counts as active when any question has a response history for its device ID.
        ' For example, 30 responders of whom 25 answered at least one question give
        ' totalParticipants 30 and activeParticipants 25.
        data.activeParticipants = session.Responders.Where(Function(r) session.Questions.Any(Function(q) q.ResponseHistory(r.DeviceID) IsNot Nothing)).Count()
        data.labels = New Dictionary(Of String, String) From {
            {TTJavaLibrary.TTBaseExportData.SESSION_NAME_LABEL_KEY, My.Resources.Localization.sessionName},
            {TTJavaLibrary.TTBaseExportData.DATE_CREATED_LABEL_KEY, My.Resources.Localization.dateCreated},
            {TTJavaLibrary.TTBaseExportData.QUESTION_COUNT_LABEL_KEY, My.Resources.Localization.questionCount},
            {TTJavaLibrary.TTBaseExportData.TOTAL_PARTICIPANTS_LABEL_KEY, My.Resources.Localization.totalParticipants},
            {TTJavaLibrary.TTBaseExportData.ACTIVE_PARTICIPANTS_LABEL_KEY, My.Resources.Localization.activeParticipants}}
    End Sub

    Protected Shared Function HasAcceptableValue(ByVal question As NumericResponseQuestion) As Boolean
        Return question.AcceptableValue.HasValue
    End Function

    ''' <summary>
    ''' Both bounds must be set; a question with only a minimum or only a maximum has no range.
    ''' </summary>
    Protected Shared Function HasRange(ByVal question As NumericResponseQuestion) As Boolean
        Return question.MinimumValue.HasValue AndAlso question.MaximumValue.HasValue
    End Function
End Class
