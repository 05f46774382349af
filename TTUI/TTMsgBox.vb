''' <summary>
''' The project's message box: a modal dialog with the buttons of the MsgBoxStyle.
''' </summary>
Public Class TTMsgBox
    Inherits Form

    ''' <summary>
    ''' One row per button group of MsgBoxStyle, in value order: OkOnly 0, OkCancel 1,
    ''' AbortRetryIgnore 2, YesNoCancel 3, YesNo 4, RetryCancel 5. MsgBoxResult and DialogResult
    ''' give these members the same numbers (Ok 1 to No 7), so each value casts to the other
    ''' unchanged.
    ''' </summary>
    Private Shared ReadOnly _styleButtons As MsgBoxResult()() = {
        New MsgBoxResult() {MsgBoxResult.Ok}, New MsgBoxResult() {MsgBoxResult.Ok, MsgBoxResult.Cancel},
        New MsgBoxResult() {MsgBoxResult.Abort, MsgBoxResult.Retry, MsgBoxResult.Ignore},
        New MsgBoxResult() {MsgBoxResult.Yes, MsgBoxResult.No, MsgBoxResult.Cancel},
        New MsgBoxResult() {MsgBoxResult.Yes, MsgBoxResult.No}, New MsgBoxResult() {MsgBoxResult.Retry, MsgBoxResult.Cancel}}

    ''' <summary>
    ''' Shows the text and returns the button the user pressed; buttonText names the first button.
    ''' </summary>
    Public Shared Function ShowForm(ByVal text As String, Optional ByVal style As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "", Optional ByVal owner As IWin32Window = Nothing, Optional ByVal buttonText As String = "") As MsgBoxResult
        Using box As New TTMsgBox
            box.Text = If(String.IsNullOrEmpty(title), Application.ProductName, title)
            box.FormBorderStyle = FormBorderStyle.FixedDialog
            box.StartPosition = FormStartPosition.CenterParent
            box.MinimizeBox = False
            box.MaximizeBox = False
            box.AutoSize = True
            ' GrowAndShrink sizes the dialog to its contents: the label, which wraps at 400 pixels
            ' (a height of 0 sets no limit), above the button row.
            box.AutoSizeMode = AutoSizeMode.GrowAndShrink
            box.Padding = New Padding(12)
            Dim layout As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
            layout.Controls.Add(New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(400, 0), .Margin = New Padding(0, 0, 0, 12)})
            Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right}
            ' And 7 keeps only the button group bits, so icon and default-button flags do not
            ' matter: YesNo Or Question is 4 + 32 = 36, and 36 And 7 = 4 picks the Yes/No row.
            For Each result As MsgBoxResult In _styleButtons(style And 7)
                Dim button As New Button With {.Text = result.ToString, .DialogResult = CType(result, DialogResult)}
                ' Only the first button takes buttonText; its DialogResult, and so the value
                ' returned, stays that of its group member.
                If buttons.Controls.Count = 0 AndAlso Not String.IsNullOrEmpty(buttonText) Then button.Text = buttonText
                buttons.Controls.Add(button)
            Next
            layout.Controls.Add(buttons)
            box.Controls.Add(layout)
            ' Enter presses the first button and Escape the last, for example Yes and Cancel for
            ' YesNoCancel.
            box.AcceptButton = CType(buttons.Controls(0), Button)
            box.CancelButton = CType(buttons.Controls(buttons.Controls.Count - 1), Button)
            Return CType(box.ShowDialog(owner), MsgBoxResult)
        End Using
    End Function
End Class
