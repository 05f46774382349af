''' <summary>
''' Asks for the proxy's user name and password when a proxy answers 407. The values are shared,
''' so the sign-in window reads them after the dialog closes.
''' </summary>
Public Class frmProxyLogin
    Inherits Form

    ''' <summary>
    ''' Realm is read only once, by the constructor's first label, so it must be set before the
    ''' dialog is created; a later change does not show.
    ''' </summary>
    Public Shared Property Realm As String
    Public Shared Property ProxyUser As String
    Public Shared Property ProxyPassword As String
    ''' <summary>
    ''' Set each time the dialog closes: True only when it closed with OK.
    ''' </summary>
    Public Shared Property UseCredentials As Boolean

    ''' <summary>
    ''' The name box starts with the last accepted ProxyUser, so a repeated 407 offers the same
    ''' name; the password box always starts empty.
    ''' </summary>
    Friend txtUser As New TextBox With {.Location = New Point(110, 40), .Width = 200, .Text = ProxyUser}
    Friend txtPassword As New TextBox With {.Location = New Point(110, 70), .Width = 200, .UseSystemPasswordChar = True}

    Public Sub New()
        Text = My.Resources.Localization.ProxyLoginTitle
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(330, 145)
        Dim btnOK As New Button With {.Text = My.Resources.Localization.OK, .DialogResult = DialogResult.OK, .Location = New Point(154, 108)}
        Dim btnCancel As New Button With {.Text = My.Resources.Localization.Cancel, .DialogResult = DialogResult.Cancel, .Location = New Point(235, 108)}
        AcceptButton = btnOK
        CancelButton = btnCancel
        Controls.AddRange({New Label With {.Text = Common.DisplayString(My.Resources.Localization.ProxyLoginRealm, Realm), .Location = New Point(10, 10), .Size = New Size(310, 25)},
                           New Label With {.Text = My.Resources.Localization.ProxyUserName, .Location = New Point(10, 43), .AutoSize = True},
                           New Label With {.Text = My.Resources.Localization.ProxyPassword, .Location = New Point(10, 73), .AutoSize = True},
                           txtUser, txtPassword, btnOK, btnCancel})
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Closing with Cancel, Escape or the title bar leaves the earlier shared name and password
        ' as they were.
        UseCredentials = (DialogResult = DialogResult.OK)
        If UseCredentials Then
            ProxyUser = txtUser.Text
            ProxyPassword = txtPassword.Text
        End If
        ' Called last, so FormClosed handlers already see the new values.
        MyBase.OnFormClosed(e)
    End Sub
End Class
