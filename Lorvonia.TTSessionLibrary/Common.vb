''' <summary>
''' Shared helpers: DisplayString formats with String.Format, and DeleteIfExists deletes a file only
''' when it exists.
''' </summary>
Public Module Common
    Public Function DisplayString(ByVal format As String, ByVal ParamArray args() As Object) As String
        Return String.Format(format, args)
    End Function

    Public Sub DeleteIfExists(ByVal file As String)
        If IO.File.Exists(file) Then IO.File.Delete(file)
    End Sub
End Module
