' Stands in for PowerPoint (Microsoft.Office.Interop.PowerPoint), the host program of the add-in:
' the application with its open presentation and a slide-selection event, slides with their tags,
' and a task pane, a window that shows an add-in's control beside the slides.
Namespace Microsoft.Office.Interop.PowerPoint
    Public Class Application
        Public Property ActivePresentation As Presentation
        Public ReadOnly Property TaskPanes As New List(Of TaskPane)

        Public Event SlideSelectionChanged(ByVal slide As Slide)

        ''' <summary>
        ''' What the user does by clicking a slide: the add-ins are told.
        ''' </summary>
        Public Sub SelectSlide(ByVal slide As Slide)
            RaiseEvent SlideSelectionChanged(slide)
        End Sub

        Public Function AddTaskPane(ByVal control As Control, ByVal title As String) As TaskPane
            Dim pane As New TaskPane With {.Text = title, .ClientSize = control.Size}
            control.Dock = DockStyle.Fill
            pane.Controls.Add(control)
            TaskPanes.Add(pane)
            Return pane
        End Function
    End Class

    Public Class Presentation
        Public ReadOnly Property Slides As New List(Of Slide)
    End Class

    Public Class Slide
        Public Property Name As String
        Public ReadOnly Property Tags As New Tags
    End Class

    ''' <summary>
    ''' Named text values that an add-in keeps on a slide; names ignore case.
    ''' </summary>
    Public Class Tags
        Private ReadOnly _tags As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' The tag's value, "" when the slide has no such tag.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As String
            Get
                Dim value As String = ""
                _tags.TryGetValue(name, value)
                Return value
            End Get
        End Property

        ''' <summary>
        ''' Adds the tag, or replaces its value.
        ''' </summary>
        Public Sub Add(ByVal name As String, ByVal value As String)
            _tags(name) = value
        End Sub
    End Class

    Public Class TaskPane
        Inherits Form
    End Class
End Namespace
