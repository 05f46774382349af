''' <summary>
''' Provides the option controls for the team points report, loading sort type, summary type,
''' top-score highlighting and non-responder display from g_oSettings. Each control change sets the
''' matching property on the report and in g_oSettings. Once loading has finished, each change also
''' regenerates the report from the browser's DocumentText. While InitializeOptions assigns the
''' controls, _isLoading is true, so the change events it raises update the values without
''' regenerating the report.
''' </summary>
Public Class TeamPointsOptions : Inherits BaseReportOptions

    Private _report As TTTeamPointsReport
    Private _browser As WebBrowser
    Private _isLoading As Boolean = False

    Public Sub New(ByVal report As TTTeamPointsReport, ByVal browser As WebBrowser)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _report = report
        _browser = browser
        InitializeOptions()
    End Sub

    Private Sub InitializeOptions()
        _isLoading = True

        'assign all the values from the report object to the form control
        cboSortType.SelectedIndex = CType(g_oSettings.TeamSortType, Integer)
        cboSummaryType.SelectedIndex = CType(g_oSettings.TeamPointSummary, Integer)
        chkTopScores.Checked = g_oSettings.TeamHighlightTop
        chkNonResponders.Checked = g_oSettings.TeamShowNonResponders

        _isLoading = False
    End Sub

    Private Sub chkTopScores_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTopScores.CheckedChanged
        ' Unlike the session log panel, each handler here updates both the live report object and
        ' the saved setting, so the two stay in step.
        _report.HighLightTopScores = chkTopScores.Checked
        g_oSettings.TeamHighlightTop = chkTopScores.Checked
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub cboSummaryType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSummaryType.SelectedIndexChanged
        ' The same index is cast into TTTeamPointsReport.SummaryType for both the report and the
        ' setting.
        _report.ReportSummaryType = CType(cboSummaryType.SelectedIndex, TTTeamPointsReport.SummaryType)
        g_oSettings.TeamPointSummary = CType(cboSummaryType.SelectedIndex, TTTeamPointsReport.SummaryType)
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub cboSortType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSortType.SelectedIndexChanged
        _report.ReportSortType = CType(cboSortType.SelectedIndex, TTTeamPointsReport.SortType)
        g_oSettings.TeamSortType = CType(cboSortType.SelectedIndex, TTTeamPointsReport.SortType)
        ' Regeneration uses the browser's current DocumentText, as in the other handlers.
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub chkNonResponders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNonResponders.CheckedChanged
        _report.IncludeNonResponders = chkNonResponders.Checked
        g_oSettings.TeamShowNonResponders = chkNonResponders.Checked
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub
End Class
