Imports Lorvonia.TTSessionLibrary

''' <summary>
''' The report choices kept while the program runs; the session log shows every kind of entry at first.
''' </summary>
Public Class TTReportSettings
    Implements ITTReportSettings

    ''' <summary>
    ''' Every Boolean here starts False and every enum starts at its first member, except the four
    ''' session log switches below.
    ''' </summary>
    Public Property OpenReportExportChecked As Boolean Implements ITTReportSettings.OpenReportExportChecked
    ''' <summary>
    ''' Kept apart from OpenReportExportChecked; the two are stored independently.
    ''' </summary>
    Public Property OpenReportExportValue As Boolean Implements ITTReportSettings.OpenReportExportValue
    Public Property ShowQuestionStats As Boolean Implements ITTReportSettings.ShowQuestionStats
    Public Property ShowDifficultyIndex As Boolean Implements ITTReportSettings.ShowDifficultyIndex
    Public Property ShowScreenshots As Boolean Implements ITTReportSettings.ShowScreenshots
    Public Property ResultsByQuestion_ShowOverallStandards As Boolean Implements ITTReportSettings.ResultsByQuestion_ShowOverallStandards
    Public Property ResultsByQuestion_ShortAnswerNumericResponseAmount As TTResultsByQuestionReport.ResponseAmount Implements ITTReportSettings.ResultsByQuestion_ShortAnswerNumericResponseAmount
    Public Property ShowEssayResponses As Boolean Implements ITTReportSettings.ShowEssayResponses
    Public Property ShowWordClouds As Boolean Implements ITTReportSettings.ShowWordClouds
    Public Property ShowCorrectAnswers As Boolean Implements ITTReportSettings.ShowCorrectAnswers
    Public Property ShowAnswerChoices As Boolean Implements ITTReportSettings.ShowAnswerChoices
    Public Property ShowResponseHistory As Boolean Implements ITTReportSettings.ShowResponseHistory
    Public Property ShowResponseTimes As Boolean Implements ITTReportSettings.ShowResponseTimes
    Public Property ResultsByParticipant_ShowOverallStandards As Boolean Implements ITTReportSettings.ResultsByParticipant_ShowOverallStandards
    Public Property ShowActiveParticipantsOnly As Boolean Implements ITTReportSettings.ShowActiveParticipantsOnly
    ''' <summary>
    ''' Created empty, so callers can add to it without a Nothing check; the same holds for
    ''' AttendanceParticipantInfo.
    ''' </summary>
    Public Property ParticipantInfo As List(Of String) = New List(Of String) Implements ITTReportSettings.ParticipantInfo
    Public Property ActiveParticipantsOnly As Boolean Implements ITTReportSettings.ActiveParticipantsOnly
    Public Property QuestionResultType As TTResultsDetailReport.QuestionResultType Implements ITTReportSettings.QuestionResultType
    Public Property AnswersExpanded As Boolean Implements ITTReportSettings.AnswersExpanded
    Public Property ShowTotalPoints As Boolean Implements ITTReportSettings.ShowTotalPoints
    Public Property ShowScore As Boolean Implements ITTReportSettings.ShowScore
    Public Property AttendanceParticipantInfo As List(Of String) = New List(Of String) Implements ITTReportSettings.AttendanceParticipantInfo
    Public Property AttendanceDisplayType As TTAttendanceReport.AttendanceDisplayType Implements ITTReportSettings.AttendanceDisplayType
    Public Property AttendanceCalculationType As TTAttendanceReport.AttendanceCalculationType Implements ITTReportSettings.AttendanceCalculationType
    Public Property AttendanceParticipantType As TTAttendanceReport.AttendanceParticipantType Implements ITTReportSettings.AttendanceParticipantType
    Public Property ShowUnassignedDevices As Boolean Implements ITTReportSettings.ShowUnassignedDevices
    Public Property Demographic_ShowQuestionStats As Boolean Implements ITTReportSettings.Demographic_ShowQuestionStats
    Public Property Demographic_ShowScreenshots As Boolean Implements ITTReportSettings.Demographic_ShowScreenshots
    Public Property Demographic_ShowOverallStandards As Boolean Implements ITTReportSettings.Demographic_ShowOverallStandards
    ''' <summary>
    ''' A separate amount from ResultsByQuestion_ShortAnswerNumericResponseAmount; both start at
    ''' All.
    ''' </summary>
    Public Property Demographic_ShortAnswerNumericResponseAmount As TTResultsByQuestionReport.ResponseAmount Implements ITTReportSettings.Demographic_ShortAnswerNumericResponseAmount
    Public Property ResponseDisplayType As TTDemographicComparisonReport.ResponseDisplayType Implements ITTReportSettings.ResponseDisplayType
    Public Property DisplayCharts As Boolean Implements ITTReportSettings.DisplayCharts
    Public Property DisplayTotals As Boolean Implements ITTReportSettings.DisplayTotals
    Public Property ShowFirstQuestion As Boolean Implements ITTReportSettings.ShowFirstQuestion
    Public Property ShowSecondQuestion As Boolean Implements ITTReportSettings.ShowSecondQuestion
    ''' <summary>
    ''' These four are the only properties whose start value is True.
    ''' </summary>
    Public Property ShowSessionEvents As Boolean = True Implements ITTReportSettings.ShowSessionEvents
    Public Property ShowMessaging As Boolean = True Implements ITTReportSettings.ShowMessaging
    Public Property ShowParticipantEvents As Boolean = True Implements ITTReportSettings.ShowParticipantEvents
    Public Property ShowResponseEvents As Boolean = True Implements ITTReportSettings.ShowResponseEvents
    ''' <summary>
    ''' Starts as Nothing and holds a TTResponder object, not a device ID.
    ''' </summary>
    Public Property ResponderFilter As TTResponder Implements ITTReportSettings.ResponderFilter
    ''' <summary>
    ''' Starts at Total and Points, the first members of TTTeamPointsReport's SummaryType and
    ''' SortType. TTTeamPointsReport copies this and the next three team settings into its own
    ''' properties when it is constructed.
    ''' </summary>
    Public Property TeamPointSummary As TTTeamPointsReport.SummaryType Implements ITTReportSettings.TeamPointSummary
    Public Property TeamSortType As TTTeamPointsReport.SortType Implements ITTReportSettings.TeamSortType
    Public Property TeamHighlightTop As Boolean Implements ITTReportSettings.TeamHighlightTop
    Public Property TeamShowNonResponders As Boolean Implements ITTReportSettings.TeamShowNonResponders
    ''' <summary>
    ''' Free text kept with the other settings; nothing here reads or checks it.
    ''' </summary>
    Public Property UserState As String Implements ITTReportSettings.UserState
    ''' <summary>
    ''' Chart colors keyed by index; only the indexes that were set are stored.
    ''' </summary>
    Private ReadOnly _chartColors As New Dictionary(Of Integer, Color)

    ''' <summary>
    ''' The default property, so settings(2) reads or writes the color at index 2. An index that was
    ''' never set reads as Color.Empty, because TryGetValue leaves value at its default when the key
    ''' is missing.
    ''' </summary>
    Default Public Property AWChartColors(ByVal Index As Integer) As Color Implements ITTReportSettings.AWChartColors
        Get
            Dim value As Color = Color.Empty
            _chartColors.TryGetValue(Index, value)
            Return value
        End Get
        Set(value As Color)
            ' Adds the index or replaces the color stored there; any Integer is accepted, negative
            ' ones included.
            _chartColors(Index) = value
        End Set
    End Property
End Class

Public Module ReportGlobals
    ''' <summary>
    ''' The one settings object shared by the reports, typed by the interface. Reports read it in
    ''' their property initializers, so a report built before a change keeps the old values.
    ''' </summary>
    Public g_oSettings As ITTReportSettings = New TTReportSettings()
End Module

''' <summary>The option types that ITTReportSettings names.</summary>
Public NotInheritable Class TTResultsByQuestionReport
    ''' <summary>
    ''' All is the default for properties of this type.
    ''' </summary>
    Public Enum ResponseAmount
        All
        TopTen
    End Enum
End Class

Public NotInheritable Class TTResultsDetailReport
    ''' <summary>
    ''' Response, the first member, is the default for QuestionResultType.
    ''' </summary>
    Public Enum QuestionResultType
        Response
        Points
    End Enum
End Class

Public NotInheritable Class TTAttendanceReport
    ''' <summary>
    ''' Present, Sessions and All, the first members of these three enums, are the defaults of the
    ''' attendance settings.
    ''' </summary>
    Public Enum AttendanceDisplayType
        Present
        Percentage
    End Enum
    Public Enum AttendanceCalculationType
        Sessions
        Questions
    End Enum
    Public Enum AttendanceParticipantType
        All
        Active
    End Enum
End Class

Public NotInheritable Class TTDemographicComparisonReport
    ''' <summary>
    ''' Count is the default for ResponseDisplayType.
    ''' </summary>
    Public Enum ResponseDisplayType
        Count
        Percent
    End Enum
End Class
