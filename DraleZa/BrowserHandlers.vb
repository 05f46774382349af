Imports CefSharp

''' <summary>
''' Empties the sign-in page's context menu, so none is shown.
''' </summary>
Public Class myMenuHandler
    Implements IContextMenuHandler

    Public Sub OnBeforeContextMenu(browserControl As IWebBrowser, model As IMenuModel) Implements IContextMenuHandler.OnBeforeContextMenu
        model.Clear()
    End Sub
End Class

''' <summary>
''' A link of the sign-in page that asks for a new window opens in the user's web browser instead.
''' </summary>
Public Class myLifeSpanHandler
    Implements ILifeSpanHandler

    Public Function OnBeforePopup(browserControl As IWebBrowser, targetUrl As String) As Boolean Implements ILifeSpanHandler.OnBeforePopup
        TTUI.Common.ShowUrl(targetUrl)
        Return True
    End Function
End Class

''' <summary>
''' Reports the sign-in page's redirects, and asks for proxy credentials when a proxy answers 407.
''' </summary>
Public Class myRequestHandler
    Implements IRequestHandler

    Public Event ProxyAuthentication(realm As String, ByRef result As Boolean)
    Public Event Redirect(location As String)

    Public Sub New(lang As String)
    End Sub

    Public Sub OnResourceRedirect(browserControl As IWebBrowser, oldUrl As String, newUrl As String) Implements IRequestHandler.OnResourceRedirect
        RaiseEvent Redirect(newUrl)
    End Sub

    Public Function GetAuthCredentials(browserControl As IWebBrowser, isProxy As Boolean, host As String, realm As String, callback As IAuthCallback) As Boolean Implements IRequestHandler.GetAuthCredentials
        Dim result As Boolean = False
        If isProxy Then
            RaiseEvent ProxyAuthentication(realm, result)
        End If
        If result Then
            callback.Continue(frmProxyLogin.ProxyUser, frmProxyLogin.ProxyPassword)
        End If
        Return result
    End Function
End Class

''' <summary>
''' Ctrl+Alt+O in the sign-in page raises OfflineShortCutPressed.
''' </summary>
Public Class myKeyboardHandler
    Implements IKeyboardHandler

    Public Event OfflineShortCutPressed()

    Public Function OnPreKeyEvent(browserControl As IWebBrowser, windowsKeyCode As Integer, modifiers As CefEventFlags) As Boolean Implements IKeyboardHandler.OnPreKeyEvent
        If windowsKeyCode = Keys.O AndAlso modifiers = (CefEventFlags.ControlDown Or CefEventFlags.AltDown) Then
            RaiseEvent OfflineShortCutPressed()
            Return True
        End If
        Return False
    End Function
End Class

''' <summary>
''' Collects the cookies that the cookie manager visits; IsDone once it has visited all.
''' </summary>
Public Class webviewCookies
    Implements ICookieVisitor

    Public ReadOnly Property Cookies As New List(Of Net.Cookie)
    Public Property IsDone As Boolean
    Public Property Exception As Exception

    Public Function Visit(cookie As Net.Cookie, count As Integer, total As Integer) As Boolean Implements ICookieVisitor.Visit
        Cookies.Add(cookie)
        Return True
    End Function

    Public Sub Done() Implements ICookieVisitor.Done
        IsDone = True
    End Sub
End Class
