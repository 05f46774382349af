''' <summary>
''' A repository layout: the application, documents and repository directories of one version.
''' CopyTo moves an older layout's data into the current one.
''' </summary>
Public MustInherit Class Migrator

    Public Property ApplicationDirectory As String
    Public Property DocumentsDirectory As String
    Public Property RepositoryDirectory As String
    Public Property Version As Version
    Public Property IsInstall As Boolean
    Public Property SettingsPath As String
    ''' <summary>The sections (Localization.SectionX) that moved, and those that failed.</summary>
    Public ReadOnly Property MigratedSections As New List(Of String)
    Public ReadOnly Property FailedSections As New List(Of String)

    Friend MustOverride Sub HandleRepository(newRepository As Migrator, result As MigrationResult)

    Friend MustOverride Sub HandleSessions(newRepository As Migrator, result As MigrationResult)

    ''' <summary>Runs once all the data has moved.</summary>
    Friend Overridable Sub EndMigration()
    End Sub

    ''' <summary>
    ''' Copies the repository, then the sessions. A section that fails stops the copy: it is
    ''' logged, EndMigration does not run and the result is False. On success the new documents
    ''' folder gets its Sessions folder, which ends the first run.
    ''' </summary>
    Public Overridable Function CopyTo(newRepository As Migrator) As Boolean
        Repository._initializationText = My.Resources.Localization.CopyingRepositoryData
        Dim result As New MigrationResult
        Try
            HandleRepository(newRepository, result)
            HandleSessions(newRepository, result)
        Catch ex As Exception
            TTLog.LogMessage(TTLog.LogEventType.ErrorEvent, "Migration of version " & Version?.ToString() & " failed", ex)
            Return False
        End Try
        EndMigration()
        FileUtilities.Instance.CreateDirectory(newRepository.DocumentsDirectory + "Sessions")
        Return True
    End Function

End Class

''' <summary>
''' The current layout, the target of every migration; it has nothing to move itself.
''' </summary>
Public Class TP9Migrator
    Inherits Migrator

    Friend Overrides Sub HandleRepository(newRepository As Migrator, result As MigrationResult)
    End Sub

    Friend Overrides Sub HandleSessions(newRepository As Migrator, result As MigrationResult)
    End Sub
End Class

''' <summary>
''' Handed to each step of a migration; the steps record what moved in the migrator's sections.
''' </summary>
Public Class MigrationResult
End Class
