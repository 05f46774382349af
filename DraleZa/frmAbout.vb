' Shows the about dialog: the constructor sets the title and enables update checking only outside
' beta builds, the Load handler fills the labels from localized format strings, and the button and
' link hand off to update checking and opening a web page.
Imports Lorvonia.Repository

Public Class frmAbout
    Const ALVATRA_URL As String = "http://www.vendor-company.example"

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = Common.DisplayString(My.Resources.Localization.AboutX, My.Application.Info.ProductName)
        Me.btnCheckForUpdates.Enabled = Not TTConfig.isBeta
    End Sub

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TTLog.LogTrace(TTLog.LogEventType.FunctionEntry)

        Me.lblVersion.Text = Common.DisplayString(My.Resources.Localization.VersionX, Me.ProductVersion)
        ' Uses the current UI culture's native name, so a German UI culture shows as "Deutsch".
        Me.lblLanguage.Text = Common.DisplayString(My.Resources.Localization.LanguageX, Threading.Thread.CurrentThread.CurrentUICulture.NativeName)
        Me.lblCopyright.Text = Common.DisplayString(My.Resources.Localization.CopyrightNotice, "©", CStr(Now.Year), "Vendor Company, LLC")
        Me.lblRegion.Text = Common.DisplayString(My.Resources.Localization.RegionX, TTConfig.DisplayName)
    End Sub

    Private Sub btnCheckForUpdates_Click(sender As Object, e As EventArgs) Handles btnCheckForUpdates.Click
        frmUpdates.CheckForUpdates()
    End Sub

    Private Sub llAlvaTra_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llAlvaTra.LinkClicked
        ' Any exception from opening the page is swallowed, so a failed click shows no error.
        Try
            TTUI.Common.ShowUrl(ALVATRA_URL)
        Catch
        End Try
    End Sub

End Class
