Public Module Common
    Public Enum DefaultImageColor
        [Default]
    End Enum

    ''' <summary>
    ''' Opens the address in the system's browser.
    ''' </summary>
    Public Sub ShowUrl(ByVal url As String)
        Process.Start(url)
    End Sub
End Module
