' Stand-in for the vendor's TurningControls library, which can't be had here: the styled button of
' its forms.
Namespace TurningControls

    Public Enum TurningButtonStyle
        Form
    End Enum

    Public Class TurningIcon
        Public Enum TurningIconEnum
            None
        End Enum
    End Class

    ''' <summary>A Button whose back colour is HoverColor while the mouse is over it, unless that is Empty.</summary>
    Public Class StandardButton
        Inherits Button

        Public Property ButtonStyle As TurningButtonStyle
        Public Property HoverColor As Color
        Public Property Icon As TurningIcon.TurningIconEnum
        Private _backColor As Color

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            _backColor = BackColor
            If Not HoverColor.IsEmpty Then BackColor = HoverColor
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            If Not HoverColor.IsEmpty Then BackColor = _backColor
            MyBase.OnMouseLeave(e)
        End Sub
    End Class
End Namespace
