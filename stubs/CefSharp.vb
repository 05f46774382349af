' Stand-in for the embedded Chromium browser library (CefSharp, CefSharp.WinForms), which can't be
' had here: ChromiumWebBrowser requests its address for real with System.Net (http or file URLs) and
' shows the page as plain text with its links and first form (sent by GET); it runs no script.
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace CefSharp

    Public Enum LogSeverity
        Verbose
        Info
        [Error]
    End Enum

    <Flags>
    Public Enum CefEventFlags
        ''' <summary>
        ''' In CefSharp ShiftDown is 2, ControlDown 4 and AltDown 8; here ControlDown and AltDown
        ''' take the values of Keys.Control and Keys.Alt shifted right by 16, which is how
        ''' PageKeyDown builds the modifiers.
        ''' </summary>
        ControlDown = 2
        AltDown = 4
    End Enum

    Public Class Cef
        Private Shared _settings As WinForms.CefSettings
        Private Shared ReadOnly _cookies As New CookieManager

        ''' <summary>Once per process, as the engine allows; a second call throws.</summary>
        Public Shared Function Initialize(settings As WinForms.CefSettings) As Boolean
            If IsInitialized Then Throw New Exception("CEF can only be initialized once per process.")
            _settings = settings
            Return True
        End Function

        Public Shared ReadOnly Property IsInitialized As Boolean
            Get
                Return _settings IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The callback is ignored here; in CefSharp it is notified once the cookie store has been
        ''' initialized.
        ''' </summary>
        Public Shared Function GetGlobalCookieManager(callback As Object) As CookieManager
            Return _cookies
        End Function
    End Class

    Public Class CookieManager
        Friend Property Container As New CookieContainer

        ''' <summary>Visits the cookies that a request to url would send, then calls visitor.Done.</summary>
        Public Sub VisitUrlCookies(url As String, includeHttpOnly As Boolean, visitor As ICookieVisitor)
            Dim list = Container.GetCookies(New Uri(url)).Cast(Of Cookie).Where(Function(c) includeHttpOnly OrElse Not c.HttpOnly).ToList()
            For i = 0 To list.Count - 1
                If Not visitor.Visit(list(i), i, list.Count) Then Exit For
            Next
            visitor.Done()
        End Sub

        Public Sub DeleteCookies()
            Container = New CookieContainer
        End Sub
    End Class

    ' Visit(cookie, count, total) for each cookie (count from 0; False stops), then Done(); on the caller's thread.
    Public Interface ICookieVisitor
        Function Visit(cookie As Cookie, count As Integer, total As Integer) As Boolean
        Sub Done()
    End Interface

    ' The browser as its handlers get it.
    Public Interface IWebBrowser
    End Interface

    ' GetBrowser() of the control: StopLoad() drops the page being requested, with no further events.
    Public Interface IBrowser
        Sub StopLoad()
    End Interface

    ' On the request thread. OnResourceRedirect(browserControl, oldUrl, newUrl): each redirect, its cookies
    ' kept and Address already newUrl. GetAuthCredentials(browserControl, isProxy, host, realm, callback):
    ' on a 407 (isProxy True); True with callback.Continue(user, password) repeats the request with them.
    Public Interface IRequestHandler
        Sub OnResourceRedirect(browserControl As IWebBrowser, oldUrl As String, newUrl As String)
        Function GetAuthCredentials(browserControl As IWebBrowser, isProxy As Boolean, host As String, realm As String, callback As IAuthCallback) As Boolean
    End Interface

    Public Interface IAuthCallback
        Sub [Continue](username As String, password As String)
    End Interface

    ' OnPreKeyEvent(browserControl, windowsKeyCode, modifiers): each key pressed in the page, on the UI
    ' thread; windowsKeyCode is a Keys value without modifiers. True: handled, the page does not get it.
    Public Interface IKeyboardHandler
        Function OnPreKeyEvent(browserControl As IWebBrowser, windowsKeyCode As Integer, modifiers As CefEventFlags) As Boolean
    End Interface

    ' OnBeforeContextMenu(browserControl, model): before the page's menu (Reload) opens; an empty one doesn't.
    Public Interface IContextMenuHandler
        Sub OnBeforeContextMenu(browserControl As IWebBrowser, model As IMenuModel)
    End Interface

    Public Interface IMenuModel
        Function Clear() As Boolean
    End Interface

    ' OnBeforePopup(browserControl, targetUrl): a target="_blank" link was clicked. True cancels it;
    ' otherwise the page opens in this browser.
    Public Interface ILifeSpanHandler
        Function OnBeforePopup(browserControl As IWebBrowser, targetUrl As String) As Boolean
    End Interface

    Public Class Frame
        ''' <summary>
        ''' Always True here, as this browser loads a single frame; in CefSharp the load events also
        ''' come for subframes, whose IsMain is False.
        ''' </summary>
        Public ReadOnly Property IsMain As Boolean = True
    End Class

    Public Class FrameLoadStartEventArgs
        Inherits EventArgs
        Public ReadOnly Property Frame As New Frame
        Public Property Url As String
    End Class

    Public Class FrameLoadEndEventArgs
        Inherits FrameLoadStartEventArgs
        Public Property HttpStatusCode As Integer
    End Class

    Public Class LoadingStateChangedEventArgs
        Inherits EventArgs
        Public Property IsLoading As Boolean
    End Class

    Public Class LoadErrorEventArgs
        Inherits EventArgs
        Public Property FailedUrl As String
        Public Property ErrorText As String
    End Class
End Namespace

Namespace CefSharp.WinForms

    Public Class CefSettings
        Public Property LogSeverity As LogSeverity = LogSeverity.Info
        Public Property LogFile As String
        Public Property CachePath As String
        Public ReadOnly Property CefCommandLineArgs As New Dictionary(Of String, String)

        Public Sub DisableGpuAcceleration()
            CefCommandLineArgs("disable-gpu") = "1"
        End Sub
    End Class

    ' Events come on the request thread: for each load LoadingStateChanged(True), FrameLoadStart, then
    ' FrameLoadEnd (any HTTP status; 200 for a file; after LoadError (no answer) status 0), LoadingStateChanged(False).
    Public Class ChromiumWebBrowser
        Inherits Control
        Implements IWebBrowser, IBrowser, IMenuModel

        Public Event FrameLoadStart As EventHandler(Of FrameLoadStartEventArgs)
        Public Event FrameLoadEnd As EventHandler(Of FrameLoadEndEventArgs)
        Public Event LoadingStateChanged As EventHandler(Of LoadingStateChangedEventArgs)
        Public Event LoadError As EventHandler(Of LoadErrorEventArgs)

        Public Property RequestHandler As IRequestHandler
        Public Property KeyboardHandler As IKeyboardHandler
        Public Property MenuHandler As IContextMenuHandler
        Public Property LifeSpanHandler As ILifeSpanHandler
        Public ReadOnly Property Address As String

        Private _generation As Integer
        Private _request As WebRequest
        Private ReadOnly _ui As SynchronizationContext = SynchronizationContext.Current
        Private ReadOnly _text As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .ContextMenu = Nothing, .ContextMenuStrip = New ContextMenuStrip}
        Private ReadOnly _controls As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}

        ''' <summary>The first load starts when the code that creates the browser has run to its end.</summary>
        Public Sub New(address As String, Optional requestContext As Object = Nothing)
            _Address = address
            AddHandler _text.ContextMenuStrip.Opening, AddressOf MenuOpening
            AddHandler _text.KeyDown, AddressOf PageKeyDown
            Controls.Add(_text)
            Controls.Add(_controls)
            _ui.Post(Sub() If _generation = 0 Then Load(address), Nothing)
        End Sub

        Public Function GetBrowser() As IBrowser
            Return Me
        End Function

        Public Sub Load(url As String)
            Dim gen = Interlocked.Increment(_generation)
            _Address = url
            Call New Thread(Sub() Run(gen, url)) With {.IsBackground = True}.Start()
        End Sub

        Public Sub StopLoad() Implements IBrowser.StopLoad
            Interlocked.Increment(_generation)
            _request?.Abort()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            _text.Focus()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            StopLoad()
            MyBase.Dispose(disposing)
        End Sub

        Private Sub Run(gen As Integer, url As String)
            RaiseEvent LoadingStateChanged(Me, New LoadingStateChangedEventArgs With {.IsLoading = True})
            RaiseEvent FrameLoadStart(Me, New FrameLoadStartEventArgs With {.Url = url})
            Dim auth As String = Nothing
            For redirects = 0 To 20
                Dim status = 200, body, location, challenge As String
                Try
                    Dim req = WebRequest.Create(url)
                    _request = req
                    If TypeOf req Is HttpWebRequest Then
                        Dim http = DirectCast(req, HttpWebRequest)
                        http.AllowAutoRedirect = False
                        http.CookieContainer = Cef.GetGlobalCookieManager(Nothing).Container
                        If auth IsNot Nothing Then http.Headers("Proxy-Authorization") = auth
                    End If
                    Dim resp As WebResponse
                    Try
                        resp = req.GetResponse()
                    Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                        resp = ex.Response
                    End Try
                    Using resp
                        body = New StreamReader(resp.GetResponseStream()).ReadToEnd()
                        If TypeOf resp Is HttpWebResponse Then
                            status = DirectCast(resp, HttpWebResponse).StatusCode
                            location = resp.Headers("Location")
                            challenge = resp.Headers("Proxy-Authenticate")
                        End If
                    End Using
                Catch ex As Exception
                    If gen <> _generation Then Exit Sub
                    RaiseEvent LoadError(Me, New LoadErrorEventArgs With {.FailedUrl = url, .ErrorText = ex.Message})
                    RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs With {.Url = url, .HttpStatusCode = 0})
                    Exit For
                End Try
                If gen <> _generation Then Exit Sub
                If status \ 100 = 3 AndAlso location IsNot Nothing AndAlso redirects < 20 Then
                    Dim oldUrl = url
                    url = New Uri(New Uri(oldUrl), location).ToString()
                    _Address = url
                    RequestHandler?.OnResourceRedirect(Me, oldUrl, url)
                    Continue For
                End If
                Dim cb As New AuthCallback
                If status = 407 AndAlso auth Is Nothing AndAlso RequestHandler IsNot Nothing AndAlso
                    RequestHandler.GetAuthCredentials(Me, True, New Uri(url).Host, Regex.Match(challenge & "", "realm=""?([^""]*)").Groups(1).Value, cb) AndAlso cb.Value IsNot Nothing Then
                    auth = cb.Value
                    Continue For
                End If
                _ui.Post(Sub() ShowPage(gen, url, body), Nothing)
                RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs With {.Url = url, .HttpStatusCode = status})
                Exit For
            Next
            RaiseEvent LoadingStateChanged(Me, New LoadingStateChangedEventArgs With {.IsLoading = False})
        End Sub

        ''' <summary>Shows the page's text, its links, and the fields of its first form with a submit button.</summary>
        Private Sub ShowPage(gen As Integer, url As String, html As String)
            If gen <> _generation Then Exit Sub
            _text.Text = WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(html, "(?i)<(script|style)[\s\S]*?</\1>|<[^>]*>", " "), "[ \t]*\n\s*", vbCrLf).Trim())
            _controls.Controls.Clear()
            For Each a As Match In Regex.Matches(html, "(?i)<a\b([^>]*)>([\s\S]*?)</a>")
                Dim target = New Uri(New Uri(url), Attr(a, "href")).ToString(), popup = Attr(a, "target") = "_blank"
                Dim link As New LinkLabel With {.AutoSize = True, .Text = WebUtility.HtmlDecode(Regex.Replace(a.Groups(2).Value, "<[^>]*>", "")).Trim()}
                AddHandler link.LinkClicked, Sub() If Not (popup AndAlso LifeSpanHandler IsNot Nothing AndAlso LifeSpanHandler.OnBeforePopup(Me, target)) Then Load(target)
                _controls.Controls.Add(link)
            Next
            Dim f = Regex.Match(html, "(?i)<form\b([^>]*)>([\s\S]*?)</form>")
            If Not f.Success Then Exit Sub
            Dim fields As New List(Of TextBox), submit As New Button With {.Text = "Submit", .AutoSize = True}
            For Each i As Match In Regex.Matches(f.Groups(2).Value, "(?i)<input\b([^>]*)>")
                Dim type = Attr(i, "type").ToLower(), name = Attr(i, "name"), value = Attr(i, "value")
                If type = "submit" AndAlso value <> "" Then submit.Text = value
                If type = "submit" OrElse name = "" Then Continue For
                Dim box As New TextBox With {.Name = name, .Width = 200, .Text = value, .UseSystemPasswordChar = type = "password", .Visible = type <> "hidden"}
                AddHandler box.KeyDown, AddressOf PageKeyDown
                If box.Visible Then _controls.Controls.Add(New Label With {.Text = name, .AutoSize = True})
                _controls.Controls.Add(box)
                fields.Add(box)
            Next
            Dim action = New Uri(New Uri(url), Attr(f, "action")).ToString()
            AddHandler submit.Click, Sub()
                                         Dim data = String.Join("&", fields.Select(Function(b) Uri.EscapeDataString(b.Name) & "=" & Uri.EscapeDataString(b.Text)))
                                         Load(action.Split("?"c)(0) & "?" & data)
                                     End Sub
            _controls.Controls.Add(submit)
        End Sub

        Private Shared Function Attr(tag As Match, name As String) As String
            Dim m = Regex.Match(tag.Groups(1).Value, "(?i)\b" & name & "\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))")
            Return WebUtility.HtmlDecode(m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value)
        End Function

        Private Sub PageKeyDown(sender As Object, e As KeyEventArgs)
            If KeyboardHandler IsNot Nothing AndAlso KeyboardHandler.OnPreKeyEvent(Me, e.KeyCode, CType(e.Modifiers >> 16, CefEventFlags)) Then e.SuppressKeyPress = True
        End Sub

        Private Sub MenuOpening(sender As Object, e As ComponentModel.CancelEventArgs)
            MenuClear()
            _text.ContextMenuStrip.Items.Add("Reload", Nothing, Sub() Load(Address))
            MenuHandler?.OnBeforeContextMenu(Me, Me)
            e.Cancel = _text.ContextMenuStrip.Items.Count = 0
        End Sub

        Private Function MenuClear() As Boolean Implements IMenuModel.Clear
            _text.ContextMenuStrip.Items.Clear()
            Return True
        End Function

        Private Class AuthCallback
            Implements IAuthCallback
            Public Value As String
            Public Sub [Continue](username As String, password As String) Implements IAuthCallback.Continue
                Value = "Basic " & Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(username & ":" & password))
            End Sub
        End Class
    End Class
End Namespace
