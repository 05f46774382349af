' Stand-in for the vendor's account web site (sign-in page, token check), which can't be had here: an
' HttpListener on a loopback port that signs in the users of the users file it is given and serves
' the files of the folder it is given.
Imports System.Net
Imports System.Threading
Imports Newtonsoft.Json.Linq

Namespace TurningAccountLib

    Public Class AccountPage
        Implements IDisposable

        ''' <summary>If not 0, the status of every answer, but 407 passes requests with Proxy-Authorization.</summary>
        Public Property Status As Integer
        Public Property DelaySeconds As Integer
        ''' <summary>Email of the user whom /authenticate/device signs in without asking.</summary>
        Public Property AutoUser As String
        Public ReadOnly Property Url As String
        Private ReadOnly _usersFile, _filesFolder As String
        Private ReadOnly _listener As New HttpListener
        Private ReadOnly _sessions As New Concurrent.ConcurrentDictionary(Of String, JObject)

        Public Sub New(port As Integer, usersFile As String, Optional filesFolder As String = Nothing)
            _usersFile = usersFile
            _filesFolder = filesFolder
            Url = "http://127.0.0.1:" & port
            ' Any host name, so that it also answers as the proxy in front of a named address.
            _listener.Prefixes.Add("http://*:" & port & "/")
            _listener.Start()
            Call New Thread(AddressOf Listen) With {.IsBackground = True}.Start()
        End Sub

        Private Sub Listen()
            Try
                While True
                    Dim context = _listener.GetContext()
                    ThreadPool.QueueUserWorkItem(Sub() Answer(context.Request, context.Response))
                End While
            Catch ex As Exception ' closed by Dispose
            End Try
        End Sub

        Private Sub Answer(req As HttpListenerRequest, resp As HttpListenerResponse)
            Dim code = 200, body = "", path = req.Url.AbsolutePath, file = IO.Path.Combine(If(_filesFolder, ""), path.TrimStart("/"c))
            Try
                Thread.Sleep(DelaySeconds * 1000)
                If Status = 407 AndAlso req.Headers("Proxy-Authorization") Is Nothing Then
                    code = 407
                    resp.AddHeader("Proxy-Authenticate", "Basic realm=""AccountPage""")
                ElseIf Status <> 0 AndAlso Status <> 407 Then
                    code = Status
                ElseIf path = "/authenticate/device" Then
                    Dim fields = req.Url.Query.TrimStart("?"c).Split("&"c).Where(Function(p) p.Contains("=")).ToDictionary(Function(p) p.Remove(p.IndexOf("="c)), Function(p) Uri.UnescapeDataString(p.Substring(p.IndexOf("="c) + 1).Replace("+", " ")))
                    Dim field = Function(name As String) If(fields.ContainsKey(name), fields(name), "")
                    Dim users = JArray.Parse(IO.File.ReadAllText(_usersFile))
                    Dim user = If(String.IsNullOrEmpty(AutoUser), TurningAccount.FindUser(users, field("email"), field("password")),
                        users.OfType(Of JObject).FirstOrDefault(Function(u) String.Equals(CStr(u("email")), AutoUser, StringComparison.OrdinalIgnoreCase)))
                    If user IsNot Nothing Then
                        Dim aT = Guid.NewGuid.ToString("N"), iT = Guid.NewGuid.ToString("N")
                        _sessions(aT & "|" & iT) = user
                        resp.Headers.Add("Set-Cookie", "A_T=" & aT & "; Path=/")
                        resp.Headers.Add("Set-Cookie", "I_T=" & iT & "; Path=/")
                        resp.RedirectLocation = Url & "/authenticate/success"
                        code = 302
                    Else
                        body = "<h1>Sign in</h1><form><input name=""email"" value=""" &
                            WebUtility.HtmlEncode(field("userId")) & """><input type=""password"" name=""password""><input type=""submit"" value=""Sign in""></form>"
                    End If
                ElseIf path = "/authenticate/success" Then
                    body = "<h1>Signed in</h1>"
                ElseIf path = "/authenticate/token" Then
                    Dim user As JObject = Nothing
                    If _sessions.TryGetValue(req.Cookies("A_T")?.Value & "|" & req.Cookies("I_T")?.Value, user) Then
                        body = New JObject(New JProperty("firstName", user("firstName")), New JProperty("lastName", user("lastName")), New JProperty("email", user("email"))).ToString()
                    Else
                        code = 401
                    End If
                ElseIf _filesFolder IsNot Nothing AndAlso IO.File.Exists(file) Then
                    body = IO.File.ReadAllText(file)
                Else
                    code = 404
                End If
            Catch ex As Exception
                code = 500
                body = WebUtility.HtmlEncode(ex.Message)
            End Try
            Try
                resp.StatusCode = code
                Dim bytes = Text.Encoding.UTF8.GetBytes(If(body = "", "<h1>" & code & "</h1>", body))
                resp.OutputStream.Write(bytes, 0, bytes.Length)
                resp.Close()
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
        End Sub
    End Class
End Namespace
