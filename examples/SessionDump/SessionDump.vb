Imports Lorvonia.TTSessionLibrary
Imports Newtonsoft.Json
Imports TTJavaLibrary

''' <summary>
''' Loads the session file named on the command line, printing what the reader reports, each
''' question's export code and the session log export data as JSON.
''' </summary>
Module SessionDump
    ''' <summary>
    ''' Receives the reader's callbacks while TTSession.Load runs, so its lines come before the
    ''' dump; ProgressMessage prints the code but drops its Data.
    ''' </summary>
    Private Class PrintingWatcher
        Implements ITPSessionWatcher

        Public Sub NewQuestion(oQuestion As TTQuestion) Implements ITPSessionWatcher.NewQuestion
            ' Index is printed plus one, so the first question reads as 1.
            Console.WriteLine("Question {0}", oQuestion.Index + 1)
        End Sub

        Public Sub NewParticipant(oParticipant As TTParticipant) Implements ITPSessionWatcher.NewParticipant
            Console.WriteLine("Participant {0}", oParticipant.DisplayName)
        End Sub

        Public Sub ErrorMessage(iMessage As eTPSessionCode, Data As String) Implements ITPSessionWatcher.ErrorMessage
            Console.WriteLine("Error {0} {1}", iMessage, Data)
        End Sub

        Public Sub WarningMessage(iMessage As eTPSessionCode, Data As String) Implements ITPSessionWatcher.WarningMessage
            Console.WriteLine("Warning {0} {1}", iMessage, Data)
        End Sub

        Public Sub ProgressMessage(iMessage As eTPSessionCode, Data As String) Implements ITPSessionWatcher.ProgressMessage
            Console.WriteLine("Progress {0}", iMessage)
        End Sub
    End Class

    ''' <summary>
    ''' Exit codes: 2 for a wrong argument count, 1 when Load returns Nothing, 0 after the dump.
    ''' </summary>
    Function Main(args() As String) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage: SessionDump <session file>")
            Return 2
        End If
        Dim session As TTSession = TTSession.Load(args(0), New PrintingWatcher())
        If session Is Nothing Then Return 1

        For Each question As TTQuestion In session.Questions
            Console.WriteLine("Question {0}: {1}", question.Index + 1, TTBaseExportData.getQuestionType(question))
        Next

        ' TTSessionLogExportData declares sessionName nowhere itself, so it comes from
        ' TTBaseExportData; sessionEvents starts as Nothing, so the list must be created here
        ' before the loop adds to it.
        Dim log As New TTSessionLogExportData With {.sessionName = session.Name, .sessionEvents = New List(Of SessionEventData)}
        ' OrderBy gives the time order that TTSessionLogExportData describes; it is stable, so
        ' events with equal TimeStamp keep the order they have in the session.
        For Each sessionEvent As TTEvents.TTSessionEvent In session.TTSessionEvents.OrderBy(Function(e) e.TimeStamp)
            log.sessionEvents.Add(New SessionEventData With {.time = sessionEvent.TimeStamp, .text = sessionEvent.GetDescription()})
        Next
        ' Default settings write the JSON on one line, with the public fields of the data and of
        ' its base.
        Console.WriteLine(JsonConvert.SerializeObject(log))
        Return 0
    End Function
End Module
