' Stands in for Turning.TTNamedPipe, the pipe client that asks the polling service for data, and for
' the service itself: it answers from the file that the environment variable
' TT_POLLING_SERVICE_GROUPS names, one demographic group a line ("Name<TAB>value<TAB>value...").
' With no such file no service is running, and GetData returns Nothing.
Namespace Turning.TTNamedPipe
    Namespace Messages
        Public Enum ClientMessages
            GetDemographicGroups = 1
        End Enum
    End Namespace

    Public Class TTPipeMessage
        Public ReadOnly Property Message As Messages.ClientMessages

        Public Sub New(ByVal message As Messages.ClientMessages)
            Me.Message = message
        End Sub
    End Class

    Public Class TTPipeResponse
        Friend ReadOnly _values As New Dictionary(Of String, String)

        Public ReadOnly Property Value(ByVal key As String) As String
            Get
                Dim text As String = ""
                _values.TryGetValue(key, text)
                Return text
            End Get
        End Property
    End Class

    Public Class TTPipeClient
        Public Function CreateMessage(ByVal message As Messages.ClientMessages) As TTPipeMessage
            Return New TTPipeMessage(message)
        End Function

        ''' <summary>
        ''' The service's answer, or Nothing when no service answers within the time.
        ''' </summary>
        Public Function GetData(ByVal message As TTPipeMessage, ByVal timeoutMs As Integer) As TTPipeResponse
            Dim file As String = Environment.GetEnvironmentVariable("TT_POLLING_SERVICE_GROUPS")
            If String.IsNullOrEmpty(file) OrElse Not IO.File.Exists(file) Then Return Nothing
            Dim response As New TTPipeResponse
            If message.Message = Messages.ClientMessages.GetDemographicGroups Then
                response._values("DemographicGroups") = String.Join(vbCrLf, IO.File.ReadAllLines(file))
            End If
            Return response
        End Function
    End Class
End Namespace
