Imports System.IO
Imports Lorvonia.TTSessionLibrary
Imports Newtonsoft.Json

''' <summary>
''' Session files: ".xml" is the session's XML as it stands, ".dat" the same XML passed through the
''' repository's encryption.
''' </summary>
Public Module LorvoniaFileIO

    Private Function IsDataFile(fileName As String) As Boolean
        Return Path.GetExtension(fileName).Equals(".dat", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Nothing when the file holds no session; a .dat file is read with the repository's
    ''' encryption.
    ''' </summary>
    Public Function LoadSessionData(fileName As String) As TTSession
        If Not IsDataFile(fileName) Then Return TTSession.Load(fileName)
        Dim data As Byte() = DecryptData(FileUtilities.Instance.FileReadAllBytes(fileName), Repository.BuildDefaultEncryption())
        Dim session As TTSession
        Using reader As New StreamReader(New MemoryStream(data))
            session = TTSession.Parse(reader.ReadToEnd())
        End Using
        If session IsNot Nothing Then session.FileName = fileName
        Return session
    End Function

    ''' <summary>
    ''' OK when the file is written; on failure the error is logged, shown when showErrors is set,
    ''' and Abort returned.
    ''' </summary>
    Public Function SaveSessionFile(session As TTSession, encryption As ILorvoniaEncryption, fileName As String, showErrors As Boolean) As DialogResult
        Try
            If IsDataFile(fileName) Then
                FileUtilities.Instance.SecureFileWrite(fileName, EncryptData(Text.Encoding.UTF8.GetBytes(session.ToXml()), If(encryption, Repository.BuildDefaultEncryption())))
            Else
                session.Save(fileName)
            End If
            Return DialogResult.OK
        Catch ex As Exception
            TTLog.LogMessage(TTLog.LogEventType.ErrorEvent, "Failed to save '" & fileName & "'", ex)
            If showErrors Then Repository.RaiseDisplayMessage(ex.Message, MsgBoxStyle.Critical, My.Application.Info.ProductName)
            Return DialogResult.Abort
        End Try
    End Function

    Public Function EncryptData(data As Byte(), encryption As ILorvoniaEncryption) As Byte()
        Return encryption.Encrypt(data)
    End Function

    Public Function DecryptData(data As Byte(), encryption As ILorvoniaEncryption) As Byte()
        Return encryption.Decrypt(data)
    End Function

End Module

''' <summary>
''' How the repository's data files are written. A repository.config names the class.
''' </summary>
Public Interface ILorvoniaEncryption
    Function Encrypt(data As Byte()) As Byte()
    Function Decrypt(data As Byte()) As Byte()
End Interface

''' <summary>
''' Data written as it is.
''' </summary>
Public Class NoEncryption
    Implements ILorvoniaEncryption

    Public Function Encrypt(data As Byte()) As Byte() Implements ILorvoniaEncryption.Encrypt
        Return data
    End Function

    Public Function Decrypt(data As Byte()) As Byte() Implements ILorvoniaEncryption.Decrypt
        Return data
    End Function
End Class

''' <summary>
''' A repository's settings, kept as JSON in repository.config in its folder.
''' </summary>
Public Class RepositoryConfig
    ''' <summary>The ILorvoniaEncryption class, by type name, that the repository's data is written with.</summary>
    Public Property Encryption As String = GetType(NoEncryption).FullName
    ''' <summary>A folder that each saved session is also copied to; none when empty.</summary>
    Public Property SecondarySaveDirectory As String

    ''' <summary>The default settings when the file does not exist.</summary>
    Public Shared Function Load(fileName As String) As RepositoryConfig
        If Not FileUtilities.Instance.FileExists(fileName) Then Return New RepositoryConfig
        Return JsonConvert.DeserializeObject(Of RepositoryConfig)(File.ReadAllText(fileName))
    End Function

    Public Function CreateEncryption() As ILorvoniaEncryption
        Return CType(Activator.CreateInstance(Type.GetType(Encryption, True)), ILorvoniaEncryption)
    End Function
End Class
