' Stand-in for the vendor's sign-in service library (TurningAccountLib), which can't be had here.
' LoginOffline checks the user store file; LoginWithCookie asks the account server (the AccountPage
' stand-in) whether it issued the A_T and I_T tokens.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

Namespace TurningAccountLib

    Public Class TurningAccount
        ' None: no sign-in has ended yet.
        Public Enum AuthenticationResult
            None
            Success
            LocalSuccess
            Cancelled
            InvalidCredentials
            UnexpectedError
            StoreNotFound
            LocalAuthenticationFailed
        End Enum

        Private Shared _accountServer, _storePath As String
        Friend Shared AppId As String
        Public Shared ReadOnly Property FirstName As String
        Public Shared ReadOnly Property LastName As String
        ''' <summary>The signed-in user's email, which names the user.</summary>
        Public Shared ReadOnly Property Email As String

        Public Shared Sub Initialize(gateway As String, accountServer As String, appId As String, storePath As String)
            _accountServer = accountServer
            TurningAccount.AppId = appId
            _storePath = storePath
        End Sub

        Public Shared Function LoginOffline(email As String, password As String) As AuthenticationResult
            If Not File.Exists(_storePath) Then Return AuthenticationResult.StoreNotFound
            Dim user = FindUser(JArray.Parse(File.ReadAllText(_storePath)), email, password)
            If user Is Nothing Then Return AuthenticationResult.LocalAuthenticationFailed
            SetUser(user)
            Return AuthenticationResult.LocalSuccess
        End Function

        ''' <summary>Success, and the cookies saved, when the account server issued them; 401: InvalidCredentials.</summary>
        Public Shared Function LoginWithCookie(cookies As List(Of Cookie)) As AuthenticationResult
            Dim url As New Uri(_accountServer & "/authenticate/token")
            Dim req = WebRequest.Create(url)
            req.Headers("Cookie") = String.Join("; ", cookies.Select(Function(c) c.Name & "=" & c.Value))
            Dim proxy = TryCast(WebRequest.DefaultWebProxy?.Credentials, NetworkCredential)
            If proxy?.UserName <> "" Then req.Headers("Proxy-Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(proxy.UserName & ":" & proxy.Password))
            Try
                Using resp = req.GetResponse(), r As New StreamReader(resp.GetResponseStream())
                    SetUser(JObject.Parse(r.ReadToEnd()))
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                Dim status = DirectCast(ex.Response, HttpWebResponse).StatusCode
                If status = HttpStatusCode.Unauthorized Then Return AuthenticationResult.InvalidCredentials
                Throw New TurningAccountException(status, url, ex)
            End Try
            Turning.TTResponseWare.Utilities.SaveAuthentication(cookies)
            Return AuthenticationResult.Success
        End Function

        Private Shared Sub SetUser(user As JObject)
            _FirstName = CStr(user("firstName"))
            _LastName = CStr(user("lastName"))
            _Email = CStr(user("email"))
        End Sub

        ''' <summary>The user of users (the users file) with this email and SHA-256 password hash.</summary>
        Friend Shared Function FindUser(users As JArray, email As String, password As String) As JObject
            Dim hash = BitConverter.ToString(SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(password & ""))).Replace("-", "")
            Return users.OfType(Of JObject).FirstOrDefault(Function(u) String.Equals(CStr(u("email")), email, StringComparison.OrdinalIgnoreCase) AndAlso
                                                               String.Equals(CStr(u("passwordHash")), hash, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class TurningAccountException
        Inherits Exception

        Public ReadOnly Property StatusCode As HttpStatusCode
        Public ReadOnly Property Url As Uri

        Public Sub New(statusCode As HttpStatusCode, url As Uri, inner As Exception)
            MyBase.New(statusCode.ToString() & ": " & url.ToString(), inner)
            Me.StatusCode = statusCode
            Me.Url = url
        End Sub
    End Class
End Namespace
