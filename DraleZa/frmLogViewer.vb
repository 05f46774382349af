Imports System.IO

''' <summary>
''' The log viewer (Ctrl+Alt+L on the sign-in window): lists the log files in TTLog's folder and
''' shows the chosen one.
''' </summary>
Public Class frmLogViewer
    Inherits Form

    Friend Shared ReadOnly LogDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories\Logs"
    Friend WithEvents lstFiles As New ListBox With {.Dock = DockStyle.Left, .Width = 280, .DisplayMember = "Name"}
    Friend txtLog As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False}

    Public Sub New()
        Text = My.Resources.Localization.LogViewer
        Size = New Size(900, 500)
        Controls.Add(txtLog)
        Controls.Add(lstFiles)
        If Directory.Exists(LogDirectory) Then
            lstFiles.Items.AddRange(New DirectoryInfo(LogDirectory).GetFiles().OrderByDescending(Function(f) f.Name).ToArray)
        End If
        If lstFiles.Items.Count > 0 Then lstFiles.SelectedIndex = 0
    End Sub

    Public Shared Sub ShowLogViewer()
        Dim viewer As New frmLogViewer
        viewer.Show()
    End Sub

    Private Sub lstFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFiles.SelectedIndexChanged
        ' The current log may be held open by TTLog; then the reason is shown instead.
        Try
            Using reader As New StreamReader(New FileStream(CType(lstFiles.SelectedItem, FileInfo).FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                txtLog.Text = reader.ReadToEnd
            End Using
        Catch ex As IOException
            txtLog.Text = ex.Message
        End Try
    End Sub
End Class
