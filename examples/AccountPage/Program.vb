' Runs the account page stand-in (stubs/AccountPage.vb) until Enter, or until ended when there is no input:
'   AccountPage --port 8123 --users users.json [--files folder] [--auto email] [--status 404] [--delay 25]
Module Program
    Sub Main(args As String())
        Dim options As New Dictionary(Of String, String)
        For i = 0 To args.Length - 2 Step 2
            options(args(i).TrimStart("-"c)) = args(i + 1)
        Next
        Dim opt = Function(name As String) If(options.ContainsKey(name), options(name), Nothing)
        Using page As New TurningAccountLib.AccountPage(CInt(opt("port")), opt("users"), opt("files"))
            page.AutoUser = opt("auto")
            page.Status = Val(opt("status"))
            page.DelaySeconds = Val(opt("delay"))
            Console.WriteLine("Account page at " & page.Url & "/authenticate/device")
            If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub
End Module
