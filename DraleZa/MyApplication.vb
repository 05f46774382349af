Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Set when the program ends itself (the disk it ran from was removed); the start then
        ''' stops waiting for sign-in.
        ''' </summary>
        Public Property Terminating As Boolean
    End Class
End Namespace
