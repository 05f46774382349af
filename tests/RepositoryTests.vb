Imports System.IO
Imports Lorvonia.Repository
Imports Lorvonia.TTSessionLibrary
Imports Xunit
Imports Localization = Lorvonia.Repository.My.Resources.Localization

''' <summary>Ciphers for the encryption cases; repository.config names them. The second is another name.</summary>
Public Class XorEncryption
    Implements ILorvoniaEncryption
    ''' <summary>
    ''' Every byte is XORed with the same fixed byte, so the output has the input's length and an
    ''' empty array gives an empty array.
    ''' </summary>
    Public Function Encrypt(data As Byte()) As Byte() Implements ILorvoniaEncryption.Encrypt
        Return data.Select(Function(b) b Xor CByte(&H5A)).ToArray()
    End Function
    Public Function Decrypt(data As Byte()) As Byte() Implements ILorvoniaEncryption.Decrypt
        ' Decrypt reuses Encrypt because XOR with the same byte twice restores the input: a byte
        ' is changed by the first pass and changed back by the second.
        Return Encrypt(data)
    End Function
End Class

''' <summary>
''' It inherits every behaviour unchanged, so only its type name differs from XorEncryption. The
''' encryption-change theory relies on this to get AlteredEncryption even though the bytes would
''' decrypt the same.
''' </summary>
Public Class OtherEncryption
    Inherits XorEncryption
End Class

''' <summary>
''' Tests in this collection run one at a time because they rewrite static fields of Repository and
''' TTConfig and the process-wide XDG_CONFIG_HOME variable. Parallel tests would redirect each
''' other's folders.
''' </summary>
<CollectionDefinition("Repository", DisableParallelization:=True)>
Public Class RepositoryCollection
End Class

''' <summary>
''' The repository's paths and the application data folder (XDG_CONFIG_HOME under Mono) point into
''' a temp folder; the documents folder is never touched.
''' </summary>
<Collection("Repository")>
Public Class RepositoryTests
    Implements IDisposable

    ''' <summary>
    ''' Folder fields get this separator appended because repository code joins file names straight
    ''' onto them, as in RepositoryDataDirectory &amp; "discovered.dat".
    ''' </summary>
    Private Shared ReadOnly Sep As String = Path.DirectorySeparatorChar
    ''' <summary>
    ''' The assembly-qualified name lets a config's Encryption string be resolved back to this test
    ''' type.
    ''' </summary>
    Private Shared ReadOnly XorName As String = GetType(XorEncryption).AssemblyQualifiedName
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so every test gets its own folder. The "N"
    ''' format gives 32 hex digits without hyphens.
    ''' </summary>
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "repo-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' These values are read before the constructor overwrites them. Dispose restores them by index
    ''' 0 to 4, so the order here must match Dispose.
    ''' </summary>
    Private ReadOnly _saved As Object() = {Repository._repositoryDataDirectory, Repository._masterDirectory, Repository._settingsBasedSessionsPath, TTConfig._configFile, Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")}
    ''' <summary>
    ''' Each DisplayMessage raised during a test dequeues one answer. A test that enqueues too few
    ''' makes Dequeue throw, which fails that test.
    ''' </summary>
    Private ReadOnly _answers As New Queue(Of Func(Of MsgBoxResult))
    Private ReadOnly _asked As New List(Of String)
    ''' <summary>
    ''' Parsing and then serialising gives the canonical XML, so later equality checks compare two
    ''' strings of the same form.
    ''' </summary>
    Private ReadOnly _sessionXml As String = TTSession.Parse("<TTSession version=""1"" name=""Week 1""><participants><participant device=""1A"" firstName=""Ann"" lastName=""Lee"" responder=""true"" /></participants></TTSession>").ToXml()

    Public Sub New()
        ' Dir creates the folders, so data and documents paths exist before any repository call.
        ' The sessions path at the next line is only a string and is not created.
        Repository._repositoryDataDirectory = Dir("data") & Sep
        Repository._masterDirectory = Dir("docs") & Sep
        Repository._settingsBasedSessionsPath = Path.Combine(_root, "docs", "Sessions") & Sep
        ' A fresh RepositoryConfig keeps the encryption set by an earlier test from leaking into
        ' this one.
        Repository._repositoryConfig = New RepositoryConfig
        TTConfig._configFile = Path.Combine(_root, "region.config")
        ' TTLog takes its folder once, at first use: the real one, as for the log tests.
        PPTAddin.TTLog.LogTrace(PPTAddin.TTLog.LogEventType.DataEvent)
        ' The application data folder under Mono resolves through this variable, so "config"
        ' inside the temp root is where the version 5 and detection tests place old repositories.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_root, "config"))
        ' The handler is attached before any test body runs, so prompts are answered from the
        ' queue instead of being shown.
        AddHandler Repository.DisplayMessage, AddressOf Answer
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' DisplayMessage is shared, so a handler left attached would keep calling this finished
        ' instance and dequeue from its empty queue when the next test raises a prompt.
        RemoveHandler Repository.DisplayMessage, AddressOf Answer
        ' UserAccount is cleared because the detection test sets a guest account.
        Repository.UserAccount = Nothing
        Repository._repositoryDataDirectory = _saved(0) : Repository._masterDirectory = _saved(1) : Repository._settingsBasedSessionsPath = _saved(2)
        Repository._repositoryConfig = Nothing
        TTConfig._configFile = _saved(3)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _saved(4))
        ' The delete is recursive, so it also removes everything the repository wrote under the
        ' temp root.
        If Directory.Exists(_root) Then Directory.Delete(_root, True)
    End Sub

    ''' <summary>
    ''' The signature matches the event, with the result passed ByRef. The queued function is run
    ''' here, inside the handler, so its side effects (starting a timer, deleting a folder) happen
    ''' at the moment of the prompt.
    ''' </summary>
    Private Sub Answer(text As String, style As MsgBoxStyle, title As String, ByRef result As MsgBoxResult)
        _asked.Add(text)
        result = _answers.Dequeue()()
    End Sub

    ''' <summary>
    ''' Joins the temp root with the parts, creates that folder with its parents, and returns it
    ''' without a trailing separator; for example Dir("config", "TTRepository") gives the root, then
    ''' config, then TTRepository.
    ''' </summary>
    Private Function Dir(ParamArray parts As String()) As String
        Dim d As String = Path.Combine({_root}.Concat(parts).ToArray())
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Creates the parent folders, overwrites any existing file, and returns the path so a call can
    ''' be used inline, as when opening the locked file.
    ''' </summary>
    Private Function Touch(fileName As String, Optional text As String = "x") As String
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllText(fileName, text)
        Return fileName
    End Function

    Private Shared Sub WriteConfig(folder As String, encryption As String)
        ' Only Encryption is set, so every other RepositoryConfig property is serialised with its
        ' default value.
        File.WriteAllText(Path.Combine(folder, "repository.config"), Newtonsoft.Json.JsonConvert.SerializeObject(New RepositoryConfig With {.Encryption = encryption}))
    End Sub

    <Theory>
    <InlineData("TTSession.dat")>
    <InlineData("TTSession.xml")>
    Public Sub RecoveryOffersTheLeftSessionSavesAndListsItThenDeletesTheFiles(recoveryFile As String)
        ' SecondarySaveDirectory points at the temp root, which lets the last assertion find the
        ' extra copy of the recovered session there.
        Repository._repositoryConfig = New RepositoryConfig With {.Encryption = XorName, .SecondarySaveDirectory = _root}
        Directory.CreateDirectory(Repository.SessionDirectory)
        ' The recovery file is written under ActiveSessionPath with the name from InlineData, so
        ' both the .dat and the .xml recovery forms are covered.
        LorvoniaFileIO.SaveSessionFile(TTSession.Parse(_sessionXml), Nothing, Repository.ActiveSessionPath & recoveryFile, False)
        Assert.True(Recovery.HasRecoveryData)
        ' Yes to the question, then the save dialog that follows is accepted as it stands.
        _answers.Enqueue(Function()
                             ' The timer runs on the message loop while the modal save dialog is
                             ' open. After 500 ms it stops itself, so it fires once, and clicks
                             ' the AcceptButton of the last open form.
                             Dim t As New Timer With {.Interval = 500}
                             AddHandler t.Tick, Sub()
                                                    t.Stop()
                                                    Application.OpenForms.Cast(Of Form).Last().AcceptButton.PerformClick()
                                                End Sub
                             t.Start()
                             Return MsgBoxResult.Yes
                         End Function)
        Recovery.CheckForRecoveryData()

        ' Exactly one prompt is expected: the save dialog is accepted by the timer and does not
        ' raise DisplayMessage.
        Assert.Single(_asked)
        Assert.False(Recovery.HasRecoveryData)
        ' Single requires the recovered session to be the only file in SessionDirectory.
        Dim saved As String = Directory.GetFiles(Repository.SessionDirectory).Single()
        Assert.Matches("^Session .*\.dat$", Path.GetFileName(saved))
        Dim recovered As TTSession = LorvoniaFileIO.LoadSessionData(saved)
        ' The recovered session takes its name from the saved file name without extension, and its
        ' working directory is ActiveSessionPath.
        Assert.Equal({Path.GetFileNameWithoutExtension(saved), Repository.ActiveSessionPath, "Ann Lee"}, {recovered.Name, recovered.WorkingDirectory, recovered.ParticipantList.Participants("1A").DisplayName})
        ' The discovered list is decrypted with XorEncryption because the repository config names
        ' that cipher.
        Dim listed = New TP7Migrator With {.DocumentsDirectory = Repository.DefaultMasterDirectory}.ReadDiscoveredFiles(Repository.RepositoryDataDirectory & "discovered.dat", New XorEncryption)
        Assert.Equal(saved, listed.Single().Path)
        Assert.True(File.Exists(Path.Combine(_root, Path.GetFileName(saved))))
    End Sub

    <Fact>
    Public Sub ADatSessionIsWrittenThroughTheRepositoryEncryptionAndReadBack()
        Repository._repositoryConfig = New RepositoryConfig With {.Encryption = XorName}
        Dim file As String = Path.Combine(_root, "s.dat")
        Assert.Equal(DialogResult.OK, LorvoniaFileIO.SaveSessionFile(TTSession.Parse(_sessionXml), Nothing, file, False))
        ' The raw file must not contain the plain root element name, which shows the bytes passed
        ' through the configured cipher.
        Assert.DoesNotContain("TTSession", IO.File.ReadAllText(file))
        Assert.Equal(_sessionXml, LorvoniaFileIO.LoadSessionData(file).ToXml())
    End Sub

    <Fact>
    Public Sub Version7CopiesTheRepositoryThenTheListedSessionsReadWithTheOldEncryption()
        Dim old As New TP7Migrator With {.Version = New Version(7, 0), .DocumentsDirectory = Dir("old docs"), .RepositoryDirectory = Dir("old repo")}
        Touch(Path.Combine(old.DocumentsDirectory, "Math", "s1.xml"), "s1")
        Touch(Path.Combine(old.RepositoryDirectory, "courses.dat"), "c")
        WriteConfig(old.RepositoryDirectory, XorName)
        ' WriteDiscoveredFiles writes into the current repository's data folder, which is why the
        ' next line moves the result into the old repository.
        old.WriteDiscoveredFiles(Nothing, {New TTRepositoryFile(Path.Combine(old.DocumentsDirectory, "Math", "s1.xml"), Guid.NewGuid(), Now)}.ToList(), New XorEncryption)
        File.Move(Repository._repositoryDataDirectory & "discovered.dat", Path.Combine(old.RepositoryDirectory, "discovered.dat"))
        Dim current As Migrator = RepositoryMigration.DetectCurrentRepository()
        ' IsFirstRun is true before the copy and false afterwards, as the last assertion checks.
        Assert.True(RepositoryMigration.IsFirstRun(current))

        Assert.True(old.CopyTo(current))

        Assert.Equal("c", File.ReadAllText(Repository.RepositoryDataDirectory & "courses.dat"))
        Assert.Equal("s1", File.ReadAllText(Path.Combine(Repository.DefaultMasterDirectory, "Math", "s1.xml")))
        ' The documents folder is repointed to the new master folder so relative entries in the
        ' copied list resolve there.
        old.DocumentsDirectory = Repository.DefaultMasterDirectory
        Assert.Equal(Path.Combine(Repository.DefaultMasterDirectory, "Math", "s1.xml"), old.ReadDiscoveredFiles(Repository.RepositoryDataDirectory & "discovered.dat", New XorEncryption).Single().Path)
        ' Sections are recorded in the order they were migrated: repository first, then sessions.
        Assert.Equal({Localization.SectionRepository, Localization.SectionSessions}, old.MigratedSections.ToArray())
        Assert.False(RepositoryMigration.IsFirstRun(current))
    End Sub

    <Fact>
    Public Sub Version5FoundInTheUsersFolderIsConvertedOnceIntoTheDatLayout()
        ' A version 5 repository is looked up as TTRepository under the configuration folder set
        ' through XDG_CONFIG_HOME.
        Dim oldRepo As String = Dir("config", "TTRepository")
        Dim course As String = Guid.NewGuid().ToString("N")
        Touch(Path.Combine(Repository.SessionDirectory, "old", "s5.xml"), "s5")
        ' In the version 5 list, an entry starting with "$" is resolved against the session
        ' directory. The file's guid also names the course file touched below.
        Touch(Path.Combine(oldRepo, "repositoryfiles.xml"), "<sessionfiles><file guid=""" & course & """ datemodified=""2020-01-02T03:04:05"">$old" & Sep & "s5.xml</file></sessionfiles>")
        Touch(Path.Combine(oldRepo, "repositorylist.xml"), "<courses />")
        Touch(Path.Combine(oldRepo, course & ".xml"), "<course />")
        Dim old As Migrator = RepositoryMigration.DetectOldRepository()
        Assert.Equal(New Version(5, 0), old.Version)

        Assert.True(old.CopyTo(RepositoryMigration.DetectCurrentRepository()))

        Dim data As String = Repository.RepositoryDataDirectory
        Assert.Equal("<courses />", File.ReadAllText(data & "courses.dat"))
        Assert.Equal("<course />", File.ReadAllText(Path.Combine(data, "Courses", course & ".dat")))
        ' The converted repository gets a config whose cipher is NoEncryption.
        Assert.Equal(GetType(NoEncryption), RepositoryConfig.Load(data & "repository.config").CreateEncryption().GetType())
        Dim copy As String = Path.Combine(Repository.DefaultMasterDirectory, "old", "s5.xml")
        Assert.Equal("s5", File.ReadAllText(copy))
        ' After conversion the entry is relative to the master folder, marked "#", because the
        ' session file was copied there.
        Assert.Contains(">#old" & Sep & "s5.xml<", File.ReadAllText(data & "discovered.dat"))
        Assert.Equal(copy, New TP7Migrator With {.DocumentsDirectory = Repository.DefaultMasterDirectory}.ReadDiscoveredFiles(data & "discovered.dat", New NoEncryption).Single().Path)
        ' A migrated.dat marker in the old folder makes a second detection return Nothing, so the
        ' conversion runs only once.
        Assert.True(File.Exists(Path.Combine(oldRepo, "migrated.dat")))
        Assert.Null(RepositoryMigration.DetectOldRepository())
    End Sub

    <Fact>
    Public Sub DetectionReportsTheNewestLayoutOfTheUsersFolders()
        ' With a guest account, the version 7 layout is looked up under Repositories\Guest.
        Repository.UserAccount = New GuestUserAccount
        Dir("config", "TTRepository")
        Dir("config", "Repositories", "Guest")
        Dim found As Migrator = RepositoryMigration.DetectOldRepository()
        ' Both version 5 and version 7 folders exist, and the newer, version 7, is reported.
        Assert.Equal(New Version(7, 0), found.Version)
        Assert.Equal(Path.Combine(_root, "config") & "\Repositories\Guest", found.RepositoryDirectory)
        Dir("config", "DraleZa8")
        ' After one more folder is added, detection no longer reports version 7; "?." lets this
        ' pass even if detection returns Nothing.
        Assert.NotEqual(New Version(7, 0), RepositoryMigration.DetectOldRepository()?.Version)
    End Sub

    <Fact>
    Public Sub RegionsComeFromTheConfigSourceAndTheChosenOneIsKept()
        Dim source As String = Touch(Path.Combine(_root, "regions.json"), "[{""Key"":""us""},{""Key"":""eu"",""DisplayName"":""Europe"",""GatewayUrl"":""g"",""AccountServerUrl"":""a"",""IsBeta"":true}]")
        ' A file URI makes TTConfig read the region list from the local file instead of a remote
        ' source.
        Touch(TTConfig._configFile, "{""ConfigSourceUrl"":""" & New Uri(source).AbsoluteUri & """}")
        ' "Or" evaluates both sides, so this passes only if neither HasConfig nor IsConfigUptodate
        ' is set yet.
        Assert.False(TTConfig.HasConfig Or TTConfig.IsConfigUptodate)
        ' Each entry pairs a region key with its display name; the last entry is the second object
        ' in the source.
        Dim entry As DictionaryEntry = TTConfig.LoadConfigList().Last()
        Assert.Equal({"eu", "Europe"}, {entry.Key, entry.Value})
        TTConfig.SetConfig("eu")
        Assert.True(TTConfig.HasConfig And TTConfig.IsConfigUptodate And TTConfig.isBeta)
        Assert.Equal({"Europe", "g", "a"}, {TTConfig.DisplayName, TTConfig.GatewayUrl, TTConfig.AccountServerUrl})
        File.WriteAllText(source, "[{""Key"":""eu"",""DisplayName"":""EU"",""GatewayUrl"":""g2""}]")
        ' UpdateConfig rereads the source and refreshes the chosen region, so the renamed display
        ' name and new gateway take effect.
        TTConfig.UpdateConfig()
        Assert.Equal({"EU", "g2"}, {TTConfig.DisplayName, TTConfig.GatewayUrl})
    End Sub

    <Fact>
    Public Sub GetNewPathNamesTheConvertedFiles()
        Dim old As New TP5Migrator With {.RepositoryDirectory = Path.Combine(_root, "v5")}
        ' A 32-character name has the same length as a GUID in "N" format, which is the form used
        ' for course file names.
        Dim course As String = New String("a"c, 32)
        ' The mapping does not depend on letter case or on the file existing:
        ' "RepositoryFiles.xml" maps to discovered.dat, and an unrecognised name such as notes.xml
        ' keeps its base name with .dat.
        Assert.Equal(Path.Combine("N", "discovered.dat"), old.GetNewPath(Path.Combine(old.RepositoryDirectory, "RepositoryFiles.xml"), "N"))
        Assert.Equal(Path.Combine("N", "courses.dat"), old.GetNewPath(old.RepositoryDirectory & "\repositorylist.xml", "N"))
        Assert.Equal(Path.Combine("N", "Courses\" & course & ".dat"), old.GetNewPath(Path.Combine(old.RepositoryDirectory, course & ".xml"), "N"))
        Assert.Equal(Path.Combine("N", "notes.dat"), old.GetNewPath(Path.Combine(old.RepositoryDirectory, "notes.xml"), "N"))
    End Sub

    <Fact>
    Public Sub DiscoveredPathsAreWrittenRelativeToTheMasterOrSettingsFolderAndReadBack()
        Dim migrator As New TP7Migrator With {.DocumentsDirectory = Repository.DefaultMasterDirectory}
        ' The settings folder is made different from the master folder, so the "#" and "$"
        ' prefixes can be told apart.
        Repository._settingsBasedSessionsPath = Path.Combine(_root, "other") & Sep
        ' The master path is upper-cased to show that matching it ignores case; the dates are 1, 2
        ' and 3 January 2020 from i + 1.
        Dim files = {Path.Combine(Repository.DefaultMasterDirectory.ToUpper(), "a.dat"), Repository.SessionDirectory & "b.dat", "/elsewhere/c.dat"}.
            Select(Function(p, i) New TTRepositoryFile(p, Guid.NewGuid(), New Date(2020, 1, i + 1))).ToList()
        migrator.WriteDiscoveredFiles(Nothing, files, New NoEncryption)
        Dim text As String = File.ReadAllText(Repository.RepositoryDataDirectory & "discovered.dat")
        Assert.Contains(">#a.dat<", text)
        Assert.Contains(">$b.dat<", text)
        Assert.Contains(">/elsewhere/c.dat<", text)
        Dim back = migrator.ReadDiscoveredFiles(Repository.RepositoryDataDirectory & "discovered.dat", New NoEncryption)
        ' Reading back expands "#" to the master folder in its original case and "$" to the
        ' settings folder. The path outside both folders is kept as written.
        Assert.Equal({Path.Combine(Repository.DefaultMasterDirectory, "a.dat"), Repository._settingsBasedSessionsPath & "b.dat", "/elsewhere/c.dat"}, back.Select(Function(f) f.Path))
        Assert.Equal(files.Select(Function(f) f.RepositoryID), back.Select(Function(f) f.RepositoryID))
        Assert.Equal(files.Select(Function(f) f.DateModified), back.Select(Function(f) f.DateModified))
    End Sub

    <Fact>
    Public Sub ListedSessionsThatAreMissingOrFailToCopyStillPointAtTheNewFolder()
        Dim old As New TP7Migrator With {.DocumentsDirectory = Dir("old docs")}
        Dim newDocs As String = Dir("new docs")
        Touch(Path.Combine(newDocs, "taken.dat"), "already here")
        ' Guid.Empty and Now are placeholders; only the paths matter in this test.
        Dim files = {"taken.dat", "missing.dat", "locked.dat"}.Select(Function(n) New TTRepositoryFile(Path.Combine(old.DocumentsDirectory, n), Guid.Empty, Now)).ToList()
        Touch(files(0).Path, "taken")
        ' FileShare.None keeps the file locked for the whole Using block, so copying it fails
        ' while CopyAndFixSessions runs.
        Using lock As New FileStream(Touch(files(2).Path), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            old.CopyAndFixSessions(files, newDocs)
        End Using
        ' A name clash in the target gets a " (2)" suffix. The missing and locked files still get
        ' their paths rewritten into the new folder.
        Assert.Equal({"taken (2).dat", "missing.dat", "locked.dat"}.Select(Function(n) Path.Combine(newDocs, n)), files.Select(Function(f) f.Path))
        ' Reading "taken" shows the copy went to the renamed file and the existing file was left
        ' alone.
        Assert.Equal("taken", File.ReadAllText(files(0).Path))
        Assert.False(File.Exists(files(1).Path) Or File.Exists(files(2).Path))
    End Sub

    <Theory>
    <InlineData(GetType(NoEncryption), GetType(XorEncryption), Repository.EncryptionChanged.EncryptedToUnencrypted)>
    <InlineData(GetType(XorEncryption), GetType(NoEncryption), Repository.EncryptionChanged.UnEncryptedToEncrypted)>
    <InlineData(GetType(XorEncryption), GetType(OtherEncryption), Repository.EncryptionChanged.AlteredEncryption)>
    <InlineData(GetType(XorEncryption), GetType(XorEncryption), Repository.EncryptionChanged.None)>
    Public Sub EncryptionChangesAreToldFromTheSettingsTheDataWasWrittenWith(current As Type, written As Type, expected As Repository.EncryptionChanged)
        Repository._repositoryConfig = New RepositoryConfig With {.Encryption = current.AssemblyQualifiedName}
        WriteConfig(Repository.RepositoryDataDirectory, written.AssemblyQualifiedName)
        ' old is filled through a ByRef argument with an instance of the cipher named in the
        ' written config.
        Dim old As ILorvoniaEncryption = Nothing
        ' The expected value depends on how the written cipher differs from the current one: a
        ' different type gives AlteredEncryption, even for a subclass, and the same type gives
        ' None.
        Assert.Equal(expected, Repository.DetectEncryptionChange(old))
        Assert.IsType(written, old)
        Assert.IsType(current, Repository.BuildDefaultEncryption())
    End Sub

    <Theory>
    <InlineData(MsgBoxResult.Abort)>
    <InlineData(MsgBoxResult.Retry)>
    <InlineData(MsgBoxResult.Ignore)>
    Public Sub Version8MovesTheDocumentsFolderAskingAbortRetryOrIgnoreWhenItFails(choice As MsgBoxResult)
        Dim old As New TP8Migrator With {.Version = New Version(8, 0), .DocumentsDirectory = Dir("v8 docs")}
        Touch(Path.Combine(old.DocumentsDirectory, "Sessions", "a.dat"))
        Dim current As Migrator = RepositoryMigration.DetectCurrentRepository()
        ' A file placed in the master folder makes moving the version 8 documents there fail,
        ' which raises one prompt.
        Touch(Repository.DefaultMasterDirectory & "blocker")
        _answers.Enqueue(Function()
                             ' The queued answer deletes the blocking folder before returning the
                             ' choice, so Retry then succeeds.
                             Directory.Delete(Repository.DefaultMasterDirectory, True)
                             Return choice
                         End Function)
        Select Case choice
            Case MsgBoxResult.Abort
                ' Abort ends the migration with MigrationAbortException, while Ignore makes CopyTo
                ' return False.
                Assert.Throws(Of RepositoryMigration.MigrationAbortException)(Sub() old.CopyTo(current))
            Case MsgBoxResult.Retry
                Assert.True(old.CopyTo(current))
            Case Else
                Assert.False(old.CopyTo(current))
        End Select
        Assert.Single(_asked)
        ' The prompt text names the folder that could not be moved.
        Assert.Contains(old.DocumentsDirectory, _asked(0))
        Assert.Equal(choice = MsgBoxResult.Retry, File.Exists(Path.Combine(Repository.DefaultMasterDirectory, "Sessions", "a.dat")))
        ' Only after a successful Retry is the old documents folder gone, because it was moved.
        Assert.Equal(choice <> MsgBoxResult.Retry, Directory.Exists(old.DocumentsDirectory))
    End Sub

End Class
