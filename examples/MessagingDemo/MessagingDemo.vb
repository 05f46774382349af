Imports Lorvonia.TTSessionLibrary
Imports Turning.TTResponseSources
Imports TTUserControls.MessagingForm

' Opens the messaging window over a session file, as a host would, and prints the events it raises.
' Usage: MessagingDemo.exe session.xml. Closing the window ends the demo.
Module MessagingDemo
    Sub Main(args As String())
        Dim session As TTSession = TTSession.Load(args(0))
        If session Is Nothing Then Console.WriteLine("Cannot load " & args(0)) : Return

        AddHandler MessagingForm.NewFeedback, Sub() Console.WriteLine("NewFeedback")
        AddHandler MessagingForm.Showing, Sub() Console.WriteLine("Showing")
        AddHandler MessagingForm.MessagesViewed, Sub() Console.WriteLine("MessagesViewed")
        ' Each sent text is handed back through AddFeedback with the current time; the
        ' session-wide message passes empty strings for both leading arguments, the device message
        ' passes its device ID second.
        AddHandler MessagingForm.SendSessionMessage,
            Sub(text)
                Console.WriteLine("SendSessionMessage: " & text)
                MessagingForm.AddFeedback("", "", text, Now)
            End Sub
        AddHandler MessagingForm.SendDeviceMessage,
            Sub(deviceId, text)
                Console.WriteLine("SendDeviceMessage " & deviceId & ": " & text)
                MessagingForm.AddFeedback("", deviceId, text, Now)
            End Sub
        ' Application.Run() is started without a form, so no window closing ends its loop;
        ' ExitThread here is what lets Run return.
        AddHandler MessagingForm.Closing,
            Sub()
                Console.WriteLine("Closing")
                Application.ExitThread()
            End Sub

        MessagingForm.Init(New TTResponseSource With {.RWWConnected = True})
        MessagingForm.SetSession(session)
        MessagingForm.Display()
        Application.Run()
        ' Dispose runs only after Run has returned, that is after Closing called ExitThread.
        MessagingForm.Dispose()
    End Sub
End Module
