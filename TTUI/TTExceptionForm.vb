''' <summary>
''' Tells the user what failed, with the exception's messages and where it was thrown.
''' </summary>
Public Class TTExceptionForm
    Inherits Form

    Public Shared Sub Display(ByVal ex As Exception, ByVal text As String)
        DisplayError(ex, text, Application.ProductName)
    End Sub

    Public Shared Sub DisplayError(ByVal ex As Exception, ByVal text As String, ByVal title As String)
        Using form As New TTExceptionForm
            form.Text = title
            form.ClientSize = New Size(480, 260)
            form.StartPosition = FormStartPosition.CenterParent
            Dim details As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
                .Text = RecursiveExceptionText(ex, 5) & vbCrLf & ex?.StackTrace}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            form.Controls.Add(details)
            form.Controls.Add(New Label With {.Text = text, .Dock = DockStyle.Top, .Height = 40})
            form.Controls.Add(ok)
            form.AcceptButton = ok
            form.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The exception's message followed by those of its inner exceptions, depth messages at most.
    ''' </summary>
    Public Shared Function RecursiveExceptionText(ByVal ex As Exception, ByVal depth As Integer) As String
        If ex Is Nothing OrElse depth <= 0 Then Return ""
        Dim inner As String = RecursiveExceptionText(ex.InnerException, depth - 1)
        Return If(inner = "", ex.Message, ex.Message & vbCrLf & inner)
    End Function
End Class
