Imports System.Xml.Linq
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' Plays PowerPoint's part for the add-in: opens the presentation that a deck file describes
''' (each slide's title and tags), loads the add-in, and lists the slides for the user to select.
''' Usage: AddinDemo deck.xml
''' </summary>
Module AddinDemo
    Sub Main(ByVal args() As String)
        Dim app As New PowerPoint.Application With {.ActivePresentation = New PowerPoint.Presentation}
        For Each e As XElement In XDocument.Load(args(0)).Root.<slide>
            Dim slide As New PowerPoint.Slide With {.Name = e.@title}
            For Each tag As XElement In e.<tag>
                slide.Tags.Add(tag.@name, If(tag.HasElements, tag.Elements.First.ToString, tag.Value))
            Next
            app.ActivePresentation.Slides.Add(slide)
        Next

        Dim addin As New PPTAddin.Connect
        addin.OnConnection(app)
        Dim list As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Name", .IntegralHeight = False}
        list.Items.AddRange(app.ActivePresentation.Slides.ToArray)
        AddHandler list.SelectedIndexChanged, Sub() app.SelectSlide(CType(list.SelectedItem, PowerPoint.Slide))
        Dim window As New Form With {.Text = "Presentation", .StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(20, 20, 360, 300)}
        window.Controls.Add(list)
        AddHandler window.Shown, Sub() app.TaskPanes(0).Location = New Point(window.Right + 10, window.Top)
        AddHandler window.FormClosed, Sub() addin.OnDisconnection()
        Application.Run(window)
    End Sub
End Module
