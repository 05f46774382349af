' Lets a session left in the active session folder as a recovery file be offered to the user for
' saving, and then removes it. CheckForRecoveryData loads TTSession.dat, or TTSession.xml when
' there is no .dat. It passes the loaded session to PromptSaveRecoveredSession, which asks the
' user and shows a save dialog. It then deletes both recovery files, so the offer is made only
' once.
Imports System.IO
Imports System.Windows.Forms
Imports Lorvonia.TTSessionLibrary

Public Module Recovery

    ''' <summary>
    ''' True when either recovery file exists. The file names are appended directly to
    ''' Repository.ActiveSessionPath, so that path must end with a separator.
    ''' </summary>
    Public ReadOnly Property HasRecoveryData() As Boolean
        Get
            Return File.Exists(Repository.ActiveSessionPath + "TTSession.dat") OrElse File.Exists(Repository.ActiveSessionPath + "TTSession.xml")
        End Get
    End Property

    ''' <summary>
    ''' Check to see if the user has unsaved session to save before closing
    ''' DraleZa.
    ''' </summary>
    Public Sub CheckForRecoveryData()
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent)

        Dim recoveredSession As TTSession = Nothing

        ' When both files exist, only the .dat file is loaded; the .xml file is still deleted
        ' below.
        If System.IO.File.Exists(Repository.ActiveSessionPath + "TTSession.dat") Then
            recoveredSession = LorvoniaFileIO.LoadSessionData(Repository.ActiveSessionPath + "TTSession.dat")
        ElseIf System.IO.File.Exists(Repository.ActiveSessionPath + "TTSession.xml") Then
            recoveredSession = LorvoniaFileIO.LoadSessionData(Repository.ActiveSessionPath + "TTSession.xml")
        End If

        If recoveredSession IsNot Nothing Then
            PromptSaveRecoveredSession(recoveredSession)
        End If

        ' Runs whether the user saved, declined, or cancelled, and also when loading gave Nothing.
        DeleteRecoveryFiles()
    End Sub

    ''' <summary>
    ''' Nothing happens unless the user answers Yes, and nothing is written unless the save dialog
    ''' is confirmed.
    ''' </summary>
    Private Sub PromptSaveRecoveredSession(oSession As TTSession)
        If oSession IsNot Nothing Then
            If Repository.RaiseDisplayMessage(Common.DisplayString(My.Resources.Localization.UnsavedResponseData,
                                                            My.Application.Info.ProductName), MsgBoxStyle.YesNo, My.Application.Info.ProductName) = MsgBoxResult.Yes Then
                ' A session with no working directory is given the active session path so it has
                ' one before being saved.
                If oSession.WorkingDirectory Is Nothing OrElse oSession.WorkingDirectory = String.Empty Then
                    oSession.WorkingDirectory = Repository.ActiveSessionPath
                End If
                Dim oDialog As SaveFileDialog = New SaveFileDialog()
                oDialog.InitialDirectory = Repository.SessionDirectory
                oDialog.FileName = Repository.DefaultSessionName(Now)
                oDialog.Filter = Repository.SessionFilter
                ' Any dialog result other than Cancel is taken as confirmation.
                If (oDialog.ShowDialog() <> DialogResult.Cancel) Then
                    oSession.FileName = oDialog.FileName
                    oSession.Name = oSession.PlainFileName
                    ' Repository.UpdateLater and Repository.SecondarySave run only when
                    ' SaveSessionFile reports OK.
                    If (LorvoniaFileIO.SaveSessionFile(oSession, Nothing, oSession.FileName, False) = DialogResult.OK) Then
                        Repository.UpdateLater(oSession.FileName)
                        Repository.SecondarySave(oSession.FileName)
                    End If
                End If
            End If
        End If

    End Sub

    Public Function BackupSessionData(oSession As TTSession) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Delete data and xml recovery files.
    ''' </summary>
    Public Sub DeleteRecoveryFiles()
        If System.IO.File.Exists(Repository.ActiveSessionPath + "TTSession.dat") Then
            System.IO.File.Delete(Repository.ActiveSessionPath + "TTSession.dat")
        End If

        If System.IO.File.Exists(Repository.ActiveSessionPath + "TTSession.xml") Then
            System.IO.File.Delete(Repository.ActiveSessionPath + "TTSession.xml")
        End If
    End Sub

End Module
