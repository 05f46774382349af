' Drives the sign-in window. On first activation it accepts an account that is already set or a
' receiver-licensed one, or it refreshes or picks a region configuration and then tries a stored
' cookie sign-in before showing the landing page. Sign In embeds a Chromium browser on the account
' server's device page. A timer waits for that page, enlarges the form into browser mode, and
' falls back to an offline email/password panel if loading runs too long. A success redirect, the
' success address or the two required cookies shrink the form back and start a BackgroundWorker
' that signs in with the browser's cookies, leaving the outcome in loginResult. Browser callbacks
' reach the UI thread through Invoke or BeginInvoke, and the pageLoaded, minTimePassed and
' pageLoadFailed flags coordinate them with the timer.
Imports Turning.TTResponseWare
Imports DraleZa.Common
Imports Turning.TTResponseSources
Imports TurningAccountLib
Imports Lorvonia.Repository
Imports TurningAccountLib.TurningAccount
Imports System.Security.Permissions
Imports TurningControls
Imports System.Net
Imports System.ComponentModel
Imports DraleZa.Service
Imports TTResponseSources
Imports TTUI
Imports Turning.TTResponseWare.Utilities
Imports CefSharp
Imports CefSharp.WinForms
Friend Class frmLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Written by the worker thread, the close paths and RunWorkerCompleted's inputs;
    ''' RunWorkerCompleted copies it into loginResult.
    ''' </summary>
    Private _loginResult As TurningAccountLib.TurningAccount.AuthenticationResult
    ''' <summary>
    ''' Holds the exception caught in LoginWorker_DoWork so RunWorkerCompleted can choose the error
    ''' dialog by the exception's type.
    ''' </summary>
    Private _loginException As Exception
    ''' <summary>
    ''' Result the form exposes: LocalSuccess for guest, offline and receiver sign-ins, Success or
    ''' LocalSuccess after the worker, Cancelled when the form is closed.
    ''' </summary>
    Public loginResult As TurningAccount.AuthenticationResult
    ''' <summary>
    ''' Path suffix that marks a finished browser sign-in; compared with EndsWith against redirect
    ''' targets and the browser address.
    ''' </summary>
    Private Const successPage As String = "/authenticate/success"
    ''' <summary>
    ''' Seconds past minDisplayTime after which tmrLoginTimeout stops the browser load and switches
    ''' to the offline panel.
    ''' </summary>
    Private Const LOGIN_PAGE_TIMEOUT As Integer = 20
    Private WithEvents LoginWorker As New BackgroundWorker
    Private ScaleFactor As New SizeF(1, 1)
    ''' <summary>
    ''' Set by CheckPageLoad once any load finishes; CheckLoginPage needs it together with
    ''' minTimePassed before showing the browser.
    ''' </summary>
    Private pageLoaded As Boolean = False
    ''' <summary>
    ''' Set when the timeout fires or Offline is clicked; from then on CheckPageLoad returns at
    ''' once, so a late load can't bring back the browser view.
    ''' </summary>
    Private pageLoadFailed As Boolean = False
    ''' <summary>
    ''' Set by the timer tick once Now has passed minDisplayTime.
    ''' </summary>
    Private minTimePassed As Boolean = False
    ''' <summary>
    ''' Reference time for the browser timing: DisplayLoginPage sets it to Now, and
    ''' ProxyAuthentication_Handler moves it while the proxy dialog is open.
    ''' </summary>
    Private minDisplayTime As Date
    ''' <summary>
    ''' Form size before SwitchToBrowser enlarged it; StartRestoreSmallSize returns to it, and while
    ''' it is still empty the size is left alone.
    ''' </summary>
    Private oldSize As New Size(0, 0)
    ''' <summary>
    ''' Browser-mode size in design units; ScaleControl multiplies it by the DPI factor, so a factor
    ''' of 1.5 gives 1245 x 1005.
    ''' </summary>
    Private loginSize As New Size(830, 670)
    Public Shared Property UserAccount As IUserAccount
    Private WithEvents brwLogin As ChromiumWebBrowser
    ''' <summary>
    ''' Declared WithEvents, so setting it to Nothing, as the close paths do, also detaches
    ''' channelmanager_DevicesChanged.
    ''' </summary>
    Private WithEvents channelmanager As Turning.TTResponseSources.TTChannelManager
    ''' <summary>
    ''' Set by Continue on this form only; a later sign-in window reads the browser's cookies again.
    ''' </summary>
    Public Property AutoSignIn As Boolean = False
    Private _isFormBeingDragged As Boolean = False
    Private _mouseDownX, _mouseDownY As Integer

    Private _ContinueIsPressed As Boolean = False
    Private _loginIsPressed As Boolean = False

    Private Delegate Sub SwitchToOfflineDelegate(ByVal fromBrowser As Boolean)
    ''' <summary>
    ''' Invoking it only reveals the bottom bar of the browser panel. The Offline button on that
    ''' bar is what calls SwitchToOffline.
    ''' </summary>
    Private _ShowOfflineButton As New SwitchToOfflineDelegate(AddressOf ShowOfflineButton)

    Private Delegate Sub CheckPageLoadDelegate()
    ''' <summary>
    ''' Queued with BeginInvoke from browser events so CheckPageLoad runs on the UI thread.
    ''' </summary>
    Private _CheckPageLoad As New CheckPageLoadDelegate(AddressOf CheckPageLoad)

    ''' <summary>
    ''' Last redirect target that ended with successPage; CheckPageLoad treats it as a finished
    ''' sign-in.
    ''' </summary>
    Private _redirectPage As String

    Private Delegate Sub DisplayProxyLoginDelegate()
    ''' <summary>
    ''' Wraps DisplayProxyLogin for Invoke; the Boolean result is dropped, so
    ''' ProxyAuthentication_Handler reads frmProxyLogin.UseCredentials instead.
    ''' </summary>
    Private _DisplayProxyLogin As New DisplayProxyLoginDelegate(Sub() DisplayProxyLogin())

    Private _exception As Exception = Nothing


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Keeps a reference to the shared channel manager so its DevicesChanged event reaches this
        ' form.
        channelmanager = ResponseDevices.m_oResponseSource.ChannelManager

        ' Double-buffered user painting, repainted on every resize; StartRestoreSmallSize applies
        ' the same styles again when leaving browser mode.
        Me.SetStyle(ControlStyles.UserPaint _
                            Or ControlStyles.OptimizedDoubleBuffer _
                            Or ControlStyles.ResizeRedraw, True)
        UpdateStyles()

        ' Add any initialization after the InitializeComponent() call.
        lblVersion.Text = Common.DisplayString(My.Resources.Localization.LoginVersion, Me.ProductVersion)

        ' Browser engine settings; they take effect only if this form is the first to call
        ' Cef.Initialize in the process.
        Dim settings As New CefSharp.WinForms.CefSettings
        settings.DisableGpuAcceleration()
        ' Verbose engine logging in debug mode, errors only otherwise.
        If TTConfig.DebugMode Then
            settings.LogSeverity = LogSeverity.Verbose
        Else
            settings.LogSeverity = LogSeverity.Error
        End If

        'Required for file:// URLs to access other file:// URLs
        settings.CefCommandLineArgs.Add("allow-universal-access-from-files", 1)
        settings.CefCommandLineArgs.Add("allow-file-access-from-files", 1)

        'Specify a log file.  Silently goes away if it can't be opened.
        settings.LogFile = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DraleZa8\Repositories\browserlog.txt")

        ' Persistent browser cache under AppData, in the same folder tree as the log file above.
        settings.CachePath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DraleZa8")

        ' Must run before any ChromiumWebBrowser is created. CefSharp allows Cef.Initialize only
        ' once per process, so a later sign-in window uses the engine the first one started.
        If Not CefSharp.Cef.IsInitialized Then CefSharp.Cef.Initialize(settings)


    End Sub

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SetWindowText(ByVal hwnd As IntPtr, ByVal lpString As String) As Boolean
    End Function

    ''' <summary>
    ''' Tries a silent sign-in before showing any sign-in UI. The account library is configured,
    ''' stored cookies (or the generic set when there are none) are replayed, and a Success result
    ''' shows the auto sign-in panel. Any other result, no cookies at all, or an exception leads to
    ''' the landing page instead.
    ''' </summary>
    Private Sub StartLogin()
        lblStatus.Text = My.Resources.Localization.ConnectingServer

        ' Points the account library at the account API under the gateway, the account server and
        ' a user store file in the repository data directory; the cookie, offline and worker
        ' sign-ins on this form all call into it.
        TurningAccountLib.TurningAccount.Initialize(Lorvonia.Repository.TTConfig.GatewayUrl & "/account-api", TTConfig.AccountServerUrl, "YOUR-APPLICATION-ID", Lorvonia.Repository.Repository.RepositoryDataDirectory & "userstore.json")

        Try
            ' Cookies kept from an earlier sign-in; the generic set is read only when this first
            ' call returns Nothing.
            Dim oCookies As List(Of Net.Cookie) = Utilities.RetreiveAuthentication
            If (oCookies Is Nothing) Then
                oCookies = Utilities.RetreiveGenericAuthentication
            End If

            ' AndAlso keeps LoginWithCookie from being called when neither source returned
            ' cookies.
            If oCookies IsNot Nothing AndAlso TurningAccountLib.TurningAccount.LoginWithCookie(oCookies) = AuthenticationResult.Success Then
                SwitchToAutoSignIn()
            Else
                ' Display login page, if we fail to login.
                DisplayLandingPage()
            End If
        Catch ex As Exception

            DisplayLandingPage()

        End Try
    End Sub

    ''' <summary>
    ''' Shows only the landing panel, with Sign In focused; btnLogin is hidden and disabled so Enter
    ''' in frmLogin_KeyDown can't trigger it here.
    ''' </summary>
    Private Sub DisplayLandingPage()
        pnlLanding.Visible = True
        btnSignIn.Focus()
        pnlStatus.Visible = False
        pnlOfflineLogin.Visible = False
        pnlRegions.Visible = False
        pnlAutoSignIn.Visible = False
        btnLogin.Enabled = False
        btnLogin.Visible = False
        btnSignIn.Focus()

    End Sub

    ''' <summary>
    ''' Builds the device sign-in address, creates the embedded browser with its menu, popup,
    ''' request and keyboard handlers, shows the status panel and starts the timeout timer. The
    ''' browser only becomes visible once CheckLoginPage sees the page loaded and minDisplayTime
    ''' passed.
    ''' </summary>
    Private Sub DisplayLoginPage()

        Dim loginUrl As String = TTConfig.AccountServerUrl & "/authenticate/device"

        ' Query built from saved settings, with the values appended as they stand: organization
        ' "abc" and last user "u1" give "?organizationId=abc&userId=u1"; with neither set, no "?"
        ' is added.
        Dim parameters As String = Nothing

        ' Add control parameters
        If Not String.IsNullOrEmpty(Common.g_oSettings.loginOrganization) Then
            parameters = "organizationId=" & Common.g_oSettings.loginOrganization
        End If
        If Not String.IsNullOrEmpty(Common.g_oSettings.lastUserId) Then
            If parameters IsNot Nothing Then
                parameters = parameters & "&"
            End If
            parameters = parameters & "userId=" & Common.g_oSettings.lastUserId
        End If
        If Not String.IsNullOrEmpty(parameters) Then
            loginUrl = loginUrl & "?" & parameters
        End If

        brwLogin = New ChromiumWebBrowser(loginUrl, Nothing)

        brwLogin.Dock = DockStyle.Fill

        pnlBrowser.Controls.Add(brwLogin)
        brwLogin.BringToFront()
        ' Empties the engine's global cookie store, which HasCookies and LoginWorker_DoWork later
        ' read for the account server.
        CefSharp.Cef.GetGlobalCookieManager(Nothing).DeleteCookies()
        ' Two-letter UI language code passed to the request handler.
        Dim lang As String = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
        brwLogin.MenuHandler = New myMenuHandler
        brwLogin.LifeSpanHandler = New myLifeSpanHandler

        Dim oRequestHandler As New myRequestHandler(lang)
        ' Request-handler events come from the browser; the handlers below move to the UI thread
        ' themselves through Invoke or BeginInvoke.
        AddHandler oRequestHandler.ProxyAuthentication, AddressOf ProxyAuthentication_Handler
        AddHandler oRequestHandler.Redirect, AddressOf Redirect_Handler
        brwLogin.RequestHandler = oRequestHandler

        Dim keyboardHandler As New myKeyboardHandler
        AddHandler keyboardHandler.OfflineShortCutPressed, AddressOf OfflineShortCutPressed_Handler
        brwLogin.KeyboardHandler = keyboardHandler

        pnlStatus.Visible = True
        pnlLanding.Visible = False
        pnlOfflineLogin.Visible = False
        pnlRegions.Visible = False
        pnlAutoSignIn.Visible = False
        btnLogin.Enabled = False

        ' Starts the timing window: the browser may appear on the first tick after this, and the
        ' offline fallback comes LOGIN_PAGE_TIMEOUT seconds later.
        minDisplayTime = Now()

        tmrLoginTimeout.Enabled = True
    End Sub

    ''' <summary>
    ''' Loads the region list for a run without configuration, retrying while a proxy asks for
    ''' credentials, then fills cboRegion and shows the region panel. Any failure, including a
    ''' declined proxy dialog or an empty list (setting SelectedIndex to 0 then throws), shows an
    ''' error and closes the form.
    ''' </summary>
    Private Sub StartRegions()
        lblStatus.Text = My.Resources.Localization.LoadingRegions
        ' Lets the status text paint before the blocking configuration load.
        Application.DoEvents()
        Try
            Dim config As List(Of DictionaryEntry) = Nothing
            Dim retry As Boolean = True

            While retry
                Try
                    config = TTConfig.LoadConfigList

                    retry = False
                Catch ex As Exception
                    ' A proxy demand is recognised by its exact message text; any other error ends
                    ' the loop by rethrowing.
                    If ex.Message = "Proxy Authentication Required" Then
                        If DisplayProxyLogin() Then
                            TTLog.LogMessage(TTLog.LogEventType.Information, "Creating Proxy credentials")
                            Dim credentials As New NetworkCredential(frmProxyLogin.ProxyUser, frmProxyLogin.ProxyPassword)
                            ' Credentials go both to the default proxy used by WebRequest and to
                            ' ResponseWareServer; the loop then retries LoadConfigList.
                            WebRequest.DefaultWebProxy.Credentials = credentials
                            ResponseWareServer.SetCredentials(credentials)
                        Else
                            Throw ex
                        End If
                    Else
                        Throw ex
                    End If
                End Try
            End While

            ' Each entry is a DictionaryEntry: the key is what btnLogin_Click stores with
            ' SetConfig, and the value is what the list shows.
            cboRegion.DisplayMember = "value"
            cboRegion.ValueMember = "key"
            For Each entry In config
                cboRegion.Items.Add(entry)
            Next

            cboRegion.SelectedIndex = 0

            SwitchToRegion()
        Catch ex As Exception
            TTMsgBox.ShowForm(My.Resources.Localization.CannotLoadRegionsErrorMessage)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Records the DPI factor and scales loginSize with it before the base scaling runs; the Single
    ''' products are converted to whole pixels.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ScaleFactor = factor
        loginSize = New Size(loginSize.Width * factor.Width, loginSize.Height * factor.Height)
        MyBase.ScaleControl(factor, specified)
    End Sub

    ''' <summary>
    ''' Asks for proxy credentials for the given realm on the UI thread and reports through result
    ''' whether to use them. While the dialog is open, minDisplayTime sits 30 minutes ahead so the
    ''' timer neither shows the browser nor times out. Accepting then restarts the full 20-second
    ''' window from Now; declining sets it 10 seconds back, leaving about 10 seconds before the
    ''' offline fallback.
    ''' </summary>
    Private Sub ProxyAuthentication_Handler(ByVal realm As String, ByRef result As Boolean)
        minDisplayTime = Now.AddMinutes(30)
        frmProxyLogin.Realm = realm
        ' Invoke blocks until the dialog has closed, so UseCredentials is read only afterwards.
        Invoke(_DisplayProxyLogin)

        result = frmProxyLogin.UseCredentials
        If Not result Then
            minDisplayTime = Now.AddSeconds(-10)
        Else
            minDisplayTime = Now()
        End If
    End Sub

    ''' <summary>
    ''' Disabling the timer before switching makes a second call do nothing and stops the page
    ''' timeout.
    ''' </summary>
    Private Sub CheckLoginPage()
        If pageLoaded AndAlso minTimePassed AndAlso tmrLoginTimeout.Enabled Then
            tmrLoginTimeout.Enabled = False
            SwitchToBrowser()
        End If
    End Sub

    ''' <summary>
    ''' Turns the small fixed form into a resizable browser window of loginSize, centred on the
    ''' small form. Example: a 400x300 form at (500,400) becomes 830x670 at (500+(400-830)/2,
    ''' 400+(300-670)/2) = (285,215). The form stays hidden while its style and size change.
    ''' </summary>
    Private Sub SwitchToBrowser()
        Me.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.ShowIcon = True
        Me.MinimizeBox = True
        Me.MaximizeBox = True
        Me.ControlBox = True
        Me.pnlMain.Visible = False

        oldSize = Me.Size
        ' Clears any maximum first so the larger size can be applied.
        Me.MaximumSize = Nothing

        Me.Size = loginSize
        Me.MinimumSize = loginSize

        Me.Location = New Point(Left + (oldSize.Width - Me.Width) / 2, Top + (oldSize.Height - Me.Height) / 2)
        brwLogin.Focus()
        Me.Visible = True
        Me.Activate()
        ' With no AcceptButton, Enter is not taken as a click of a default button while the web
        ' page has focus.
        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' Shows the email/password panel; fromBrowser first shrinks the form back out of browser mode.
    ''' Sign-in stays disabled until the text handlers enable it.
    ''' </summary>
    Private Sub SwitchToOffline(ByVal fromBrowser As Boolean)
        If fromBrowser Then
            StartRestoreSmallSize()
        End If

        prgConnecting.Visible = False
        tmrLoginTimeout.Enabled = False
        pnlStatus.Visible = False
        btnLogin.Enabled = False
        btnLogin.Text = My.Resources.Localization.SIGNIN
        btnLogin.Visible = True
        pnlOfflineLogin.Visible = True
        txtEmail.Focus()
    End Sub

    ''' <summary>
    ''' The region panel's button is enabled at once, since StartRegions has already selected the
    ''' first region.
    ''' </summary>
    Private Sub SwitchToRegion()
        pnlRegions.Visible = True
        pnlStatus.Visible = False
        pnlOfflineLogin.Visible = False
        pnlAutoSignIn.Visible = False
        btnLogin.Text = My.Resources.Localization.SETREGION
        btnLogin.Enabled = True
        btnLogin.Visible = True
    End Sub

    ''' <summary>
    ''' Greets the user by the names held in the account library after the cookie sign-in; Continue
    ''' gets focus so Enter runs it.
    ''' </summary>
    Private Sub SwitchToAutoSignIn()
        pnlRegions.Visible = False
        pnlStatus.Visible = False
        pnlOfflineLogin.Visible = False
        pnlAutoSignIn.Visible = True
        lblHello.Text = Common.DisplayString(My.Resources.Localization.AutoSignInHello, TurningAccount.FirstName, TurningAccount.LastName)
        lnkSignOut.Text = Common.DisplayString(My.Resources.Localization.AutoSignInSignOut, TurningAccount.FirstName)
        btnContinue.Focus()
    End Sub

    ''' <summary>
    ''' Leaves browser mode: un-maximizes, makes the form fixed-size without min/max boxes, returns
    ''' to oldSize centred on the current bounds, stops the timeout, disables the browser panel and
    ''' shows the main panel with a loading message. Used after a browser sign-in, after choosing
    ''' offline from the browser, and for accounts already set or receiver-licensed.
    ''' </summary>
    Private Sub StartRestoreSmallSize()
        ' Returns to Normal state first so the size and location below apply to the visible
        ' window.
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        End If

        Me.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        Me.ShowIcon = True
        Me.MinimumSize = Nothing
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ControlBox = True

        Dim currentSize = Me.Size
        ' Skipped when the browser was never shown, so the form keeps its current size.
        If Not oldSize.IsEmpty Then
            Me.Size = oldSize
            Me.Location = New Point(Left + (currentSize.Width - Me.Width) / 2, Top + (currentSize.Height - Me.Height) / 2)
        End If

        tmrLoginTimeout.Enabled = False

        pnlBrowser.Visible = False
        pnlBrowser.Enabled = False
        pnlMain.Visible = True

        lblStatus.Text = Common.DisplayString(My.Resources.Localization.LoadingDraleZa, Application.ProductName)
        Me.SetStyle(ControlStyles.UserPaint _
            Or ControlStyles.OptimizedDoubleBuffer _
            Or ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()

        Me.Visible = True
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Shrinks the form back, then starts the cookie sign-in worker.
    ''' </summary>
    Private Sub SwitchToMain()
        StartRestoreSmallSize()
        Login()
    End Sub

    ''' <summary>
    ''' Set while a sign-in runs; cleared when the worker completes, so a failed sign-in can be
    ''' tried again. The proxy retry in RunWorkerCompleted calls RunWorkerAsync directly instead.
    ''' </summary>
    Private pending As Boolean = False

    ''' <summary>
    ''' Starts LoginWorker unless it is running or a sign-in is still pending, so repeated success
    ''' signals from CheckPageLoad or repeated Continue presses start only one sign-in.
    ''' </summary>
    Private Sub Login()
        If Not LoginWorker.IsBusy AndAlso Not pending Then
            pending = True
            ' Set the View layer Cursor to use the WaitCursor.  
            Cursor = Cursors.WaitCursor
            LoginWorker.RunWorkerAsync()
        End If
    End Sub

    Private Sub pnlTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            _isFormBeingDragged = True
            _mouseDownX = e.X
            _mouseDownY = e.Y
        End If
    End Sub

    ''' <summary>
    ''' Moves the form by the pointer's distance from where it was pressed; e is relative to the
    ''' panel, which moves with the form, so pressing at (10,5) and moving to (14,7) shifts the form
    ''' by (4,2).
    ''' </summary>
    Private Sub pnlTitle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (_isFormBeingDragged) Then
            Me.Location = New Point(Me.Location.X + (e.X - _mouseDownX), Me.Location.Y + (e.Y - _mouseDownY))
        End If
    End Sub

    Private Sub pnlTitle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            _isFormBeingDragged = False
        End If
    End Sub

    ''' <summary>
    ''' An empty field disables sign-in, except that "guest" in any letter case enables it without a
    ''' password; the password handler below re-evaluates without that exception.
    ''' </summary>
    Private Sub txtEmail_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.TextChanged
        If txtEmail.Text.Length > 0 AndAlso txtPassword.Text.Length > 0 Then
            btnLogin.Enabled = True
        ElseIf UCase(txtEmail.Text) = "GUEST" Then
            btnLogin.Enabled = True
        Else
            btnLogin.Enabled = False
        End If
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        If txtEmail.Text.Length > 0 AndAlso txtPassword.Text.Length > 0 Then
            btnLogin.Enabled = True
        Else
            btnLogin.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Marks the sign-in as cancelled and drops the channel manager, which also detaches its
    ''' DevicesChanged handler.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As EventArgs)
        _loginResult = TurningAccountLib.TurningAccount.AuthenticationResult.Cancelled
        loginResult = _loginResult

        channelmanager = Nothing
    End Sub


    ''' <summary>
    ''' Runs on the worker thread. Unless AutoSignIn is set, it reads the browser's cookies for the
    ''' account server, keeps those whose domain appears in the server address, and signs in with
    ''' name/value copies of them. The result goes to _loginResult; any exception becomes
    ''' UnexpectedError, with the exception kept for RunWorkerCompleted.
    ''' </summary>
    Private Sub LoginWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles LoginWorker.DoWork
        Try
            If Not AutoSignIn() Then

                Dim visitor As New webviewCookies

                CefSharp.Cef.GetGlobalCookieManager(Nothing).VisitUrlCookies(TTConfig.AccountServerUrl, True, visitor)

                ' Cookie visiting completes asynchronously; this loop spins until the visitor
                ' reports it is done.
                While (Not visitor.IsDone)
                    Application.DoEvents()
                End While

                If (visitor Is Nothing) Then
                    TTMsgBox.ShowForm("Cookies list is not initiated.")
                    _loginResult = TurningAccount.AuthenticationResult.InvalidCredentials
                    Exit Sub
                ElseIf (Not visitor.Exception Is Nothing) Then
                    TTExceptionForm.Display(visitor.Exception, "Unable to read cookies")
                    _loginResult = TurningAccount.AuthenticationResult.InvalidCredentials
                    Exit Sub
                End If

                Dim i As Integer
                ' i starts at 0 and advances only when a cookie is kept, because RemoveAt shifts
                ' the next cookie into slot i.
                Do While i < visitor.Cookies.Count
                    ' Substring test: a cookie is kept when its Domain text appears anywhere in
                    ' AccountServerUrl.
                    If Not TTConfig.AccountServerUrl.Contains(visitor.Cookies(i).Domain) Then
                        visitor.Cookies.RemoveAt(i)
                    Else
                        i += 1
                    End If
                Loop
                ' Pass the cookies to the login function.

                Dim cookies As New List(Of System.Net.Cookie)
                For Each cookie As Net.Cookie In visitor.Cookies
                    ' Only name and value are copied; domain, path and expiry are not passed on.
                    cookies.Add(New Net.Cookie(cookie.Name, cookie.Value))
                Next

                _loginResult = TurningAccountLib.TurningAccount.LoginWithCookie(cookies)
            Else
                ' AutoSignIn is set only by btnContinue_Click, on the panel shown after
                ' StartLogin's cookie sign-in returned Success, so no second request is made.
                _loginResult = TurningAccount.AuthenticationResult.Success
            End If
        Catch ex As System.Exception
            _loginResult = TurningAccount.AuthenticationResult.UnexpectedError
            _loginException = ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and turns _loginResult into feedback: success values are published
    ''' (LocalSuccess with a notice), invalid credentials get a message, and errors are shown by
    ''' exception type. A 407 from the account server prompts for proxy credentials and, if they are
    ''' given, reruns the worker and returns early, leaving pending set and the wait cursor on.
    ''' Otherwise loginResult is copied, pending is cleared and the cursor restored, so another
    ''' attempt can start.
    ''' </summary>
    Private Sub LoginWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles LoginWorker.RunWorkerCompleted
        If _loginResult = TurningAccount.AuthenticationResult.Success OrElse _loginResult = TurningAccount.AuthenticationResult.LocalSuccess Then
            If _loginResult = TurningAccount.AuthenticationResult.LocalSuccess Then
                TTMsgBox.ShowForm(My.Resources.Localization.LocalLoginAlert)
            End If
            loginResult = _loginResult
        ElseIf _loginResult = TurningAccount.AuthenticationResult.InvalidCredentials Then
            TTMsgBox.ShowForm(My.Resources.Localization.AuthenticationFailed, , My.Resources.Localization.SignInFailed)
        ElseIf TypeOf _loginException Is TurningAccountException Then
            Dim ex As TurningAccountException = _loginException
            If ex.StatusCode = HttpStatusCode.ProxyAuthenticationRequired Then
                Dim result As Boolean = False
                ProxyAuthentication_Handler("", result)
                If result Then
                    Dim credentials As New NetworkCredential(frmProxyLogin.ProxyUser, frmProxyLogin.ProxyPassword)
                    WebRequest.DefaultWebProxy.Credentials = credentials
                    Turning.TTResponseWare.ResponseWareServer.SetCredentials(credentials)
                    LoginWorker.RunWorkerAsync()
                    Exit Sub
                End If
            End If
            ' A status of 500, for example, is shown with its enum name InternalServerError, the
            ' number 500 and the request URL.
            Dim errorText As String = DisplayString(My.Resources.Localization.AuthenticationHttpError, System.Enum.GetName(GetType(HttpStatusCode), ex.StatusCode), ex.StatusCode, ex.Url.ToString)
            TTExceptionForm.DisplayError(_loginException, errorText, My.Resources.Localization.SignInFailed)
        ElseIf TypeOf _loginException Is Net.WebException Then
            TTExceptionForm.DisplayError(_loginException, _loginException.Message, My.Resources.Localization.SignInFailed)
        Else
            TTExceptionForm.DisplayError(_loginException, My.Resources.Localization.AuthenticationError, My.Resources.Localization.SignInFailed)
        End If

        loginResult = _loginResult
        pending = False
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' With minDisplayTime at 10:00:00, the first tick after 10:00:00 sets minTimePassed and may
    ''' show the browser; a tick after 10:00:20, while the timer still runs, stops the load and
    ''' shows the offline panel. CheckLoginPage disables the timer, so a page shown in time reaches
    ''' no later timeout check.
    ''' </summary>
    Private Sub tmrLoginTimeout_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrLoginTimeout.Tick
        If Now() > minDisplayTime Then
            minTimePassed = True
            CheckLoginPage()
        End If

        If Now() > minDisplayTime.AddSeconds(LOGIN_PAGE_TIMEOUT) Then
            brwLogin.GetBrowser.StopLoad()
            pageLoadFailed = True
            SwitchToOffline(False)
        End If
    End Sub

    ''' <summary>
    ''' The Static flag limits the start-up decision to the first activation. Order: an account
    ''' already set signs in locally; a licensed receiver becomes the account, downgraded with a
    ''' notice when GiveReceiverWarning says so for its expiry date; otherwise an existing
    ''' configuration is refreshed if outdated and StartLogin runs, and without one the user picks a
    ''' region.
    ''' </summary>
    Private Sub frmLogin_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Static alreadyShown As Boolean = False

        If Not alreadyShown Then
            alreadyShown = True

            If UserAccount IsNot Nothing Then
                loginResult = AuthenticationResult.LocalSuccess
                StartRestoreSmallSize()
            ElseIf ResponseDevices.m_oResponseSource.ChannelManager.HasReceiverLicense Then
                Dim ReceiverAccount As New ReceiverUserAccount(ResponseDevices.m_oResponseSource.ChannelManager.LicensedReceiver, ResponseDevices.m_oResponseSource.ChannelManager.ReceiverLicense)
                If Common.g_oSettings.GiveReceiverWarning(ReceiverAccount.LicenseExpiration.Date) Then
                    'downgrade receiver
                    ResponseDevices.m_oResponseSource.ChannelManager.DowngradeLicense(ResponseDevices.m_oResponseSource.ChannelManager.LicensedReceiver)
                    'display offline license expired message
                    TTMsgBox.ShowForm(Common.DisplayString(My.Resources.Localization.OfflineLicenseExpired, Repository.TurningPhoneNumber))
                End If

                UserAccount = ReceiverAccount

                loginResult = AuthenticationResult.LocalSuccess
                StartRestoreSmallSize()
            Else
                If Lorvonia.Repository.TTConfig.HasConfig Then
                    If Not Lorvonia.Repository.TTConfig.IsConfigUptodate Then
                        Dim retry As Boolean = True

                        ' Unlike StartRegions, a declined proxy dialog or any other error just
                        ' ends the loop, and StartLogin proceeds with the stored configuration.
                        While retry
                            Try
                                Lorvonia.Repository.TTConfig.UpdateConfig()
                                retry = False
                            Catch ex As Exception
                                If ex.Message = "Proxy Authentication Required" Then
                                    If DisplayProxyLogin() Then
                                        Dim credentials As New NetworkCredential(frmProxyLogin.ProxyUser, frmProxyLogin.ProxyPassword)
                                        WebRequest.DefaultWebProxy.Credentials = credentials
                                        ResponseWareServer.SetCredentials(credentials)
                                    Else
                                        retry = False
                                    End If
                                Else
                                    retry = False
                                End If
                            End Try
                        End While
                    End If

                    StartLogin()
                Else
                    StartRegions()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes the browser control, with its engine resources, once the form has closed.
    ''' </summary>
    Private Sub frmLogin_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If brwLogin IsNot Nothing Then
            brwLogin.Dispose()
            brwLogin = Nothing
        End If

    End Sub

    ''' <summary>
    ''' A user close is cancelled, keeping the form open, with loginResult set to Cancelled;
    ''' btnClose_Click then runs for every close reason.
    ''' </summary>
    Private Sub frmLogin_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            _loginResult = TurningAccount.AuthenticationResult.Cancelled
            loginResult = _loginResult
            channelmanager = Nothing
            e.Cancel = True
        End If

        btnClose_Click(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Removes the stored authentication so the next StartLogin finds no cookies, then shows the
    ''' landing page.
    ''' </summary>
    Private Sub lnkSignOut_Click(sender As Object, e As EventArgs) Handles lnkSignOut.Click
        Utilities.ClearAuthentication()
        DisplayLandingPage()
    End Sub

    ''' <summary>
    ''' AutoSignIn tells LoginWorker_DoWork to skip the cookie sign-in.
    ''' </summary>
    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        AutoSignIn = True
        Login()
    End Sub

    Private Sub btnContinue_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnContinue.MouseDown
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            _ContinueIsPressed = True
        End If
    End Sub

    Private Sub btnContinue_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnContinue.MouseUp
        _ContinueIsPressed = False
    End Sub

    ''' <summary>
    ''' Owner-draws a rounded button in three states: disabled (light grey fill, dark grey border),
    ''' hovered when the mouse is inside the client area (brand fill, white text), and normal (white
    ''' fill, brand border). Text is centred, a focus rectangle inset by 2 pixels marks focus, and
    ''' the objects created here are disposed at the end.
    ''' </summary>
    Private Sub PaintButton(sender As Button, e As PaintEventArgs)
        '-----
        ' Define our brushes/pens
        '-----
        Dim newBrush As Brush
        Dim newPen As Pen
        Dim textBrush As Brush = Branding.InfoBrush


        '-----
        ' Modify the brushes used based on the state of the button
        '-----
        If Not sender.Enabled Then
            newBrush = New SolidBrush(Color.FromArgb(&HFFE0E0E0))
            newPen = New Pen(Color.FromArgb(&HFF59595B))
        ElseIf sender.ClientRectangle.Contains(sender.PointToClient(MousePosition)) Then
            newBrush = Branding.InfoBrush
            newPen = New Pen(Branding.InfoColor)
            textBrush = Brushes.White
        Else
            newBrush = New SolidBrush(Color.White)
            newPen = New Pen(Branding.InfoColor)
        End If

        'Corrects offset of button border control, which spans the width and height
        Dim drawRect As Rectangle = sender.DisplayRectangle
        ' A 100x30 button gives a 99x29 rectangle, so the edges drawn at X+Width and Y+Height land
        ' on pixels 99 and 29, inside the control.
        drawRect.Height -= 1
        drawRect.Width -= 1

        '-----
        ' Add the rounded corners and text
        '-----
        FillRoundedRectangle(e.Graphics, drawRect, 8, newBrush)
        ' Same corner diameter, 8, for fill and outline so the two line up.
        DrawRoundedRectangle(e.Graphics, drawRect, 8, newPen)
        Dim stringF As New StringFormat
        stringF.Alignment = StringAlignment.Center
        stringF.LineAlignment = StringAlignment.Center
        e.Graphics.DrawString(sender.Text, sender.Font, textBrush, drawRect, stringF)

        If sender.Focused Then
            Dim focusrect As Rectangle = sender.ClientRectangle
            focusrect.Inflate(-2, -2)

            ControlPaint.DrawFocusRectangle(e.Graphics, focusrect, Color.White, Color.Transparent)

        End If
        stringF.Dispose()
        newPen.Dispose()
        ' The hover brush is the shared brand brush, which stays.
        If newBrush IsNot Branding.InfoBrush Then newBrush.Dispose()
    End Sub

    Private Sub btnContinue_Paint(sender As Object, e As PaintEventArgs) Handles btnContinue.Paint
        PaintButton(sender, e)
    End Sub

    ''' <summary>
    ''' Acts on whichever panel is visible. On the offline panel, "guest" in any case signs in
    ''' locally as a guest; otherwise LoginOffline checks the user store, only LocalSuccess sets
    ''' loginResult, two failures show messages and other results do nothing. On the region panel it
    ''' saves the chosen region key, hides the button and starts the cookie sign-in.
    ''' </summary>
    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        If pnlOfflineLogin.Visible Then
            If UCase(txtEmail.Text) = "GUEST" Then
                loginResult = TurningAccount.AuthenticationResult.LocalSuccess
                UserAccount = New GuestUserAccount
            Else
                Dim result As AuthenticationResult = TurningAccountLib.TurningAccount.LoginOffline(txtEmail.Text, txtPassword.Text)
                Select Case result
                    Case AuthenticationResult.LocalSuccess
                        loginResult = result
                    Case AuthenticationResult.StoreNotFound
                        TTMsgBox.ShowForm(My.Resources.Localization.NoStoreFound, , My.Resources.Localization.SignInFailed)
                    Case AuthenticationResult.LocalAuthenticationFailed
                        TTMsgBox.ShowForm(My.Resources.Localization.LocalAuthenticationFailed, , My.Resources.Localization.SignInFailed)
                End Select
            End If
        ElseIf pnlRegions.Visible Then
            TTConfig.SetConfig(cboRegion.SelectedItem.key)
            btnLogin.Visible = False
            StartLogin()
        End If
    End Sub

    Private Sub btnLogin_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLogin.MouseDown
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            _loginIsPressed = True
        End If
    End Sub

    Private Sub btnLogin_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLogin.MouseUp
        _loginIsPressed = False
    End Sub

    Private Sub btnLogin_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles btnLogin.Paint
        PaintButton(sender, e)

    End Sub
    ''' <summary>
    ''' Fills r with rounded corners of diameter d: four quarter pies at the corners, a full-width
    ''' middle band and two strips between the top and bottom pies. With r at (0,0) sized 100x30 and
    ''' d = 8, the band covers y 4 to 26 and each strip is 92x4 starting at x 4. The caller's
    ''' smoothing mode is restored afterwards.
    ''' </summary>
    Public Sub FillRoundedRectangle(ByVal g As Graphics, ByVal r As Rectangle, ByVal d As Integer, ByVal b As Brush)
        Dim smooth As Drawing2D.SmoothingMode = g.SmoothingMode
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

        g.FillPie(b, r.X, r.Y, d, d, 180, 90)
        g.FillPie(b, r.X + r.Width - d, r.Y, d, d, 270, 90)
        g.FillPie(b, r.X, r.Y + r.Height - d, d, d, 90, 90)
        g.FillPie(b, r.X + r.Width - d, r.Y + r.Height - d, d, d, 0, 90)
        g.FillRectangle(b, r.X + (d \ 2), r.Y, r.Width - d, d \ 2)
        g.FillRectangle(b, r.X, r.Y + (d \ 2), r.Width, r.Height - d)
        g.FillRectangle(b, r.X + (d \ 2), r.Y + r.Height - (d \ 2), r.Width - d, d \ 2)

        g.SmoothingMode = smooth
    End Sub

    ''' <summary>
    ''' Outlines the same shape: an arc of diameter d at each corner and straight edges between the
    ''' arc ends, with the right and bottom edges at X+Width and Y+Height.
    ''' </summary>
    Public Sub DrawRoundedRectangle(ByVal g As Graphics, ByVal r As Rectangle, ByVal d As Integer, ByVal p As Pen)
        g.DrawArc(p, r.X, r.Y, d, d, 180, 90)
        g.DrawLine(p, r.X + (d \ 2), r.Y, r.X + r.Width - (d \ 2), r.Y)
        g.DrawArc(p, r.X + r.Width - d, r.Y, d, d, 270, 90)
        g.DrawLine(p, r.X, r.Y + (d \ 2), r.X, r.Y + r.Height - (d \ 2))
        g.DrawLine(p, r.X + r.Width, r.Y + (d \ 2), r.X + r.Width, r.Y + r.Height - (d \ 2))
        g.DrawLine(p, r.X + (d \ 2), r.Y + r.Height, r.X + r.Width - (d \ 2), r.Y + r.Height)
        g.DrawArc(p, r.X, r.Y + r.Height - d, d, d, 90, 90)
        g.DrawArc(p, r.X + r.Width - d, r.Y + r.Height - d, d, d, 0, 90)
    End Sub

    ''' <summary>
    ''' Enter acts on btnLogin or Continue when they can be used; Ctrl+Alt+L opens the log viewer.
    ''' </summary>
    Private Sub frmLogin_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter AndAlso btnLogin.Visible AndAlso btnLogin.Enabled Then
            btnLogin_Click(btnLogin, Nothing)
        End If

        If e.KeyCode = Keys.Enter AndAlso btnContinue.Visible Then
            btnContinue_Click(btnContinue, Nothing)
        End If

        If e.KeyCode = Keys.L AndAlso e.Control AndAlso e.Alt Then
            frmLogViewer.ShowLogViewer()
        End If

    End Sub
    ''' <summary>
    ''' Reports whether every named cookie exists for the account server with a value longer than
    ''' two characters, waiting at most 2 seconds for the visit. Found names are removed from the
    ''' caller's list, so the list is consumed. Example: A_T = "abcd" and I_T = "ab" leave I_T in
    ''' the list and return False.
    ''' </summary>
    Private Function HasCookies(cookieNames As List(Of String)) As Boolean
        Dim visitor As New webviewCookies

        CefSharp.Cef.GetGlobalCookieManager(Nothing).VisitUrlCookies(TTConfig.AccountServerUrl, True, visitor)

        Dim wait As Date = Now().AddSeconds(2)
        While (Not visitor.IsDone) AndAlso (Now() < wait)
            Application.DoEvents()
        End While

        If (visitor Is Nothing) Then
            Return False
        ElseIf (Not visitor.Exception Is Nothing) Then
            Return False
        End If

        For i = 0 To visitor.Cookies.Count - 1
            If TTConfig.AccountServerUrl.Contains(visitor.Cookies(i).Domain) Then
                If cookieNames.Contains(visitor.Cookies(i).Name) Then
                    If visitor.Cookies(i).Value.Length > 2 Then
                        cookieNames.Remove(visitor.Cookies(i).Name)
                    End If
                End If
            End If
        Next

        If cookieNames.Count = 0 Then
            Return True
        End If

        Return False


    End Function

    ''' <summary>
    ''' Logs every redirect; one ending in successPage is remembered, and CheckPageLoad is queued on
    ''' the UI thread, since this event comes from the request handler.
    ''' </summary>
    Private Sub Redirect_Handler(ByVal location As String)
        TTLog.LogMessage(TTLog.LogEventType.Warning, "Login redirect", location)
        If location.EndsWith(successPage) Then
            _redirectPage = location
            BeginInvoke(_CheckPageLoad)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after each finished load or success redirect. Unless offline was
    ''' chosen, it marks the page loaded (which may reveal the browser), then ends browser sign-in
    ''' on the first match of: a success redirect, a success address, or both A_T and I_T cookies.
    ''' Otherwise a page still on the account server leaves the bottom bar as it is, and any other
    ''' address shows it with its Offline button.
    ''' </summary>
    Private Sub CheckPageLoad()

        If pageLoadFailed Then
            Exit Sub
        End If

        pageLoaded = True
        CheckLoginPage()

        If Not String.IsNullOrEmpty(_redirectPage) AndAlso _redirectPage.EndsWith(successPage) Then
            TTLog.LogMessage(TTLog.LogEventType.Warning, "Success Page Redirect")
            SwitchToMain()
        ElseIf brwLogin?.Address?.EndsWith(successPage) Then
            TTLog.LogMessage(TTLog.LogEventType.Warning, "Success Page")
            SwitchToMain()
        ElseIf HasCookies(New List(Of String)({"A_T", "I_T"})) Then
            TTLog.LogMessage(TTLog.LogEventType.Warning, "Cookies")
            SwitchToMain()
        ElseIf brwLogin?.Address?.Contains(TTConfig.AccountServerUrl) Then
            pnlBrowserBottom.Visible = pnlBrowserBottom.Visible
        Else
            pnlBrowserBottom.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Modal proxy dialog that returns True only for OK; callers then read the entered values
    ''' through frmProxyLogin.ProxyUser and ProxyPassword.
    ''' </summary>
    Private Function DisplayProxyLogin() As Boolean

        Dim frmProxy As New frmProxyLogin
        If frmProxy.ShowDialog() = DialogResult.OK Then
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property

    ''' <summary>
    ''' Raised from the browser keyboard handler; Invoke runs the bar display on the UI thread.
    ''' </summary>
    Private Sub OfflineShortCutPressed_Handler()
        Invoke(_ShowOfflineButton, {True})
    End Sub

    ''' <summary>
    ''' When a licensed receiver appears while the form is open, this stops the page timeout and
    ''' signs in locally with a receiver account, as on first activation, downgrading it with a
    ''' notice when GiveReceiverWarning says so.
    ''' </summary>
    Private Sub channelmanager_DevicesChanged() Handles channelmanager.DevicesChanged
        If channelmanager.HasReceiverLicense Then
            Dim ReceiverAccount As New ReceiverUserAccount(ResponseDevices.m_oResponseSource.ChannelManager.LicensedReceiver, ResponseDevices.m_oResponseSource.ChannelManager.ReceiverLicense)
            tmrLoginTimeout.Enabled = False
            If Common.g_oSettings.GiveReceiverWarning(ReceiverAccount.LicenseExpiration.Date) Then
                'downgrade receiver
                ResponseDevices.m_oResponseSource.ChannelManager.DowngradeLicense(ResponseDevices.m_oResponseSource.ChannelManager.LicensedReceiver)
                'display offline license expired message
                TTMsgBox.ShowForm(Common.DisplayString(My.Resources.Localization.OfflineLicenseExpired, Repository.TurningPhoneNumber))
            End If

            UserAccount = ReceiverAccount

            loginResult = AuthenticationResult.LocalSuccess
            StartRestoreSmallSize()
        End If
    End Sub

    ''' <summary>
    ''' Starts usbTimer on a device-change message and on message &amp;H218 with wParam 7 or 8, then
    ''' passes every message on to the base; the actual check happens later in usbTimer_Tick.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Listen for operating system messages.
        Select Case m.Msg
            Case &H218
                Select Case m.WParam
                    Case New IntPtr(7), New IntPtr(8)
                        usbTimer.Start()
                End Select
            ' The WM_DEVICECHANGE message is sent when a receiver disconnects.
            Case &H219
                usbTimer.Start()
        End Select

        MyBase.WndProc(m)

    End Sub

    ''' <summary>
    ''' Stops itself so one check runs per burst of messages. The Static diskRemoved latch means
    ''' that once the executable's file is gone (or checking it throws), the message shows and the
    ''' application exits, and later ticks do nothing; otherwise the device list is read again.
    ''' </summary>
    Private Sub usbTimer_Tick(sender As Object, e As EventArgs) Handles usbTimer.Tick
        usbTimer.Stop()

        Static diskRemoved As Boolean = False
        If diskRemoved Then Exit Sub

        Try
            diskRemoved = IO.File.Exists(Application.ExecutablePath) = False
        Catch ex As Exception
            diskRemoved = True
        End Try

        If diskRemoved Then ' The disk this program was run from has been unplugged
            TTMsgBox.ShowForm(My.Resources.Localization.DiskRemovalMessage)
            My.Application.Terminating = True
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            Application.Exit()
        Else
            ResponseDevices.ReadDevices()
        End If
    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ResponseDevices.m_oResponseSource.ChangeSyncSource(Me)
    End Sub
    Private Sub btnSignIn_Click(sender As Object, e As EventArgs) Handles btnSignIn.Click
        DisplayLoginPage()
    End Sub

    ''' <summary>
    ''' Guest mode signs in locally with a guest account and no server contact.
    ''' </summary>
    Private Sub btnGuestMode_Click(sender As Object, e As EventArgs) Handles btnGuestMode.Click
        loginResult = TurningAccount.AuthenticationResult.LocalSuccess
        UserAccount = New GuestUserAccount
    End Sub

    ''' <summary>
    ''' Painting the flat border in the form's back colour hides it; a focus rectangle inset by 2
    ''' pixels marks keyboard focus.
    ''' </summary>
    Private Sub btnGuestMode_Paint(sender As Button, e As PaintEventArgs) Handles btnGuestMode.Paint
        sender.FlatAppearance.BorderColor = BackColor
        If sender.Focused Then
            Dim focusrect As Rectangle = sender.ClientRectangle
            focusrect.Inflate(-2, -2)
            ControlPaint.DrawFocusRectangle(e.Graphics, focusrect)
        End If
    End Sub

    Private Sub btnSignIn_Paint(sender As Object, e As PaintEventArgs) Handles btnSignIn.Paint
        PaintButton(sender, e)
    End Sub

    ''' <summary>
    ''' Forgets the saved organization and reloads the device page with no query; lastUserId stays
    ''' saved for the next DisplayLoginPage.
    ''' </summary>
    Private Sub btnReturn_Click(sender As Object, e As EventArgs) Handles btnReturn.Click
        Common.g_oSettings.loginOrganization = Nothing
        Common.g_oSettings.SaveSystemSettings()
        brwLogin.Load(TTConfig.AccountServerUrl & "/authenticate/device")
    End Sub

    Private Sub brwLogin_LoadError(sender As Object, e As LoadErrorEventArgs) Handles brwLogin.LoadError
        TTLog.LogMessage(TTLog.LogEventType.Error, e.ErrorText & " accessing " & e.FailedUrl)
    End Sub

    ''' <summary>
    ''' When loading stops, CheckPageLoad is queued with BeginInvoke so the browser's thread is not
    ''' blocked waiting on the UI.
    ''' </summary>
    Private Sub brwLogin_LoadingStateChanged(sender As Object, e As LoadingStateChangedEventArgs) Handles brwLogin.LoadingStateChanged
        If Not e.IsLoading Then
            TTLog.LogMessage(TTLog.LogEventType.Information, "Page Load Finished")
            BeginInvoke(_CheckPageLoad)
        End If
    End Sub

    Private Sub brwLogin_FrameLoadStart(sender As Object, e As FrameLoadStartEventArgs) Handles brwLogin.FrameLoadStart
        If e.Frame.IsMain Then
            TTLog.LogMessage(TTLog.LogEventType.Information, "Loading '" & e.Url & "'")
        Else
            TTLog.LogMessage(TTLog.LogEventType.Information, "Loading subframe '" & e.Url & "'")
        End If
    End Sub

    ''' <summary>
    ''' A main-frame status below 200 or above 400 reveals the offline bar: 404 or 0 shows it, while
    ''' 400 itself counts as loaded.
    ''' </summary>
    Private Sub brwLogin_FrameLoadEnd(sender As Object, e As FrameLoadEndEventArgs) Handles brwLogin.FrameLoadEnd

        If e.Frame.IsMain Then
            If e.HttpStatusCode < 200 OrElse e.HttpStatusCode > 400 Then
                TTLog.LogMessage(TTLog.LogEventType.Error, "Load failed '" & e.Url & "'")
                Invoke(_ShowOfflineButton, {True})
            Else
                TTLog.LogMessage(TTLog.LogEventType.Information, "Loaded '" & e.Url & "'")
            End If
        Else
            TTLog.LogMessage(TTLog.LogEventType.Information, "Loading subframe '" & e.Url & "'")
        End If
    End Sub

    Private Sub btnGuestMode_Paint(sender As Object, e As PaintEventArgs) Handles btnGuestMode.Paint

    End Sub

    ''' <summary>
    ''' pageLoadFailed is set first so that CheckPageLoad ignores loads that finish later.
    ''' </summary>
    Private Sub btnOffline_Click(sender As Object, e As EventArgs) Handles btnOffline.Click
        pageLoadFailed = True
        SwitchToOffline(True)
    End Sub

    ''' <summary>
    ''' The argument is not used; only the bottom bar is shown.
    ''' </summary>
    Private Sub ShowOfflineButton(leftover As Boolean)
        pnlBrowserBottom.Visible = True
    End Sub
End Class
