Option Strict On

''' <summary>
''' Implement this interface in your module that is going to use the class library
''' so that you can receive information and monitor the progress of the parser and scorer
''' </summary>
Public Interface ITPSessionWatcher
    ''' <summary>
    ''' Every implementer must supply all five members, so adding a member here breaks each existing
    ''' watcher.
    ''' </summary>
    Sub NewQuestion(ByVal oQuestion As TTQuestion)
    Sub NewParticipant(ByVal oParticipant As TTParticipant)
    Sub ErrorMessage(ByVal iMessage As eTPSessionCode, ByVal Data As String)
    Sub WarningMessage(ByVal iMessage As eTPSessionCode, ByVal Data As String)
    Sub ProgressMessage(ByVal iMessage As eTPSessionCode, ByVal Data As String)
End Interface
