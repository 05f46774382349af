Imports Lorvonia.TTSessionLibrary

''' <summary>
''' Ranks the teams of the session's team question by their points: a member earns one point for
''' each graded single or multi response question whose last response is correct.
''' </summary>
Public Class TTTeamPointsReport
    Inherits TTBaseSessionReport

    ''' <summary>
    ''' Chooses which columns are shown and the value teams are ranked by: Average ranks by points
    ''' per member, while Total and TotalAndAverage rank by total points.
    ''' </summary>
    Public Enum SummaryType
        Total
        Average
        TotalAndAverage
    End Enum

    Public Enum SortType
        Points
        TeamName
    End Enum

    ''' <summary>
    ''' One team's row: the members counted, their summed points, and Key, the value used for
    ''' ranking, sorting and highlighting.
    ''' </summary>
    Private Class TeamResult
        Public Name As String
        Public Members As Integer
        Public Total As Integer
        Public Key As Double
    End Class

    ''' <summary>
    ''' Start values are copied from g_oSettings when the report is constructed; later changes to
    ''' the settings do not reach this report.
    ''' </summary>
    Public Property HighLightTopScores As Boolean = g_oSettings.TeamHighlightTop
    Public Property ReportSummaryType As SummaryType = g_oSettings.TeamPointSummary
    Public Property ReportSortType As SortType = g_oSettings.TeamSortType
    ''' <summary>
    ''' Members who answered no graded question count toward their team only when this is set.
    ''' </summary>
    Public Property IncludeNonResponders As Boolean = g_oSettings.TeamShowNonResponders

    Public Sub New()
        _reportTitle = My.Resources.Localization.teamPoints
        _reportType = ReportTypes.TEAM_POINTS
    End Sub

    Protected Overrides Sub AddCSS()
        MyBase.AddCSS()
        _htmlString?.AppendLine("table.TeamPointsTable { border-collapse: collapse; }")
        _htmlString?.AppendLine("table.TeamPointsTable td, table.TeamPointsTable th { padding: 4px 12px; text-align: left; }")
        _htmlString?.AppendLine("table.TeamPointsTable tr.top { font-weight: bold; background-color: #FFF3B0; }")
    End Sub

    Protected Overrides Sub DisplayReport()
        Dim teams As List(Of TeamResult) = GetTeams()
        ' With no team question, or no member counted, the list is empty and the no-data text
        ' replaces the table.
        If teams.Count = 0 Then
            _htmlString?.Append(My.Resources.Localization.noData)
            Return
        End If
        ' Taken before sorting, so it does not depend on the sort order; every team tied at the
        ' top is highlighted.
        Dim top As Double = teams.Max(Function(t) t.Key)
        If ReportSortType = SortType.TeamName Then
            teams = teams.OrderBy(Function(t) t.Name, StringComparer.CurrentCultureIgnoreCase).ToList()
        Else
            teams = teams.OrderByDescending(Function(t) t.Key).ToList()
        End If

        _htmlString?.AppendLine("<table class='TeamPointsTable'>")
        _htmlString?.Append("<tr><th>" & My.Resources.Localization.rank & "</th><th>" & My.Resources.Localization.team & "</th><th>" & My.Resources.Localization.members & "</th>")
        ' Total shows only the total column, Average only the average column and TotalAndAverage
        ' both; the cells use the same tests, so cells line up with their headings.
        If ReportSummaryType <> SummaryType.Average Then _htmlString?.Append("<th>" & My.Resources.Localization.totalPoints & "</th>")
        If ReportSummaryType <> SummaryType.Total Then _htmlString?.Append("<th>" & My.Resources.Localization.averagePoints & "</th>")
        _htmlString?.AppendLine("</tr>")
        For Each team As TeamResult In teams
            ' The rank counts teams with a strictly higher Key, so tied teams share a rank and the
            ' next rank is skipped: keys 9, 9 and 6 give ranks 1, 1 and 3. It is worked out per
            ' row, so it stays right when the table is sorted by name.
            Dim rank As Integer = 1 + teams.Where(Function(t) t.Key > team.Key).Count()
            _htmlString?.Append(If(HighLightTopScores AndAlso team.Key = top, "<tr class='top'>", "<tr>"))
            _htmlString?.Append("<td>" & rank & "</td><td>" & HTMLEncode(team.Name) & "</td><td>" & team.Members & "</td>")
            If ReportSummaryType <> SummaryType.Average Then _htmlString?.Append("<td>" & team.Total & "</td>")
            ' Shown with two decimals: 7 points over 3 members gives 2.33.
            If ReportSummaryType <> SummaryType.Total Then _htmlString?.Append("<td>" & Format(Average(team), "0.00") & "</td>")
            _htmlString?.AppendLine("</tr>")
        Next
        _htmlString?.AppendLine("</table>")
    End Sub

    ''' <summary>
    ''' The teams with a member counted, in the team question's answer order.
    ''' </summary>
    Private Function GetTeams() As List(Of TeamResult)
        Dim questions As New List(Of ITTMultiChoiceQuestion)
        Dim teamQuestion As MultiChoiceQuestion = Nothing
        ' The first multiple-choice question marked Team names the teams; graded single and multi
        ' response questions are the ones scored.
        For i As Integer = 0 To _session.QuestionCount - 1
            Dim mc As ITTMultiChoiceQuestion = TryCast(_session.Question(i), ITTMultiChoiceQuestion)
            If mc Is Nothing Then Continue For
            If mc.MCBase.Team AndAlso teamQuestion Is Nothing Then teamQuestion = mc.MCBase
            If mc.IsGraded AndAlso (mc.TPQuestionType = TTQuestionType.SingleResponse OrElse mc.TPQuestionType = TTQuestionType.MultiResponse) Then questions.Add(mc)
        Next
        Dim teams As New List(Of TeamResult)
        If teamQuestion Is Nothing Then Return teams
        ' One entry per team answer, in the same order, so an answer index from AnswerIndexes is
        ' also that team's index in the list.
        For Each answer As TTAnswer In teamQuestion.Answers
            teams.Add(New TeamResult With {.Name = answer.Text})
        Next

        For Each responder As TTResponder In _session.BaseSession.Responders
            ' A responder's team is the first answer picked in their last response to the team
            ' question; a responder with no valid pick is left out.
            Dim picks As List(Of Integer) = AnswerIndexes(teamQuestion, LastResponse(teamQuestion, responder))
            If picks.Count = 0 Then Continue For
            Dim responded As Boolean = False
            Dim points As Integer = 0
            For Each q As ITTMultiChoiceQuestion In questions
                Dim response As String = LastResponse(q.Base, responder)
                ' An unanswered question scores nothing and does not make the responder count as
                ' responding; a wrong answer still does.
                If response Is Nothing Then Continue For
                responded = True
                If IsCorrect(q, AnswerIndexes(q.MCBase, response)) Then points += 1
            Next
            ' A non-responder counted here adds 1 to Members and 0 to Total, which lowers the
            ' team's average.
            If responded OrElse IncludeNonResponders Then
                teams(picks(0)).Members += 1
                teams(picks(0)).Total += points
            End If
        Next
        ' Removed before Key is set, which also keeps Average from dividing by zero members.
        teams.RemoveAll(Function(t) t.Members = 0)
        For Each team As TeamResult In teams
            team.Key = If(ReportSummaryType = SummaryType.Average, Average(team), team.Total)
        Next
        Return teams
    End Function

    Private Shared Function Average(ByVal team As TeamResult) As Double
        Return team.Total / team.Members
    End Function

    ''' <summary>
    ''' Gives the response of the last entry in the device's history, or Nothing when there is no
    ''' history or it is empty.
    ''' </summary>
    Private Shared Function LastResponse(ByVal question As TTQuestion, ByVal responder As TTResponder) As String
        Dim history As ResponseHistory = question.ResponseHistory(responder.DeviceID)
        If history Is Nothing OrElse history.ResponseHistory.Count = 0 Then Return Nothing
        Return history.ResponseHistory.Last().Response
    End Function

    ''' <summary>
    ''' The answers that the keypad digits pick: the digit itself with "0, 1, 2" bullets, else "1"
    ''' is the first answer and "0" the tenth.
    ''' </summary>
    Private Shared Function AnswerIndexes(ByVal question As MultiChoiceQuestion, ByVal response As String) As List(Of Integer)
        ' For example, with non-zero bullets "3" maps to (3 + 9) Mod 10 = 2, the third answer, and
        ' "0" maps to 9; with Zero bullets "3" stays 3. Non-digits, repeats and indexes past the
        ' answer count are dropped, and picks keep the order they were typed in.
        Dim picks As New List(Of Integer)
        For Each c As Char In If(response, "")
            If Not Char.IsDigit(c) Then Continue For
            Dim index As Integer = CInt(c.ToString())
            If question.BulletStyle <> eBulletStyle.Zero Then index = (index + 9) Mod 10
            If index < question.Answers.Count AndAlso Not picks.Contains(index) Then picks.Add(index)
        Next
        Return picks
    End Function

    ''' <summary>
    ''' A multi response is correct when it picks exactly the correct answers, a single response
    ''' when its answer is a correct one.
    ''' </summary>
    Private Shared Function IsCorrect(ByVal question As ITTMultiChoiceQuestion, ByVal picks As List(Of Integer)) As Boolean
        ' A response with no valid pick is never correct.
        If picks.Count = 0 Then Return False
        If question.TPQuestionType = TTQuestionType.MultiResponse Then
            ' Every answer must be picked exactly when it is correct: if answers 0 and 2 are
            ' correct, picks {0, 2} pass, while {0} or {0, 1, 2} fail.
            Return Enumerable.Range(0, question.AnswerCount).All(Function(i) picks.Contains(i) = question.Answers(i).IsCorrect)
        End If
        ' A single response is judged by its last pick, so with non-zero bullets "13" is scored on
        ' the answer for 3.
        Return question.Answers(picks.Last()).IsCorrect
    End Function

    Public Overrides Function GetOptions(ByVal browser As WebBrowser) As BaseReportOptions
        ' The panel is given this report and the browser it appears beside.
        Return New TeamPointsOptions(Me, browser) With {.Name = "pnlReportOptions"}
    End Function

    ''' <summary>
    ''' This report supplies no export data.
    ''' </summary>
    Protected Overrides Function InitializeExportData() As TTJavaLibrary.TTBaseExportData
        ' Returning Nothing makes InitiateReport skip FillExportData, so ExportData stays Nothing
        ' for this report.
        Return Nothing
    End Function
End Class
