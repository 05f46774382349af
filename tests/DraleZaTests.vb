Imports System.IO
Imports System.Net
Imports System.Reflection
Imports CefSharp
Imports DraleZa
Imports Lorvonia.Repository
Imports TurningAccountLib
Imports TurningAccountLib.TurningAccount
Imports Xunit
Imports L = DraleZa.My.Resources.Localization

' DraleZa's start, sign-in and About windows, against the account page stand-in on loopback.
Public Class DraleZaTests
    Implements IDisposable

    ''' <summary>
    ''' One account record, written as users.json for the account page and later as store.json for
    ''' offline sign-in; its first and last names produce the "Hello First Last" greeting checked in
    ''' the saved sign-in test.
    ''' </summary>
    Private Const USERS As String = "[{""email"":""first@example.com"",""passwordHash"":""2bb1b87d13acad6621975845e70f331de99e587ba9d7a8235e210fccde5a0411"",""firstName"":""First"",""lastName"":""Last""}]"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own empty folder under the
    ''' temp path, and Dispose deletes it with all its contents.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "dz" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _page As AccountPage
    ''' <summary>
    ''' TTConfig reads its region config through this private shared field; the constructor points
    ''' it into the test folder, so no test reads or writes the program's own config.
    ''' </summary>
    Private Shared ReadOnly ConfigFile As FieldInfo = GetType(TTConfig).GetField("_configFile", BindingFlags.Static Or BindingFlags.NonPublic)
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the path before the
    ''' constructor redirects it, and Dispose puts it back.
    ''' </summary>
    Private ReadOnly _oldConfigFile As Object = ConfigFile.GetValue(Nothing)
    Private ReadOnly _forms As New List(Of Form)
    ''' <summary>
    ''' Message-box texts in the order CloseDialogs met them; tests compare the whole list, so an
    ''' extra or missing box fails them.
    ''' </summary>
    Private ReadOnly _messages As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks only while the UI thread pumps messages, such as inside a modal
    ''' dialog's loop or WaitFor's DoEvents calls. That is when CloseDialogs, and the handlers tests
    ''' add here, can answer windows that the code under test is blocked on.
    ''' </summary>
    Private WithEvents _closer As New Timer With {.Interval = 50, .Enabled = True}

    Public Sub New()
        Directory.CreateDirectory(_dir)
        ' Binding to port 0 lets the system choose a free port; the listener is stopped at once so
        ' AccountPage can bind the same number.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        _page = New AccountPage(port, Write("users.json", USERS), _dir)
        ' The path must be redirected before the file is written and before anything loads it.
        ConfigFile.SetValue(Nothing, Path.Combine(_dir, "region.config"))
        ' The default config has one region whose account server is the page, with the current
        ' time in sortable form as Updated. Tests of the first start overwrite this file with one
        ' that holds only a ConfigSourceUrl.
        Write("region.config", "{""Region"":{""Key"":""t"",""DisplayName"":""Test"",""AccountServerUrl"":""" & _page.Url & """},""Updated"":""" & Now.ToString("s") & """}")
        ' The settings object is process-wide, so each test gets one backed by a file in its own
        ' folder.
        DraleZa.Common.g_oSettings = DraleZaSettings.Load(Path.Combine(_dir, "settings.xml"))
        ResponseDevices.ReadDevices()
        ' The remaining lines clear process-wide state a previous test may have left: the
        ' signed-in account, stored authentication and the browser's global cookies.
        frmLogin.UserAccount = Nothing
        Turning.TTResponseWare.Utilities.ClearAuthentication()
        Cef.GetGlobalCookieManager(Nothing).DeleteCookies()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer goes first, so no Tick handler runs against forms that are being disposed.
        _closer.Dispose()
        _forms.ForEach(Sub(f) f.Dispose())
        _page.Dispose()
        ' Restored before the folder it pointed into is deleted.
        ConfigFile.SetValue(Nothing, _oldConfigFile)
        Turning.TTResponseWare.Utilities.ClearAuthentication()
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Overwrites any existing file and returns its full path, so calls can be nested, as when a
    ''' file is written and its URI goes into the text of the next file.
    ''' </summary>
    Private Function Write(name As String, text As String) As String
        File.WriteAllText(Path.Combine(_dir, name), text)
        Return Path.Combine(_dir, name)
    End Function

    ' Closes each message box that the program shows, keeping its text.
    Private Sub CloseDialogs() Handles _closer.Tick
        ' ToList takes a snapshot first, because closing a box removes it from OpenForms while the
        ' loop is still running.
        For Each box In Application.OpenForms.OfType(Of TTUI.TTMsgBox).ToList()
            ' The text sits in the first child of the box's first child control; this is the
            ' string compared with the localized messages.
            _messages.Add(box.Controls(0).Controls(0).Text)
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' Invokes a non-public instance method by name, used to raise event handlers directly. A
    ''' public, shared or misspelled name makes GetMethod return Nothing and the Invoke call fail,
    ''' and an exception thrown inside the method arrives wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Function [Call](target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Returns the FieldInfo rather than a value, so tests can both read and set private instance
    ''' fields, such as the start time used by the login timeout.
    ''' </summary>
    Private Shared Function Field(target As Object, name As String) As FieldInfo
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
    End Function

    ''' <summary>
    ''' Polls about every 10 ms for up to 15 seconds, running DoEvents between checks so browser
    ''' callbacks and timer ticks can make the condition true. The last check is returned, so a
    ''' condition that never holds gives False to an Assert.True instead of hanging the run.
    ''' </summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim until = Now.AddSeconds(15)
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    ' The sign-in window as the start shows it, past its first activation.
    Private Function ShowLogin() As frmLogin
        Dim login As New frmLogin
        ' Kept so that Dispose disposes it.
        _forms.Add(login)
        login.Show()
        ' Calling the handler by reflection runs the activation work synchronously, before the
        ' caller inspects the window.
        [Call](login, "frmLogin_Activated", login, EventArgs.Empty)
        Return login
    End Function

    Private Shared Function Jar() As CookieContainer
        ' Reads the global cookie manager's non-public Container property, so tests can place
        ' cookies as if the page had set them.
        Return GetType(CookieManager).GetProperty("Container", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Cef.GetGlobalCookieManager(Nothing))
    End Function

    <Fact>
    Public Sub Settings_AreKeptInTheirFile()
        With DraleZa.Common.g_oSettings
            .loginOrganization = "42"
            .SaveSystemSettings()
            ' Reloading from FileName shows that the value went through the file, not only into
            ' the object in memory.
            Assert.Equal("42", DraleZaSettings.Load(.FileName).loginOrganization)
        End With
    End Sub

    ' A signed-in user's repository is a folder of its own; the first run ends with the Sessions folder.
    <Fact>
    Public Sub Start_WaitsForTheSignInWindow_ThenOpensTheUsersRepository()
        ' Every test here that sets AutoUser then expects sign-in to succeed without anything
        ' being typed on the page.
        _page.AutoUser = "first@example.com"
        Dim started = False
        ' StartUp.SignIn blocks until sign-in ends, so the clicking is done from the timer: the
        ' first tick that finds the window activates it and clicks Sign in, and started keeps
        ' later ticks from clicking again.
        AddHandler _closer.Tick, Sub()
            Dim login = Application.OpenForms.OfType(Of frmLogin).FirstOrDefault()
            If login Is Nothing OrElse started Then Return
            started = True
            [Call](login, "frmLogin_Activated", login, EventArgs.Empty)
            login.btnSignIn.PerformClick()
        End Sub
        Assert.True(StartUp.SignIn())
        ' The master directory is shared state; it is pointed into the test folder, with its
        ' trailing separator, and put back at the end of the test.
        Dim documents = Repository._masterDirectory
        Repository._masterDirectory = Path.Combine(_dir, "docs") & Path.DirectorySeparatorChar
        StartUp.OpenRepository()
        ' The data folder is named after the signed-in user's email.
        Assert.EndsWith(Path.DirectorySeparatorChar & "first@example.com" & Path.DirectorySeparatorChar, Repository.RepositoryDataDirectory)
        Assert.False(RepositoryMigration.IsFirstRun(RepositoryMigration.DetectCurrentRepository()))
        Repository._masterDirectory = documents
    End Sub

    <Fact>
    Public Sub FirstStart_ListsRegions_SetRegionSavesItAndGoesOn()
        ' Two regions, of which only the first carries an account server URL.
        Write("regions.json", "[{""Key"":""t"",""DisplayName"":""Test"",""AccountServerUrl"":""" & _page.Url & """},{""Key"":""u"",""DisplayName"":""Other""}]")
        ' A config holding only a source of regions and no chosen region is what makes the window
        ' offer the list; the source here is a file URI.
        Write("region.config", "{""ConfigSourceUrl"":""" & New Uri(Path.Combine(_dir, "regions.json")).AbsoluteUri & """}")
        Dim login = ShowLogin()
        Assert.Equal(2, login.cboRegion.Items.Count)
        Assert.Equal(L.SETREGION, login.btnLogin.Text)
        ' The first region is the one selected, so clicking saves the page's URL as the account
        ' server.
        login.btnLogin.PerformClick()
        Assert.Equal(_page.Url, TTConfig.AccountServerUrl)
        Assert.True(login.pnlLanding.Visible)
    End Sub

    <Fact>
    Public Sub EmptyRegionSource_SaysSoAndCancels()
        ' The nested Write creates the empty list first, then the config pointing at it; the timer
        ' closes the message box that follows.
        Write("region.config", "{""ConfigSourceUrl"":""" & New Uri(Write("regions.json", "[]")).AbsoluteUri & """}")
        Dim login = ShowLogin()
        Assert.Equal({L.CannotLoadRegionsErrorMessage}, _messages)
        Assert.Equal(AuthenticationResult.Cancelled, login.loginResult)
    End Sub

    <Fact>
    Public Sub SignIn_AccountPageSignsIn_OnlyWithItsCookies()
        _page.AutoUser = "first@example.com"
        Dim login = ShowLogin()
        login.btnSignIn.PerformClick()
        ' Two cookies of another domain, which sign-in drops.
        Jar.Add(New Cookie("A_T", "abc", "/", ".127.0.0.1"))
        Jar.Add(New Cookie("I_T", "abc", "/", ".127.0.0.1"))
        Assert.True(WaitFor(Function() login.loginResult = AuthenticationResult.Success))
        ' Two entries are stored after success, so the two cookies added above did not add to
        ' them.
        Assert.Equal(2, Turning.TTResponseWare.Utilities.RetreiveAuthentication().Count)
    End Sub

    <Fact>
    Public Sub SignIn_PageAnswering500_ShowsTheOfflineButton()
        ' Every request is answered with status 500, so the page never loads and the window offers
        ' offline sign-in instead.
        _page.Status = 500
        Dim login = ShowLogin()
        login.btnSignIn.PerformClick()
        Assert.True(WaitFor(Function() login.pnlBrowserBottom.Visible))
        login.btnOffline.PerformClick()
        Assert.True(login.pnlOfflineLogin.Visible)
    End Sub

    ' The page answers 407 until a request carries proxy credentials; the dialog is given some
    ' twice, then cancelled.
    Private Sub AnswerProxyDialogs()
        _page.Status = 407
        Dim asked = 0
        ' The handler stays attached for the rest of the test and counts every proxy dialog it
        ' meets: the first two are closed with OK and user pu, the third with Cancel. Setting
        ' DialogResult on a modal form closes it.
        AddHandler _closer.Tick, Sub()
            Dim proxy = Application.OpenForms.OfType(Of frmProxyLogin).FirstOrDefault()
            If proxy Is Nothing Then Return
            asked += 1
            proxy.txtUser.Text = "pu"
            proxy.DialogResult = If(asked > 2, DialogResult.Cancel, DialogResult.OK)
        End Sub
    End Sub

    <Fact>
    Public Sub SignIn_Proxy407_AsksForCredentialsAndUsesThem()
        AnswerProxyDialogs()
        _page.AutoUser = "first@example.com"
        Dim login = ShowLogin()
        login.btnSignIn.PerformClick()
        Assert.True(WaitFor(Function() login.loginResult = AuthenticationResult.Success))
    End Sub

    <Fact>
    Public Sub RegionSource_Proxy407_AsksForCredentialsAndUsesThem()
        AnswerProxyDialogs()
        Write("regions.json", "[{""Key"":""t"",""DisplayName"":""Test""}]")
        Write("region.config", "{""ConfigSourceUrl"":""http://regions.test/regions.json""}")
        ' The default proxy is process-wide, so it is saved here and restored in Finally, even
        ' when the assertion fails.
        Dim direct = WebRequest.DefaultWebProxy
        ' Routing requests through the page makes the region-source request meet the 407 answers
        ' and the proxy dialog.
        WebRequest.DefaultWebProxy = New WebProxy(_page.Url)
        Try
            ' The list written above has one entry, and exactly that one must reach the combo box.
            Assert.Equal(1, ShowLogin().cboRegion.Items.Count)
        Finally
            WebRequest.DefaultWebProxy = direct
        End Try
    End Sub

    <Fact>
    Public Sub SavedSignIn_SaysHello_ContinueSignsIn_SignOutForgets()
        _page.AutoUser = "first@example.com"
        Dim first = ShowLogin()
        first.btnSignIn.PerformClick()
        ' This first sign-in is not asserted; it only stores a signed-in user for the next window.
        WaitFor(Function() first.loginResult = AuthenticationResult.Success)
        Dim login = ShowLogin()
        ' The greeting uses the names stored by the earlier sign-in, which come from the USERS
        ' record.
        Assert.Equal("Hello First Last", login.lblHello.Text)
        login.btnContinue.PerformClick()
        Assert.True(WaitFor(Function() login.loginResult = AuthenticationResult.Success))
        [Call](login, "lnkSignOut_Click", login, EventArgs.Empty)
        ' Signing out removes stored authentication entirely, so RetreiveAuthentication returns
        ' Nothing rather than an empty list.
        Assert.Null(Turning.TTResponseWare.Utilities.RetreiveAuthentication())
        Assert.True(login.pnlLanding.Visible)
        ' A later window that signs in through the page reads its cookies again: tokens that the
        ' page did not issue fail, and signing in again then succeeds.
        _page.AutoUser = Nothing
        Dim again = ShowLogin()
        again.btnSignIn.PerformClick()
        ' These use the exact domain, unlike the cookies in the first sign-in test, so sign-in
        ' does read them.
        Jar.Add(New Cookie("A_T", "abc", "/", "127.0.0.1"))
        Jar.Add(New Cookie("I_T", "abc", "/", "127.0.0.1"))
        Assert.True(WaitFor(Function() again.loginResult = AuthenticationResult.InvalidCredentials))
        _page.AutoUser = "first@example.com"
        ' DisplayLoginPage loads the page again, and with AutoUser set it now signs the user in.
        [Call](again, "DisplayLoginPage")
        Assert.True(WaitFor(Function() again.loginResult = AuthenticationResult.Success))
    End Sub

    <Fact>
    Public Sub OfflineSignIn_GuestOrTheLocalStore()
        Dim login = ShowLogin()
        [Call](login, "SwitchToOffline", False)
        ' The guest name needs no password.
        login.txtEmail.Text = "guest"
        login.btnLogin.PerformClick()
        Assert.Equal(AuthenticationResult.LocalSuccess, login.loginResult)
        Assert.IsType(Of GuestUserAccount)(frmLogin.UserAccount)
        ' Reset, so the next attempts are judged on their own result.
        login.loginResult = AuthenticationResult.None
        ' The local store path is set, but the file does not exist yet, so the next attempt ends
        ' with NoStoreFound.
        TurningAccount.Initialize(Nothing, _page.Url, "YOUR-APPLICATION-ID", Path.Combine(_dir, "store.json"))
        login.txtEmail.Text = "first@example.com"
        login.txtPassword.Text = "secret"
        login.btnLogin.PerformClick()
        ' Now the store holds the account record, so only the password decides the outcome.
        Write("store.json", USERS)
        login.txtPassword.Text = "wrong"
        login.btnLogin.PerformClick()
        Assert.Equal({L.NoStoreFound, L.LocalAuthenticationFailed}, _messages)
        ' A failed local attempt leaves the result at None, so the window stays open for another
        ' try.
        Assert.Equal(AuthenticationResult.None, login.loginResult)
        login.txtPassword.Text = "secret"
        login.btnLogin.PerformClick()
        Assert.Equal(AuthenticationResult.LocalSuccess, login.loginResult)
    End Sub

    <Fact>
    Public Sub ClosingTheSignInWindow_Cancels()
        Dim login = ShowLogin()
        ' Closing the window without signing in counts as cancelling.
        login.Close()
        Assert.Equal(AuthenticationResult.Cancelled, login.loginResult)
    End Sub

    <Fact>
    Public Sub CtrlAltL_ShowsTheLogFiles()
        ' The log folder is the program's own, not the test folder, so the Finally removes only
        ' the one file written here.
        Directory.CreateDirectory(frmLogViewer.LogDirectory)
        Dim log = Path.Combine(frmLogViewer.LogDirectory, "tpa 2000.01.01 00.00.00.CLOSED.txt")
        File.WriteAllText(log, "logged")
        Try
            Dim login = ShowLogin()
            ' Keys.L combined with the Control and Alt flags is one KeyData value, the same a real
            ' Ctrl+Alt+L press gives.
            [Call](login, "frmLogin_KeyDown", login, New KeyEventArgs(Keys.L Or Keys.Control Or Keys.Alt))
            ' Single fails if no viewer, or more than one, is open.
            Dim viewer = Application.OpenForms.OfType(Of frmLogViewer).Single()
            _forms.Add(viewer)
            ' Selecting the file's entry loads its text into the viewer.
            viewer.lstFiles.SelectedItem = viewer.lstFiles.Items.Cast(Of FileInfo).Single(Function(f) f.Name = Path.GetFileName(log))
            Assert.Equal("logged", viewer.txtLog.Text)
        Finally
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsProductRegionYear_CheckForUpdatesComparesVersions()
        Dim about As New frmAbout
        _forms.Add(about)
        about.Show()
        ' The product is the entry assembly's: DraleZa's in the program, the test runner's here.
        Assert.Equal("About " & Application.ProductName, about.Text)
        ' The region name comes from the DisplayName in the config written by the constructor.
        Assert.Equal("Region: Test", about.lblRegion.Text)
        Assert.Contains(CStr(Now.Year), about.lblCopyright.Text)
        Assert.True(about.btnCheckForUpdates.Enabled)
        ' 999.0 is higher than this assembly's version, so an update is reported; UpdateMessage
        ' reads the version text from the URL.
        DraleZa.Common.g_oSettings.updateUrl = New Uri(Write("update.txt", "999.0")).AbsoluteUri
        Assert.Equal(String.Format(L.UpdateAvailable, "999.0"), frmUpdates.UpdateMessage())
        Dim version = GetType(frmAbout).Assembly.GetName().Version
        Write("update.txt", version.ToString)
        ' The same version as the assembly's means no update.
        Assert.Equal(String.Format(L.NoUpdateAvailable, version), frmUpdates.UpdateMessage())
        File.Delete(Path.Combine(_dir, "update.txt"))
        ' With the file gone the read fails, and the failure message is returned.
        Assert.Equal(L.UpdateCheckFailed, frmUpdates.UpdateMessage())
    End Sub

    <Fact>
    Public Sub LoginPage_AddressCarriesOrganizationAndUser()
        Dim login = ShowLogin()
        DraleZa.Common.g_oSettings.loginOrganization = "42"
        DraleZa.Common.g_oSettings.lastUserId = "u7"
        [Call](login, "DisplayLoginPage")
        ' Both values go into the query, organizationId before userId.
        Assert.Equal(_page.Url & "/authenticate/device?organizationId=42&userId=u7", Field(login, "_brwLogin").GetValue(login).Address)
        DraleZa.Common.g_oSettings.loginOrganization = Nothing
        [Call](login, "DisplayLoginPage")
        ' A missing organization drops its parameter, while the user parameter stays.
        Assert.Equal(_page.Url & "/authenticate/device?userId=u7", Field(login, "_brwLogin").GetValue(login).Address)
    End Sub

    <Fact>
    Public Sub HasCookies_CountsOnlyTheAccountServersLongerValues()
        Dim login = ShowLogin()
        Dim has = Function() [Call](login, "HasCookies", New List(Of String)({"A_T", "I_T"}))
        ' Both values have three characters, but the A_T cookie sits on the leading-dot domain, so
        ' it does not count.
        Jar.Add(New Cookie("A_T", "abc", "/", ".127.0.0.1"))
        Jar.Add(New Cookie("I_T", "abc", "/", "127.0.0.1"))
        Assert.False(has())
        ' On the exact domain now, but two characters are not enough.
        Jar.Add(New Cookie("A_T", "ab", "/", "127.0.0.1"))
        Assert.False(has())
        ' A cookie with the same name, domain and path replaces the earlier one in a
        ' CookieContainer, so A_T now has three characters and both names count.
        Jar.Add(New Cookie("A_T", "abc", "/", "127.0.0.1"))
        Assert.True(has())
    End Sub

    <Fact>
    Public Sub FrameLoadEnd_200Through400CountAsLoaded()
        Dim login = ShowLogin()
        ' 200 and 400 are both ends of the loaded range, and neither shows the bottom panel.
        For Each code In {200, 400}
            [Call](login, "brwLogin_FrameLoadEnd", login, New FrameLoadEndEventArgs With {.HttpStatusCode = code})
        Next
        Assert.False(login.pnlBrowserBottom.Visible)
        For Each code In {199, 401}
            ' The panel is hidden again before each code, so each one must show it on its own; 199
            ' and 401 lie just outside the range.
            login.pnlBrowserBottom.Visible = False
            [Call](login, "brwLogin_FrameLoadEnd", login, New FrameLoadEndEventArgs With {.HttpStatusCode = code})
            Assert.True(login.pnlBrowserBottom.Visible)
        Next
    End Sub

    <Fact>
    Public Sub PageTimeout_After20Seconds_ShowsTheOfflinePanel()
        ' The page waits longer than the test runs, so loading never finishes on its own.
        _page.DelaySeconds = 30
        Dim login = ShowLogin()
        login.btnSignIn.PerformClick()
        ' The tick treats this field as the time loading began; setting it back stands in for
        ' waiting.
        Dim start = Field(login, "minDisplayTime")
        ' 19 seconds ago is below the 20-second limit, so no offline panel.
        start.SetValue(login, Now.AddSeconds(-19))
        [Call](login, "tmrLoginTimeout_Tick", login, EventArgs.Empty)
        Assert.False(login.pnlOfflineLogin.Visible)
        ' 21 seconds ago is past the limit, so this tick shows the offline panel.
        start.SetValue(login, Now.AddSeconds(-21))
        [Call](login, "tmrLoginTimeout_Tick", login, EventArgs.Empty)
        Assert.True(login.pnlOfflineLogin.Visible)
    End Sub

    <Fact>
    Public Sub OfflineSignInButton_EnabledByItsRules()
        Dim login = ShowLogin()
        [Call](login, "SwitchToOffline", False)
        login.txtEmail.Text = "a"
        ' An email without a password is not enough.
        Assert.False(login.btnLogin.Enabled)
        login.txtPassword.Text = "b"
        Assert.True(login.btnLogin.Enabled)
        login.txtPassword.Text = ""
        Assert.False(login.btnLogin.Enabled)
        ' The guest name is recognized whatever its case, and it needs no password.
        login.txtEmail.Text = "GUEST"
        Assert.True(login.btnLogin.Enabled)
    End Sub
End Class
