Imports Lorvonia.Repository
Imports TurningAccountLib.TurningAccount

''' <summary>
''' The program's start: log, settings, devices, sign-in, repository, recovery, then the About
''' window, which stands where the main window would be.
''' </summary>
Module StartUp
    Public Sub Main()
        Application.EnableVisualStyles()
        TTLog.Initialize()
        Common.g_oSettings = DraleZaSettings.Load(DraleZaSettings.DefaultFile)
        ResponseDevices.ReadDevices()
        AddHandler Repository.DisplayMessage, AddressOf DisplayMessage

        If SignIn() Then
            Try
                OpenRepository()
                Application.Run(New frmAbout)
            Catch ex As RepositoryMigration.MigrationAbortException
                ' Abort in the migration's message ends the program.
            End Try
        End If
        TTLog.Terminate()
    End Sub

    ''' <summary>
    ''' Shows the sign-in window until it sets loginResult; True when the user signed in.
    ''' </summary>
    Friend Function SignIn() As Boolean
        Dim login As New frmLogin
        login.Show()
        Do Until My.Application.Terminating
            Application.DoEvents()
            Threading.Thread.Sleep(10)
            Select Case login.loginResult
                Case AuthenticationResult.Success, AuthenticationResult.LocalSuccess, AuthenticationResult.Cancelled
                    Exit Do
            End Select
        Loop
        login.Dispose()
        Return login.loginResult = AuthenticationResult.Success OrElse login.loginResult = AuthenticationResult.LocalSuccess
    End Function

    ''' <summary>
    ''' Hands the repository the sign-in's account (a signed-in user's own, named by the sign-in
    ''' service), migrates an older repository at the first run and ends that run by creating the
    ''' Sessions folder, then offers a session left unsaved.
    ''' </summary>
    Friend Sub OpenRepository()
        Repository.UserAccount = If(frmLogin.UserAccount, New SignedInUserAccount(TurningAccountLib.TurningAccount.Email))
        Dim current As Migrator = RepositoryMigration.DetectCurrentRepository()
        If RepositoryMigration.IsFirstRun(current) Then
            RepositoryMigration.DetectOldRepository()?.CopyTo(current)
            FileUtilities.Instance.CreateDirectory(current.DocumentsDirectory & "Sessions")
        End If
        Recovery.CheckForRecoveryData()
    End Sub

    Private Sub DisplayMessage(text As String, style As MsgBoxStyle, title As String, ByRef result As MsgBoxResult)
        result = TTUI.TTMsgBox.ShowForm(text, style, title)
    End Sub
End Module
