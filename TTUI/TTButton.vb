''' <summary>
''' A button in the project's style: flat with a border and a highlight colour.
''' </summary>
Public Class TTButton
    Inherits Button

    Public Property AntiAlias As Boolean
    Public Property AsHyperlink As Boolean
    Public Property AutoAdjustImageColor As Boolean
    Public Property BorderColor As Color
    Public Property ButtonAlpha As Integer = 255
    Public Property CornerRadius As Integer
    Public Property DefaultImageColor As Common.DefaultImageColor
    Public Property DrawBGColor As Boolean
    Public Property DropDownContextMenuStrip As ContextMenuStrip
    Public Property Highlight As Boolean
    Public Property HighlightColor As Color
    Public Property Selected As Boolean
    Public Property ShowFocus As Boolean = True
    Public Property Toggleable As Boolean
    Public Property UseDarkStyle As Boolean
    Public Property UseTPStyle As Boolean

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        If UseTPStyle Then
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderColor = Color.FromArgb(255, BorderColor)
            If Highlight Then FlatAppearance.MouseOverBackColor = Color.FromArgb(255, HighlightColor)
        End If
    End Sub
End Class

''' <summary>
''' A button that draws no focus rectangle of its own; its form paints one where it wants.
''' </summary>
Public Class NoFocusButton
    Inherits Button

    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return False
        End Get
    End Property
End Class
