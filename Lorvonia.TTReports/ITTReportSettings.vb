' Declares the read/write options used to configure reports, grouped by report kind through name
' prefixes and typed with enumerations nested in the session library's report classes. Any
' implementing class must supply every property, including the single indexed default property.
Imports Lorvonia.TTSessionLibrary

Public Interface ITTReportSettings
    Property OpenReportExportChecked() As Boolean
    Property OpenReportExportValue() As Boolean
    Property ShowQuestionStats() As Boolean
    Property ShowDifficultyIndex As Boolean
    Property ShowScreenshots As Boolean
    ''' <summary>
    ''' Overall-standards and short-answer numeric settings recur as distinct members under the
    ''' ResultsByQuestion_, ResultsByParticipant_ and Demographic_ prefixes, so each report section
    ''' carries its own value.
    ''' </summary>
    Property ResultsByQuestion_ShowOverallStandards As Boolean
    Property ResultsByQuestion_ShortAnswerNumericResponseAmount As TTResultsByQuestionReport.ResponseAmount
    Property ShowEssayResponses As Boolean
    Property ShowWordClouds As Boolean
    Property ShowCorrectAnswers As Boolean
    Property ShowAnswerChoices As Boolean
    Property ShowResponseHistory As Boolean
    Property ShowResponseTimes As Boolean
    Property ResultsByParticipant_ShowOverallStandards As Boolean
    Property ShowActiveParticipantsOnly As Boolean
    Property ParticipantInfo() As List(Of String)
    ''' <summary>
    ''' This is a separate member from ShowActiveParticipantsOnly, so implementers must provide
    ''' both.
    ''' </summary>
    Property ActiveParticipantsOnly As Boolean
    Property QuestionResultType() As TTResultsDetailReport.QuestionResultType
    Property AnswersExpanded() As Boolean
    Property ShowTotalPoints() As Boolean
    Property ShowScore() As Boolean
    Property AttendanceParticipantInfo() As List(Of String)
    Property AttendanceDisplayType() As TTAttendanceReport.AttendanceDisplayType
    Property AttendanceCalculationType() As TTAttendanceReport.AttendanceCalculationType
    Property AttendanceParticipantType() As TTAttendanceReport.AttendanceParticipantType
    Property ShowUnassignedDevices() As Boolean
    Property Demographic_ShowQuestionStats() As Boolean
    Property Demographic_ShowScreenshots() As Boolean
    Property Demographic_ShowOverallStandards() As Boolean
    Property Demographic_ShortAnswerNumericResponseAmount() As TTResultsByQuestionReport.ResponseAmount
    Property ResponseDisplayType() As TTDemographicComparisonReport.ResponseDisplayType
    Property DisplayCharts() As Boolean
    Property DisplayTotals() As Boolean
    Property ShowFirstQuestion() As Boolean
    Property ShowSecondQuestion() As Boolean
    Property ShowSessionEvents As Boolean
    Property ShowMessaging As Boolean
    Property ShowParticipantEvents As Boolean
    Property ShowResponseEvents As Boolean
    ''' <summary>
    ''' The filter is a TTResponder object rather than a flag or enumeration.
    ''' </summary>
    Property ResponderFilter As TTResponder
    Property TeamPointSummary As TTTeamPointsReport.SummaryType
    Property TeamSortType As TTTeamPointsReport.SortType
    Property TeamHighlightTop As Boolean
    Property TeamShowNonResponders As Boolean
    ''' <summary>
    ''' Because this property is Default, callers can write settings(i) instead of
    ''' settings.AWChartColors(i). VB permits a default property only when it takes a parameter, as
    ''' Index does here. This declaration sets no bound on Index.
    ''' </summary>
    Default Property AWChartColors(ByVal Index As Integer) As Color
    Property UserState As String

End Interface
