Imports System.Net

''' <summary>
''' Check for Updates: reads the latest version from the update URL setting (a text file holding
''' a version number) and tells the user whether it is newer than this one.
''' </summary>
Public Module frmUpdates
    Public Sub CheckForUpdates()
        TTUI.TTMsgBox.ShowForm(UpdateMessage(), , My.Resources.Localization.CheckForUpdates)
    End Sub

    Friend Function UpdateMessage() As String
        Try
            Dim latest As Version
            Dim current As Version = GetType(frmUpdates).Assembly.GetName().Version
            Using client As New WebClient
                latest = New Version(client.DownloadString(Common.g_oSettings.updateUrl).Trim)
            End Using
            If latest > current Then
                Return Common.DisplayString(My.Resources.Localization.UpdateAvailable, latest)
            End If
            Return Common.DisplayString(My.Resources.Localization.NoUpdateAvailable, current)
        Catch ex As Exception
            TTLog.LogMessage(TTLog.LogEventType.Error, "Check for updates", ex.Message)
            Return My.Resources.Localization.UpdateCheckFailed
        End Try
    End Function
End Module
