' Finds a repository left by an older release and builds a Migrator describing its folders, for
' the current repository to be migrated into. DetectOldRepository returns the first candidate
' found by CheckInstallLocations, or Nothing; DetectCurrentRepository describes the running
' install as the target. Each Migrator subclass chooses how data moves. TP7Migrator copies the
' repository folder and rebuilds the discovered-session list. TP5Migrator converts each old XML
' file to a .dat file and marks the source with migrated.dat. TP8Migrator only moves the documents
' folder. A candidate of version 5 is skipped once its migrated.dat marker exists.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports Lorvonia.TTSessionLibrary

Public Module RepositoryMigration

    ''' <summary>
    ''' True when the repository's documents folder has no Sessions subfolder. The name is appended
    ''' without a separator, so DocumentsDirectory must already end with one.
    ''' </summary>
    Public ReadOnly Property IsFirstRun(currentRepo As Migrator) As Boolean
        Get
            Return Not FileUtilities.Instance.DirectoryExists(currentRepo.DocumentsDirectory + "Sessions")
        End Get
    End Property

    ''' <summary>
    ''' Searches for previous Lorvonia Repositories.
    ''' </summary>
    ''' <param name="appPath">The location of the older application to search for repositories.</param>
    Private Sub DiscoverExisting(appPath As String, discovered As List(Of Migrator))

        ' The major version of the executable at appPath selects the migrator class. Other major
        ' versions add nothing.
        Dim appVersion As Version = FileUtilities.Instance.GetEXEVersion(appPath)

        Dim discoveredMigrator As Migrator = Nothing

        ' A version 8 candidate is built only for an installed copy, and is added only if its
        ' repository folder exists.
        If appVersion.Major = 8 Then
            discoveredMigrator = New TP8Migrator()
            discoveredMigrator.Version = appVersion
            ' The application directory is the executable path cut at its last backslash. For
            ' example, "C:\Apps\Old\app.exe" gives "C:\Apps\Old".
            discoveredMigrator.ApplicationDirectory = Trim(appPath.Substring(0, appPath.LastIndexOf("\")))
            ' A file named "install" beside the executable marks an installed copy. Installed
            ' copies keep their data in the user profile folders; other copies keep it beside the
            ' application.
            If FileUtilities.Instance.FileExists(discoveredMigrator.ApplicationDirectory + "\install") Then
                discoveredMigrator.IsInstall = True
                discoveredMigrator.DocumentsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\DraleZa"
                discoveredMigrator.RepositoryDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories\" + Repository.UserAccount.RepositoryDirectoryName
                If FileUtilities.Instance.DirectoryExists(discoveredMigrator.RepositoryDirectory) Then
                    discovered.Add(discoveredMigrator)
                End If
            End If
        ElseIf appVersion.Major = 6 OrElse appVersion.Major = 7 Then
            discoveredMigrator = New TP7Migrator()
            discoveredMigrator.Version = appVersion
            discoveredMigrator.ApplicationDirectory = Trim(appPath.Substring(0, appPath.LastIndexOf("\")))

            'here need to check and set values for installed copy
            If FileUtilities.Instance.FileExists(discoveredMigrator.ApplicationDirectory + "\install") Then
                discoveredMigrator.IsInstall = True
                discoveredMigrator.DocumentsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\DraleZa Cloud"
                discoveredMigrator.RepositoryDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Repositories\" + Repository.UserAccount.RepositoryDirectoryName
                discoveredMigrator.SettingsPath() = discoveredMigrator.RepositoryDirectory + "\.settings"
            Else
                ' A copy that is not installed uses the application folder's parent as its
                ' documents folder. For example, "C:\Apps\Old" gives "C:\Apps".
                discoveredMigrator.DocumentsDirectory = Trim(discoveredMigrator.ApplicationDirectory.Substring(0, discoveredMigrator.ApplicationDirectory.LastIndexOf("\")))
                discoveredMigrator.RepositoryDirectory = discoveredMigrator.DocumentsDirectory + "\Repositories\" + Repository.UserAccount.RepositoryDirectoryName
                discoveredMigrator.SettingsPath = discoveredMigrator.ApplicationDirectory + "\DraleZa Cloud.exe.settings"
            End If
            If FileUtilities.Instance.DirectoryExists(discoveredMigrator.RepositoryDirectory) Then
                discovered.Add(discoveredMigrator)
            End If
        ElseIf appVersion.Major = 5 Then
            discoveredMigrator = New TP5Migrator()
            discoveredMigrator.Version = appVersion
            discoveredMigrator.ApplicationDirectory = Trim(appPath.Substring(0, appPath.LastIndexOf("\")))

            'here need to check and set values for installed copy
            If FileUtilities.Instance.FileExists(discoveredMigrator.ApplicationDirectory + "\install") Then
                discoveredMigrator.IsInstall = True
                discoveredMigrator.DocumentsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\DraleZa"
                discoveredMigrator.RepositoryDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\TTRepository"
                discoveredMigrator.SettingsPath() = discoveredMigrator.RepositoryDirectory + "\.settings"
            Else
                discoveredMigrator.DocumentsDirectory = Trim(discoveredMigrator.ApplicationDirectory.Substring(0, discoveredMigrator.ApplicationDirectory.LastIndexOf("\")))
                discoveredMigrator.RepositoryDirectory = discoveredMigrator.DocumentsDirectory + "\TTRepository"
                discoveredMigrator.SettingsPath = discoveredMigrator.ApplicationDirectory + "\DraleZa.exe.settings"
            End If

            ' Version 5 is added only when its repository has no migrated.dat marker.
            ' TP5Migrator.EndMigration writes that marker, so a finished migration is not offered
            ' again.
            If Not FileUtilities.Instance.FileExists(discoveredMigrator.RepositoryDirectory + "\migrated.dat") Then
                discovered.Add(discoveredMigrator)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Probes the application data folder for the version 8, 7 and 5 layouts in that order. Only
    ''' the first layout whose folder exists is considered, so at most one migrator is added.
    ''' </summary>
    Private Sub CheckInstallLocations(discovered As List(Of Migrator))
        Dim discoveredMigrator As Migrator = Nothing

        If FileUtilities.Instance.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8") Then
            discoveredMigrator = New TP8Migrator()
            discoveredMigrator.IsInstall = True
            discoveredMigrator.Version = New Version(8, 0)
            discoveredMigrator.ApplicationDirectory = Nothing
            discoveredMigrator.DocumentsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\DraleZa"
            discoveredMigrator.RepositoryDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Repositories\" + Repository.UserAccount.RepositoryDirectoryName
            discoveredMigrator.SettingsPath() = discoveredMigrator.RepositoryDirectory + "\.settings"
            ' The version 8 candidate is kept when its documents folder exists. The later branches
            ' test the repository folder or the migration marker instead.
            If FileUtilities.Instance.DirectoryExists(discoveredMigrator.DocumentsDirectory) Then
                discovered.Add(discoveredMigrator)
            End If
        ElseIf FileUtilities.Instance.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Repositories") Then
            discoveredMigrator = New TP7Migrator()
            discoveredMigrator.Version = New Version(7, 0)
            discoveredMigrator.IsInstall = True
            discoveredMigrator.ApplicationDirectory = Nothing
            discoveredMigrator.DocumentsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\DraleZa Cloud"
            discoveredMigrator.RepositoryDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Repositories\" + Repository.UserAccount.RepositoryDirectoryName
            discoveredMigrator.SettingsPath() = discoveredMigrator.RepositoryDirectory + "\.settings"
            If FileUtilities.Instance.DirectoryExists(discoveredMigrator.RepositoryDirectory) Then
                discovered.Add(discoveredMigrator)
            End If
        ElseIf FileUtilities.Instance.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\TTRepository") Then
            discoveredMigrator = New TP5Migrator()
            discoveredMigrator.Version = New Version(5, 0)
            discoveredMigrator.IsInstall = True
            discoveredMigrator.ApplicationDirectory = Nothing
            discoveredMigrator.DocumentsDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\DraleZa"
            discoveredMigrator.RepositoryDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\TTRepository"
            discoveredMigrator.SettingsPath() = discoveredMigrator.RepositoryDirectory + "\.settings"
            ' Same marker test as for a version 5 candidate found by executable path.
            If FileUtilities.Instance.FileExists(discoveredMigrator.RepositoryDirectory + "\migrated.dat") = False Then
                discovered.Add(discoveredMigrator)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Searches the standard install locations for previous Lorvonia repositories.
    ''' </summary>
    ''' <returns>List of Migrator for the previous Lorvonia repositories found.</returns>
    Private Function DetectOldRepositories() As List(Of Migrator)
        Dim discovered As New List(Of Migrator)

        CheckInstallLocations(discovered)

        Return discovered
    End Function

    ''' <summary>
    ''' Any exception raised during detection is swallowed, so callers see Nothing both when no old
    ''' repository exists and when detection failed.
    ''' </summary>
    Public Function DetectOldRepository() As Migrator
        Dim repos As Migrator = Nothing
        Try
            repos = InternalDetectOldRepository()
        Catch ex As Exception
        End Try
        Return repos
    End Function

    Friend Function InternalDetectOldRepository() As Migrator
        Dim repos As Migrator
        Dim repositories As List(Of Migrator) = DetectOldRepositories()
        ' Only the first candidate is used. With the current CheckInstallLocations there is never
        ' more than one.
        If ((Not repositories Is Nothing) AndAlso (repositories.Count > 0)) Then
            repos = repositories(0)
        Else
            repos = Nothing
        End If
        Return repos
    End Function

    ''' <summary>
    ''' Searches for current Lorvonia Repository.
    ''' </summary>
    ''' <returns>Returns a Migrator class of Current Lorvonia repository.</returns>
    Public Function DetectCurrentRepository() As Migrator
        ' Describes the running application as the migration target. Its version comes from the
        ' application info.
        Dim repos As Migrator = New TP9Migrator()
        repos.Version = My.Application.Info.Version
        repos.RepositoryDirectory = Repository.RepositoryDataDirectory
        repos.DocumentsDirectory = Repository.DefaultMasterDirectory
        repos.ApplicationDirectory = Application.ExecutablePath
        ' Drops the executable name, leaving the folder where the install marker is checked. For
        ' example, "C:\Apps\Lor\bin\app.exe" gives "C:\Apps\Lor\bin".
        repos.ApplicationDirectory = repos.ApplicationDirectory.Substring(0, repos.ApplicationDirectory.LastIndexOfAny({"\"c, "/"c}))
        If FileUtilities.Instance.FileExists(repos.ApplicationDirectory + "\install") Then
            repos.IsInstall = True
        End If

        ' Cuts one more level and appends a separator. The example above becomes "C:\Apps\Lor\".
        repos.ApplicationDirectory = repos.ApplicationDirectory.Substring(0, repos.ApplicationDirectory.LastIndexOfAny({"\"c, "/"c})) + "\"

        Return repos
    End Function

    ''' <summary>
    ''' Thrown by TP8Migrator.CopyTo when the user chooses Abort after a failed documents move.
    ''' </summary>
    Public Class MigrationAbortException
        Inherits Exception

        Public Sub New()
        End Sub

    End Class

End Module

''' <summary>
''' Migrates a version 5 repository, made of loose XML files, by rewriting each file as a .dat file
''' in the new layout. It inherits session copying and list writing from TP7Migrator.
''' </summary>
Friend Class TP5Migrator
    Inherits TP7Migrator

    Private Const FILE_DISCOVERED_TP5 As String = "repositoryfiles.xml"

    Private Const FILE_COURSES_TP5 As String = "repositorylist.xml"

    ''' <summary>
    ''' All reads and writes in this class pass through NoEncryption. The converted files must
    ''' therefore be read back with this same instance in CopyOldSessions.
    ''' </summary>
    Private encryption As ILorvoniaEncryption = New NoEncryption()

    Friend Overrides Sub HandleRepository(ByVal newRepository As Migrator, result As MigrationResult)
        Try
            ' The file list is taken before anything is written, from every *.xml file in the old
            ' repository folder.
            Dim originalFiles = GetTP5RepositoryFileList(RepositoryDirectory)

            'Need to create Courses subdirectory if it does not exist
            FileUtilities.Instance.CreateDirectory(Path.Combine(newRepository.RepositoryDirectory, "Courses"))
            ' The new repository receives a config file holding a default RepositoryConfig
            ' serialized as JSON.
            FileUtilities.Instance.FileWriteAllText(Path.Combine(newRepository.RepositoryDirectory, "repository.config"), Newtonsoft.Json.JsonConvert.SerializeObject(New RepositoryConfig))

            ' A failure on any file goes to the Catch block, which deletes the whole new
            ' repository folder. A partly converted repository is therefore never left behind.
            For Each file In originalFiles
                UpdateRepositoryFile(file, newRepository.RepositoryDirectory)
            Next
        Catch ex As Exception
            FailedSections.Add(My.Resources.Localization.SectionRepository)
            FileUtilities.Instance.DeleteIfExists(newRepository.RepositoryDirectory)
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty list when the folder does not exist.
    ''' </summary>
    Friend Function GetTP5RepositoryFileList(RepositoryDirectory As Object) As List(Of String)
        Dim fileList As New List(Of String)
        If FileUtilities.Instance.DirectoryExists(CStr(RepositoryDirectory)) Then
            Dim xmlFiles As String() = FileUtilities.Instance.DirectoryGetFiles(CStr(RepositoryDirectory), "*.xml")
            For Each xmlFile As String In xmlFiles
                fileList.Add(xmlFile)
            Next
        End If
        Return fileList
    End Function

    ''' <summary>
    ''' Create new file path based on old file path.
    ''' </summary>
    Friend Function GetNewPath(originalFile As String, newDirectory As String) As String
        'Paths will be the base path of the old directory,
        'plus repository guid as a directory (with dashes,
        ' as in TP6), plus the file type.
        Dim relativePath As String = originalFile.Substring(RepositoryDirectory.Length)
        ' Removes the leading separator, if any, and the four-character ".xml" extension. For
        ' example, with RepositoryDirectory "C:\R", "C:\R\repositorylist.xml" gives
        ' "\repositorylist.xml" and then "repositorylist".
        If relativePath.StartsWith("\") OrElse relativePath.StartsWith("/") Then
            relativePath = relativePath.Substring(1, relativePath.Length - 5)
        Else
            relativePath = relativePath.Substring(0, relativePath.Length - 4)
        End If

        ' The two fixed list files are renamed, so that repositoryfiles becomes discovered and
        ' repositorylist becomes courses. The comparison ignores case.
        Select Case LCase(relativePath)
            Case "repositoryfiles"
                relativePath = "discovered"
            Case "repositorylist"
                relativePath = "courses"
            Case Else
                'If it's a 32 character string, means it's a GUID, and the extension has been trimmed
                If relativePath.Length = 32 Then
                    ' A 32-character name is treated as a course file and placed under Courses.
                    ' Any other name stays at the top level.
                    relativePath = Path.Combine("Courses\", relativePath)
                End If
        End Select

        ' For example, "courses" gives newDirectory\courses.dat. A 32-character name gives
        ' newDirectory\Courses\<name>.dat.
        Return Path.Combine(newDirectory, relativePath + ".dat")
    End Function

    ''' <summary>
    ''' A source file that no longer exists is skipped silently.
    ''' </summary>
    Friend Sub UpdateRepositoryFile(originalFile As String, newDirectory As String)
        Dim newfile As String
        newfile = GetNewPath(originalFile, newDirectory)
        If FileUtilities.Instance.FileExists(originalFile) Then
            Dim bin As Byte() = FileUtilities.Instance.FileReadAllBytes(originalFile)
            ' The bytes are not parsed; they are passed through EncryptData with NoEncryption and
            ' written with SecureFileWrite.
            Dim newBin As Byte() = LorvoniaFileIO.EncryptData(bin, encryption)
            FileUtilities.Instance.SecureFileWrite(newfile, newBin)
        End If
    End Sub

    Friend Overrides Sub CopyOldSessions(newRepository As Migrator)
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent)

        ' Reads discovered.dat from the new repository, not the old one. HandleRepository must run
        ' first, because it creates that file from repositoryfiles.xml.
        If FileUtilities.Instance.FileExists(Path.Combine(newRepository.RepositoryDirectory, "discovered.dat")) Then
            Dim files As List(Of TTRepositoryFile) = ReadDiscoveredFiles(Path.Combine(newRepository.RepositoryDirectory, "discovered.dat"), encryption)
            CopyAndFixSessions(files, newRepository.DocumentsDirectory)
            WriteDiscoveredFiles(Path.Combine(newRepository.RepositoryDirectory, "discovered.dat"), files, encryption)
        End If

    End Sub

    ''' <summary>
    ''' Same parsing as TP7Migrator.ReadDiscoveredFiles, except that the list element is named
    ''' "sessionfiles" instead of "files".
    ''' </summary>
    Friend Overrides Function ReadDiscoveredFiles(ByVal [file] As String, encryption As ILorvoniaEncryption) As List(Of TTRepositoryFile)
        PublicMethods.SetCultureInfo()
        Dim sessionTitle As String = "", fileGuid As Guid = Guid.Empty,
            datemodified As Date = Now()
        Dim cryptFileData As Byte() = FileUtilities.Instance.FileReadAllBytes([file])
        cryptFileData = LorvoniaFileIO.DecryptData(cryptFileData, encryption)
        Dim memFileData As MemoryStream = New MemoryStream(cryptFileData)
        Dim reader As XmlReader = XmlReader.Create(memFileData)
        Dim newColl As List(Of TTRepositoryFile) = New List(Of TTRepositoryFile)
        ' Skips, as whole subtrees, any elements that come before the sessionfiles element. If
        ' that element is missing, the reader stops at the end of the file and the list comes back
        ' empty.
        Do Until reader.Name = "sessionfiles" OrElse reader.EOF = True
            If reader.NodeType = XmlNodeType.Element Then
                reader.ReadOuterXml()
            Else
                reader.Read()
            End If
        Loop

        ' An empty sessionfiles element yields an empty list.
        If Not reader.IsEmptyElement Then
            reader.Read()
            ' Each pass handles one child node. The loop stops at the closing tag of the list.
            Do Until reader.NodeType = XmlNodeType.EndElement OrElse reader.Name = "sessionfiles"
                sessionTitle = ""
                fileGuid = Guid.Empty
                datemodified = Now()

                Select Case reader.Name

                    Case "file"
                        If reader.NodeType = XmlNodeType.Element Then
                            datemodified = XMLMethods.ReadXMLDate(reader.GetAttribute("datemodified"))
                            Dim tmp As String = reader.GetAttribute("guid")
                            If tmp Is Nothing OrElse tmp = "" Then
                                fileGuid = Guid.Empty
                            Else
                                fileGuid = New Guid(tmp)
                            End If
                            sessionTitle = XMLMethods.ReadXMLString(reader)
                            ' A leading "$" marks a path under the settings-based sessions folder.
                            ' A leading "#" marks a path under this repository's documents folder.
                            ' For example, "#Maths\a.ses" with documents folder "D:\Docs" gives
                            ' "D:\Docs\Maths\a.ses".
                            If sessionTitle.StartsWith("$") Then
                                sessionTitle = Repository._settingsBasedSessionsPath + sessionTitle.Substring(1)
                            ElseIf sessionTitle.StartsWith("#") Then
                                sessionTitle = Path.Combine(DocumentsDirectory, sessionTitle.Substring(1))
                            End If

                            Dim ttRepoFile As TTRepositoryFile = New TTRepositoryFile(sessionTitle, fileGuid, datemodified)
                            newColl.Add(ttRepoFile)
                        End If

                        ' Moves past the current node before the whitespace is skipped.
                        reader.Read()

                    Case Else
                        XMLMethods.DestroyUnknownNode(reader)

                End Select

                ' Skips whitespace so that the next test sees an element or the closing tag.
                XMLMethods.EatWhiteSpace(reader)
            Loop
        End If

        memFileData.Close()

        PublicMethods.RestoreCultureInfo()
        Return newColl
    End Function

    Friend Overrides Sub EndMigration()
        ' The marker, where the detection looks for it, has no content; only its existence
        ' matters.
        FileUtilities.Instance.FileWriteAllText(RepositoryDirectory + "\migrated.dat", "")
    End Sub

End Class

''' <summary>
''' Migrates a version 6 or 7 repository by copying its folder whole. It then copies every listed
''' session into the new documents folder and writes a new discovered list with the updated paths.
''' </summary>
Friend Class TP7Migrator
    Inherits Migrator

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The overridable CopyOldSessions is called, so subclasses can change where the session list
    ''' is read from.
    ''' </summary>
    Friend Overrides Sub HandleSessions(ByVal newRepository As Migrator, result As MigrationResult)
        CopyOldSessions(newRepository)
    End Sub


    ''' <summary>
    ''' Copies the old repository folder into the new one. On failure the new folder is deleted, the
    ''' section is recorded as failed, and the exception is rethrown.
    ''' </summary>
    Friend Overrides Sub HandleRepository(ByVal newRepository As Migrator, result As MigrationResult)
        Try
            FileUtilities.Instance.CopyDirectory(RepositoryDirectory, newRepository.RepositoryDirectory, True)
            MigratedSections.Add(My.Resources.Localization.SectionRepository)
        Catch ex As Exception
            FailedSections.Add(My.Resources.Localization.SectionRepository)
            FileUtilities.Instance.DeleteIfExists(newRepository.RepositoryDirectory)
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Decrypts the list file, then builds one TTRepositoryFile per file element under the files
    ''' element. Missing guid attributes become Guid.Empty. Culture settings are switched for the
    ''' parse and restored afterwards.
    ''' </summary>
    Friend Overridable Function ReadDiscoveredFiles(ByVal [file] As String, encryption As ILorvoniaEncryption) As List(Of TTRepositoryFile)
        PublicMethods.SetCultureInfo()

        Dim sessionTitle As String = "", fileGuid As Guid = Guid.Empty,
            datemodified As Date = Now()
        Dim cryptFileData As Byte() = FileUtilities.Instance.FileReadAllBytes([file])
        cryptFileData = LorvoniaFileIO.DecryptData(cryptFileData, encryption)
        Dim memFileData As MemoryStream = New MemoryStream(cryptFileData)
        Dim reader As XmlReader = XmlReader.Create(memFileData)
        Dim newColl As List(Of TTRepositoryFile) = New List(Of TTRepositoryFile)
        ' Elements ahead of the files element are skipped whole. Without a files element the
        ' result is empty.
        Do Until reader.Name = "files" OrElse reader.EOF = True
            If reader.NodeType = XmlNodeType.Element Then
                reader.ReadOuterXml()
            Else
                reader.Read()
            End If
        Loop

        If Not reader.IsEmptyElement Then
            reader.Read()
            Do Until reader.NodeType = XmlNodeType.EndElement OrElse reader.Name = "files"
                sessionTitle = ""
                fileGuid = Guid.Empty
                datemodified = Now()

                Select Case reader.Name

                    Case "file"
                        If reader.NodeType = XmlNodeType.Element Then
                            datemodified = XMLMethods.ReadXMLDate(reader.GetAttribute("datemodified"))
                            Dim tmp As String = reader.GetAttribute("guid")
                            If tmp Is Nothing OrElse tmp = "" Then
                                fileGuid = Guid.Empty
                            Else
                                fileGuid = New Guid(tmp)
                            End If
                            sessionTitle = XMLMethods.ReadXMLString(reader)
                            If sessionTitle.StartsWith("$") Then
                                sessionTitle = Repository._settingsBasedSessionsPath + sessionTitle.Substring(1)
                            ElseIf sessionTitle.StartsWith("#") Then
                                sessionTitle = Path.Combine(DocumentsDirectory, sessionTitle.Substring(1))
                            End If

                            Dim ttRepoFile As TTRepositoryFile = New TTRepositoryFile(sessionTitle, fileGuid, datemodified)
                            newColl.Add(ttRepoFile)
                        End If

                        reader.Read()

                    Case Else
                        XMLMethods.DestroyUnknownNode(reader)

                End Select

                XMLMethods.EatWhiteSpace(reader)
            Loop
        End If


        memFileData.Close()

        PublicMethods.RestoreCultureInfo()
        Return newColl
    End Function

    ''' <summary>
    ''' Writes the session list as indented UTF-8 XML, encrypts it, and stores it through
    ''' SecureFileWrite as discovered.dat under Repository._repositoryDataDirectory.
    ''' </summary>
    Friend Sub WriteDiscoveredFiles(ByVal [file] As String, repoFiles As List(Of TTRepositoryFile),
                                   encryption As ILorvoniaEncryption)
        PublicMethods.SetCultureInfo()
        Dim pathTranslated As String
        Dim XmlSettings As XmlWriterSettings = New XmlWriterSettings()
        Dim fileData As Byte()
        Dim stream As MemoryStream = New MemoryStream()
        XmlSettings.Indent = True
        XmlSettings.IndentChars = Space(4)
        XmlSettings.Encoding = System.Text.Encoding.UTF8
        Dim writer As XmlWriter = XmlWriter.Create(stream, XmlSettings)

        writer.WriteStartDocument()
        writer.WriteStartElement("files")

        For Each repoFile As TTRepositoryFile In repoFiles
            writer.WriteStartElement("file")
            writer.WriteAttributeString("guid", XMLMethods.ShowGUID(repoFile.RepositoryID))
            writer.WriteAttributeString("datemodified", XMLMethods.WriteXMLDate(repoFile.DateModified))
            pathTranslated = repoFile.Path
            ' Paths under the default master directory are stored as "#" plus the remainder, and
            ' paths under the settings sessions folder as "$" plus the remainder. The test ignores
            ' case. For example, with master "C:\Docs\", "c:\docs\a.ses" is stored as "#a.ses".
            ' The master directory is tested first, so it wins when both prefixes match.
            If UCase(pathTranslated).StartsWith(UCase(Repository.DefaultMasterDirectory)) Then
                pathTranslated = "#" + pathTranslated.Substring(Repository.DefaultMasterDirectory.Length)
                writer.WriteString(pathTranslated)
            ElseIf UCase(pathTranslated).StartsWith(UCase(Repository._settingsBasedSessionsPath)) Then
                pathTranslated = "$" + pathTranslated.Substring(Repository._settingsBasedSessionsPath.Length)
                writer.WriteString(pathTranslated)
            Else
                writer.WriteString(repoFile.Path)
            End If
            writer.WriteEndElement()
        Next

        writer.WriteEndElement()
        writer.WriteEndDocument()
        writer.Flush()
        fileData = stream.ToArray()
        fileData = LorvoniaFileIO.EncryptData(fileData, encryption)
        FileUtilities.Instance.SecureFileWrite(Repository._repositoryDataDirectory & "discovered.dat", fileData)
        stream.Close()

        PublicMethods.RestoreCultureInfo()
    End Sub

    ''' <summary>
    ''' Copies each listed session into newSessionPath and rewrites its stored path. An error on one
    ''' file is logged and the loop goes on to the next file.
    ''' </summary>
    Friend Sub CopyAndFixSessions(repoFiles As List(Of TTRepositoryFile), newSessionPath As String)

        For Each file As TTRepositoryFile In repoFiles

            Try
                Dim newFileName As String
                ' The prefix test here is case-sensitive. For example, documents "C:\Old" and path
                ' "C:\Old\Term1\s.ses" give "\Term1\s.ses", and then "Term1\s.ses" once the
                ' separator is removed below.
                If file.Path.StartsWith(DocumentsDirectory) Then
                    newFileName = file.Path.Substring(DocumentsDirectory.Length)
                ElseIf (file.Path.StartsWith(Repository._settingsBasedSessionsPath)) Then
                    newFileName = file.Path.Substring(Repository._settingsBasedSessionsPath.Length)
                Else
                    ' A path outside both known folders keeps only its file name, so its folder
                    ' structure is lost.
                    newFileName = file.Path.Substring(file.Path.LastIndexOfAny({"\"c, "/"c}) + 1)
                End If

                If newFileName.StartsWith("\") OrElse newFileName.StartsWith("/") Then
                    newFileName = newFileName.Substring(1)
                End If

                ' The target name is passed through TTDirectory.FreeFileName before anything is
                ' copied.
                newFileName = TTDirectory.FreeFileName(Path.Combine(newSessionPath, newFileName))

                ' When the source is missing, nothing is copied, but the stored path is still
                ' rewritten below.
                If FileUtilities.Instance.FileExists(file.Path) Then
                    Dim upLevel As String = Path.GetDirectoryName(newFileName)
                    FileUtilities.Instance.CreateDirectory(upLevel)
                    Try
                        FileUtilities.Instance.FileCopy(file.Path, newFileName, False)
                    Catch ex As Exception
                        TTLog.LogMessage(TTLog.LogEventType.ErrorEvent, "Failed to copy file '" + file.Path + "' due to " + ex.Message, ex.StackTrace)
                    End Try
                End If

                ' The new path is set even when the copy failed, because that failure was only
                ' logged.
                file._path = newFileName
            Catch ex As Exception
                TTLog.LogMessage(TTLog.LogEventType.ErrorEvent, "Failed to process file '" + file.Path + "' due to " + ex.Message, ex.StackTrace)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds the current encryption, then asks Repository.DetectEncryptionChange for the old one.
    ''' On any detected change the list is read with the old encryption, because the repository copy
    ''' still holds data written with the old settings.
    ''' </summary>
    Friend Overridable Sub CopyOldSessions(newRepository As Migrator)
        TTLog.LogTrace(TTLog.LogEventType.ActionEvent)

        If FileUtilities.Instance.FileExists(Path.Combine(RepositoryDirectory, "discovered.dat")) Then
            Dim encryption As ILorvoniaEncryption = Nothing
            Dim oldEncryption As ILorvoniaEncryption = Nothing
            Try
                encryption = Repository.BuildDefaultEncryption
                Dim change = Repository.DetectEncryptionChange(oldEncryption)
                Select Case change
                'Session files need to be read with old settings as we've already
                'done Repository files.
                    Case Repository.EncryptionChanged.EncryptedToUnencrypted
                        encryption = oldEncryption
                    Case Repository.EncryptionChanged.UnEncryptedToEncrypted
                        encryption = oldEncryption
                    Case Repository.EncryptionChanged.AlteredEncryption
                        encryption = oldEncryption
                End Select

                Dim files As List(Of TTRepositoryFile) = ReadDiscoveredFiles(Path.Combine(RepositoryDirectory, "discovered.dat"), encryption)
                CopyAndFixSessions(files, newRepository.DocumentsDirectory)
                WriteDiscoveredFiles(Path.Combine(newRepository.RepositoryDirectory, "discovered.dat"), files, encryption)
                MigratedSections.Add(My.Resources.Localization.SectionSessions)
            Catch ex As Exception
                FailedSections.Add(My.Resources.Localization.SectionSessions)
                ' The new repository folder is deleted here, so a repository section already
                ' recorded as migrated is moved to the failed list.
                FileUtilities.Instance.DeleteIfExists(newRepository.RepositoryDirectory)
                If MigratedSections.Contains(My.Resources.Localization.SectionRepository) Then
                    MigratedSections.Remove(My.Resources.Localization.SectionRepository)
                    FailedSections.Add(My.Resources.Localization.SectionRepository)
                End If
                Throw New InvalidOperationException("Unable to process Discovered files", ex)
            End Try
        End If

    End Sub

End Class

''' <summary>
''' Handles a version 8 repository by moving its documents folder to the new location. Its
''' repository and session steps do nothing.
''' </summary>
Public Class TP8Migrator
    Inherits Migrator

    Public Sub New()
    End Sub

    Friend Overrides Sub HandleRepository(ByVal newRepository As Migrator, result As MigrationResult)

    End Sub

    Friend Overrides Sub HandleSessions(ByVal newRepository As Migrator, result As MigrationResult)

    End Sub

    ''' <summary>
    ''' Sets the initialization text shown during migration. It then tries the move until it
    ''' succeeds or the user picks Abort or Ignore. The return value tells whether a move took
    ''' place.
    ''' </summary>
    Public Overrides Function CopyTo(ByVal newRepository As Migrator) As Boolean
        Repository._initializationText = My.Resources.Localization.CopyingRepositoryData
        Dim retry As Boolean = True
        Dim performedWork As Boolean = False
        While retry
            Try

                ' When the old and new documents folders are the same, nothing is moved and the
                ' result is False.
                If DocumentsDirectory <> newRepository.DocumentsDirectory Then
                    FileUtilities.Instance.DirectoryMove(DocumentsDirectory, newRepository.DocumentsDirectory)
                    retry = False
                    performedWork = True
                Else
                    retry = False
                End If
            Catch ex As Exception
                Dim result As MsgBoxResult = Repository.RaiseDisplayMessage(Common.DisplayString(My.Resources.Localization.MigrationDocumentMoveException,
                                                                                         My.Application.Info.ProductName,
                                                                                         Version.ToString(),
                                                                                         DocumentsDirectory, newRepository.DocumentsDirectory),
                                            MsgBoxStyle.AbortRetryIgnore, My.Application.Info.ProductName)
                ' Abort ends the migration through MigrationAbortException, and EndMigration is
                ' not reached. Retry repeats the move.
                If result = MsgBoxResult.Abort Then
                    Throw New RepositoryMigration.MigrationAbortException
                ElseIf result = MsgBoxResult.Retry Then
                    retry = True
                Else
                    ' Ignore, or any other answer, continues without the move and reports that no
                    ' work was done.
                    retry = False
                    performedWork = False
                End If
            End Try
        End While
        ' Reached after a successful move, a skipped move, or Ignore.
        EndMigration()

        Return performedWork
    End Function

End Class
