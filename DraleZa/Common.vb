Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' DraleZa's own settings object and string helper.
''' </summary>
Public Module Common
    Public g_oSettings As New DraleZaSettings

    Public Function DisplayString(format As String, ParamArray args() As Object) As String
        Return String.Format(format, args)
    End Function
End Module

''' <summary>
''' DraleZa's settings, kept as XML in the application data folder.
''' </summary>
Public Class DraleZaSettings
    Public Shared ReadOnly DefaultFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DraleZa8", "DraleZa.settings.xml")
    Public loginOrganization As String
    Public lastUserId As String
    ''' <summary>
    ''' Address of a text file holding the latest version, read by Check for Updates.
    ''' </summary>
    Public updateUrl As String
    <XmlIgnore> Public FileName As String = DefaultFile

    Public Shared Function Load(fileName As String) As DraleZaSettings
        Dim settings As New DraleZaSettings
        If File.Exists(fileName) Then
            Using reader As New StreamReader(fileName)
                settings = New XmlSerializer(GetType(DraleZaSettings)).Deserialize(reader)
            End Using
        End If
        settings.FileName = fileName
        Return settings
    End Function

    Public Sub SaveSystemSettings()
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        Dim serializer As New XmlSerializer(GetType(DraleZaSettings))
        Using writer As New StreamWriter(FileName)
            serializer.Serialize(writer, Me)
        End Using
    End Sub

    ''' <summary>
    ''' True when a receiver's licence expired before today: the caller downgrades it and says so.
    ''' </summary>
    Public Function GiveReceiverWarning(expiration As Date) As Boolean
        Return expiration < Date.Today
    End Function
End Class
