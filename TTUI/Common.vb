Public Module Common
    Public Enum DefaultImageColor
        [Default]
    End Enum

    ''' <summary>
    ''' Opens the address in the system's browser; on Unix through the desktop's opener.
    ''' </summary>
    Public Sub ShowUrl(ByVal url As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", url)
        Else
            Process.Start(url)
        End If
    End Sub
End Module
