''' <summary>
''' Base of the option panels that a report hands out by GetOptions, shown beside its browser.
''' </summary>
Public Class BaseReportOptions
    Inherits UserControl
End Class

Namespace LorvoniaControls
    ''' <summary>
    ''' The combo box of the option panels.
    ''' </summary>
    Public Class StandardCombo
        Inherits ComboBox
    End Class
End Namespace
