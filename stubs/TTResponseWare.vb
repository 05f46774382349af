' Stand-in for the vendor's web response client library (Turning.TTResponseWare), which can't be had
' here: the credentials of its server requests, and the saved sign-in cookies.
Imports System.IO
Imports System.Net

Namespace Turning.TTResponseWare

    Public Class ResponseWareServer
        Private Shared _credentials As ICredentials

        Public Shared Sub SetCredentials(credentials As ICredentials)
            _credentials = credentials
        End Sub
    End Class

    ''' <summary>Saved sign-in cookies (name=value lines) in ApplicationData/TTResponseWare: APPID.cookies for
    ''' this program, generic.cookies for all.</summary>
    Public Class Utilities
        Private Shared Function CookieFile(name As String) As String
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TTResponseWare", name & ".cookies")
        End Function

        Private Shared Function Read(name As String) As List(Of Cookie)
            If Not File.Exists(CookieFile(name)) Then Return Nothing
            Return File.ReadAllLines(CookieFile(name)).Where(Function(l) l.Contains("=")).Select(Function(l) New Cookie(l.Remove(l.IndexOf("="c)), l.Substring(l.IndexOf("="c) + 1))).ToList()
        End Function

        Public Shared Function RetreiveAuthentication() As List(Of Cookie)
            Return Read(TurningAccountLib.TurningAccount.AppId)
        End Function

        Public Shared Function RetreiveGenericAuthentication() As List(Of Cookie)
            Return Read("generic")
        End Function

        Public Shared Sub ClearAuthentication()
            For Each name In {TurningAccountLib.TurningAccount.AppId, "generic"}
                If File.Exists(CookieFile(name)) Then File.Delete(CookieFile(name))
            Next
        End Sub

        Friend Shared Sub SaveAuthentication(cookies As List(Of Cookie))
            Directory.CreateDirectory(Path.GetDirectoryName(CookieFile("generic")))
            For Each name In {TurningAccountLib.TurningAccount.AppId, "generic"}
                File.WriteAllLines(CookieFile(name), cookies.Select(Function(c) c.Name & "=" & c.Value))
            Next
        End Sub
    End Class
End Namespace
