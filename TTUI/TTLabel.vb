''' <summary>
''' Derives from the WinForms Label and declares no members or overrides here.
''' </summary>
Public Class TTLabel
    Inherits Label
End Class
