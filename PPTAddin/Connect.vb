Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' What the add-in shares: the host application and the pipe to the polling service.
''' </summary>
Friend Module AddInGlobals
    Public PPApp As PowerPoint.Application
    Public g_oPipeClient As Turning.TTNamedPipe.TTPipeClient
End Module

''' <summary>
''' The add-in's start: PowerPoint calls OnConnection when it loads the add-in and OnDisconnection
''' when it unloads it. The slide settings panel follows the selected slide.
''' </summary>
Public Class Connect
    Private _settings As TTSpecialSlideSettings

    Public Sub OnConnection(ByVal application As PowerPoint.Application)
        PPApp = application
        g_oPipeClient = New Turning.TTNamedPipe.TTPipeClient
        TTLog.Initialize()
        _settings = New TTSpecialSlideSettings With {.Visible = False}
        PPApp.AddTaskPane(_settings, "Slide Settings").Show()
        AddHandler PPApp.SlideSelectionChanged, AddressOf SlideSelectionChanged
    End Sub

    Public Sub OnDisconnection()
        RemoveHandler PPApp.SlideSelectionChanged, AddressOf SlideSelectionChanged
        _settings.FindForm().Close()
        TTLog.Terminate()
    End Sub

    ''' <summary>
    ''' A slide the add-in never set up hides the panel like any other slide that isn't a results slide.
    ''' </summary>
    Private Sub SlideSelectionChanged(ByVal slide As PowerPoint.Slide)
        Dim oTPSlide As ITPSlide = LoadSlide(slide, False)
        If oTPSlide Is Nothing Then
            _settings.Visible = False
        Else
            _settings.SetTPSlide(oTPSlide)
        End If
    End Sub
End Class
