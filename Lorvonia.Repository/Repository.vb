Imports System.IO

''' <summary>
''' Where this user's repository data and session files are, the repository's encryption, and the
''' messages the repository asks the program to show. Every directory ends with a separator.
''' </summary>
Public Module Repository

    Public Enum EncryptionChanged
        None
        EncryptedToUnencrypted
        UnEncryptedToEncrypted
        AlteredEncryption
    End Enum

    Public Const TurningPhoneNumber As String = "1-800-555-0100"
    Public Const SessionFilter As String = "Session files (*.dat)|*.dat|XML session files (*.xml)|*.xml"

    ''' <summary>
    ''' Raised by RaiseDisplayMessage; the handler shows the text and sets result to the answer.
    ''' </summary>
    Public Event DisplayMessage(text As String, style As MsgBoxStyle, title As String, ByRef result As MsgBoxResult)

    Private ReadOnly _repositoriesRoot As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DraleZa8", "Repositories") & Path.DirectorySeparatorChar
    Private _userAccount As IUserAccount
    Friend _repositoryConfig As RepositoryConfig
    Friend _repositoryDataDirectory As String = _repositoriesRoot
    Friend _masterDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "DraleZa9") & Path.DirectorySeparatorChar
    ''' <summary>The sessions folder the settings name; "$" in discovered.dat stands for it.</summary>
    Friend _settingsBasedSessionsPath As String = _masterDirectory & "Sessions" & Path.DirectorySeparatorChar
    ''' <summary>What the repository is doing while it starts, for a splash screen.</summary>
    Friend _initializationText As String = ""

    ''' <summary>
    ''' The signed-in account; its repository data lives in a folder of its own.
    ''' </summary>
    Public Property UserAccount As IUserAccount
        Get
            Return _userAccount
        End Get
        Set(value As IUserAccount)
            _userAccount = value
            _repositoryDataDirectory = _repositoriesRoot & If(value Is Nothing, "", value.RepositoryDirectoryName & Path.DirectorySeparatorChar)
            _repositoryConfig = RepositoryConfig.Load(_repositoryDataDirectory & "repository.config")
        End Set
    End Property

    Public ReadOnly Property RepositoryDataDirectory As String
        Get
            Return _repositoryDataDirectory
        End Get
    End Property

    ''' <summary>The folder the recovery files of a running session are written to.</summary>
    Public ReadOnly Property ActiveSessionPath As String
        Get
            Return _repositoryDataDirectory
        End Get
    End Property

    Public ReadOnly Property DefaultMasterDirectory As String
        Get
            Return _masterDirectory
        End Get
    End Property

    Public ReadOnly Property SessionDirectory As String
        Get
            Return _settingsBasedSessionsPath
        End Get
    End Property

    Public Function DefaultSessionName(time As Date) As String
        Return "Session " & time.ToString("yyyy-MM-dd HH-mm")
    End Function

    Public Function RaiseDisplayMessage(text As String, style As MsgBoxStyle, title As String) As MsgBoxResult
        Dim result As MsgBoxResult = MsgBoxResult.Cancel
        RaiseEvent DisplayMessage(text, style, title, result)
        Return result
    End Function

    ''' <summary>
    ''' The repository's settings as its repository.config stood when the program read it.
    ''' </summary>
    Private Function CurrentConfig() As RepositoryConfig
        If _repositoryConfig Is Nothing Then _repositoryConfig = RepositoryConfig.Load(_repositoryDataDirectory & "repository.config")
        Return _repositoryConfig
    End Function

    Public Function BuildDefaultEncryption() As ILorvoniaEncryption
        Return CurrentConfig().CreateEncryption()
    End Function

    ''' <summary>
    ''' Compares the repository's encryption with the one that the data now in the repository
    ''' folder was written with (the repository.config on disk, e.g. one copied from an older
    ''' repository), which is handed back in oldEncryption.
    ''' </summary>
    Public Function DetectEncryptionChange(ByRef oldEncryption As ILorvoniaEncryption) As EncryptionChanged
        Dim current As ILorvoniaEncryption = BuildDefaultEncryption()
        oldEncryption = RepositoryConfig.Load(_repositoryDataDirectory & "repository.config").CreateEncryption()
        If oldEncryption.GetType() Is current.GetType() Then
            Return EncryptionChanged.None
        ElseIf TypeOf oldEncryption Is NoEncryption Then
            Return EncryptionChanged.UnEncryptedToEncrypted
        ElseIf TypeOf current Is NoEncryption Then
            Return EncryptionChanged.EncryptedToUnencrypted
        End If
        Return EncryptionChanged.AlteredEncryption
    End Function

    ''' <summary>
    ''' Records a saved session in the repository's list, discovered.dat.
    ''' </summary>
    Public Sub UpdateLater(fileName As String)
        Dim migrator As New TP7Migrator With {.DocumentsDirectory = DefaultMasterDirectory}
        Dim listFile As String = _repositoryDataDirectory & "discovered.dat"
        Dim encryption As ILorvoniaEncryption = BuildDefaultEncryption()
        Dim files As New List(Of TTRepositoryFile)
        If FileUtilities.Instance.FileExists(listFile) Then files = migrator.ReadDiscoveredFiles(listFile, encryption)
        files.RemoveAll(Function(f) String.Equals(f.Path, fileName, StringComparison.OrdinalIgnoreCase))
        files.Add(New TTRepositoryFile(fileName, Guid.NewGuid(), Now))
        migrator.WriteDiscoveredFiles(listFile, files, encryption)
    End Sub

    ''' <summary>
    ''' Copies a saved session to the secondary save folder that repository.config names, if any.
    ''' </summary>
    Public Sub SecondarySave(fileName As String)
        Dim folder As String = CurrentConfig().SecondarySaveDirectory
        If String.IsNullOrEmpty(folder) Then Return
        FileUtilities.Instance.CreateDirectory(folder)
        FileUtilities.Instance.FileCopy(fileName, Path.Combine(folder, Path.GetFileName(fileName)), True)
    End Sub

End Module

Public Interface IUserAccount
    ReadOnly Property RepositoryDirectoryName As String
End Interface

Public Class GuestUserAccount
    Implements IUserAccount

    Public ReadOnly Property RepositoryDirectoryName As String Implements IUserAccount.RepositoryDirectoryName
        Get
            Return "Guest"
        End Get
    End Property
End Class

''' <summary>
''' The account of a user whom the sign-in service signed in; its data is kept under the user's name.
''' </summary>
Public Class SignedInUserAccount
    Implements IUserAccount

    Public ReadOnly Property RepositoryDirectoryName As String Implements IUserAccount.RepositoryDirectoryName

    Public Sub New(userName As String)
        RepositoryDirectoryName = userName
    End Sub
End Class

''' <summary>
''' The account of a receiver that holds a licence; its data is kept under the receiver's name.
''' </summary>
Public Class ReceiverUserAccount
    Implements IUserAccount

    Private ReadOnly _receiver As String
    Private ReadOnly _license As Turning.TTResponseSources.TTReceiverLicense

    Public Sub New(LicensedReceiver As String, ReceiverLicense As Turning.TTResponseSources.TTReceiverLicense)
        _receiver = LicensedReceiver
        _license = ReceiverLicense
    End Sub

    ''' <summary>Date.MinValue, long expired, when the receiver reports no licence.</summary>
    Public ReadOnly Property LicenseExpiration As Date
        Get
            Return If(_license Is Nothing, Date.MinValue, _license.Expiration)
        End Get
    End Property

    Public ReadOnly Property RepositoryDirectoryName As String Implements IUserAccount.RepositoryDirectoryName
        Get
            Return _receiver
        End Get
    End Property
End Class
