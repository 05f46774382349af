''' <summary>
''' The brand colour that the sign-in window paints its buttons with.
''' </summary>
Public Module Branding
    Public ReadOnly InfoColor As Color = Color.FromArgb(18, 117, 188)
    Public ReadOnly InfoBrush As Brush = New SolidBrush(InfoColor)
End Module
