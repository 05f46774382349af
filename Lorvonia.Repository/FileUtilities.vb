Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Xml

''' <summary>
''' The file system operations of the repository.
''' </summary>
Public Class FileUtilities

    Public Shared ReadOnly Property Instance As New FileUtilities

    Public Function DirectoryExists(directory As String) As Boolean
        Return IO.Directory.Exists(directory)
    End Function

    Public Function FileExists(fileName As String) As Boolean
        Return File.Exists(fileName)
    End Function

    Public Function GetEXEVersion(fileName As String) As Version
        Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(fileName)
        Return New Version(info.FileMajorPart, info.FileMinorPart, info.FileBuildPart, info.FilePrivatePart)
    End Function

    Public Sub CreateDirectory(directory As String)
        IO.Directory.CreateDirectory(directory)
    End Sub

    ''' <summary>Copies the folder with all its files and subfolders.</summary>
    Public Sub CopyDirectory(source As String, destination As String, overwrite As Boolean)
        IO.Directory.CreateDirectory(destination)
        For Each fileName As String In IO.Directory.GetFiles(source)
            File.Copy(fileName, Path.Combine(destination, Path.GetFileName(fileName)), overwrite)
        Next
        For Each folder As String In IO.Directory.GetDirectories(source)
            CopyDirectory(folder, Path.Combine(destination, Path.GetFileName(folder)), overwrite)
        Next
    End Sub

    Public Sub DirectoryMove(source As String, destination As String)
        IO.Directory.Move(source, destination.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
    End Sub

    Public Function DirectoryGetFiles(directory As String, pattern As String) As String()
        Return IO.Directory.GetFiles(directory, pattern)
    End Function

    ''' <summary>Deletes a file, or a folder with all it holds.</summary>
    Public Sub DeleteIfExists(name As String)
        If IO.Directory.Exists(name) Then
            IO.Directory.Delete(name, True)
        ElseIf File.Exists(name) Then
            File.Delete(name)
        End If
    End Sub

    Public Function FileReadAllBytes(fileName As String) As Byte()
        Return File.ReadAllBytes(fileName)
    End Function

    Public Sub FileWriteAllText(fileName As String, text As String)
        File.WriteAllText(fileName, text)
    End Sub

    Public Sub FileCopy(source As String, destination As String, overwrite As Boolean)
        File.Copy(source, destination, overwrite)
    End Sub

    ''' <summary>
    ''' Writes a temporary file beside the target and then puts it in the target's place, so the
    ''' target is never left half written.
    ''' </summary>
    Public Sub SecureFileWrite(fileName As String, data As Byte())
        IO.Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllBytes(fileName & ".tmp", data)
        If File.Exists(fileName) Then File.Delete(fileName)
        File.Move(fileName & ".tmp", fileName)
    End Sub

End Class

Public Module TTDirectory

    ''' <summary>
    ''' The name itself when no file has it, else the first free "name (2).ext", "name (3).ext" ...
    ''' beside it.
    ''' </summary>
    Public Function FreeFileName(fileName As String) As String
        Dim candidate As String = fileName
        Dim i As Integer = 2
        While File.Exists(candidate)
            candidate = Path.Combine(Path.GetDirectoryName(fileName), Path.GetFileNameWithoutExtension(fileName) & " (" & i & ")" & Path.GetExtension(fileName))
            i += 1
        End While
        Return candidate
    End Function

End Module

''' <summary>
''' Helpers of the repository's XML lists.
''' </summary>
Public Module XMLMethods

    ''' <summary>Now when the value is missing.</summary>
    Public Function ReadXMLDate(value As String) As Date
        If String.IsNullOrEmpty(value) Then Return Now
        Return XmlConvert.ToDateTime(value, XmlDateTimeSerializationMode.RoundtripKind)
    End Function

    Public Function WriteXMLDate(value As Date) As String
        Return XmlConvert.ToString(value, XmlDateTimeSerializationMode.RoundtripKind)
    End Function

    Public Function ShowGUID(value As Guid) As String
        Return value.ToString()
    End Function

    ''' <summary>
    ''' The text of the element the reader is on; the reader is left on its end tag, or on the
    ''' element itself when it is empty.
    ''' </summary>
    Public Function ReadXMLString(reader As XmlReader) As String
        If reader.IsEmptyElement Then Return ""
        Dim text As String = ""
        reader.Read()
        While reader.NodeType <> XmlNodeType.EndElement
            If reader.NodeType = XmlNodeType.Text OrElse reader.NodeType = XmlNodeType.CDATA Then text &= reader.Value
            reader.Read()
        End While
        Return text
    End Function

    ''' <summary>Skips the node the reader is on, with all it holds.</summary>
    Public Sub DestroyUnknownNode(reader As XmlReader)
        If reader.NodeType = XmlNodeType.Element Then
            reader.Skip()
        Else
            reader.Read()
        End If
    End Sub

    Public Sub EatWhiteSpace(reader As XmlReader)
        While reader.NodeType = XmlNodeType.Whitespace OrElse reader.NodeType = XmlNodeType.SignificantWhitespace OrElse reader.NodeType = XmlNodeType.Comment
            reader.Read()
        End While
    End Sub

End Module

''' <summary>
''' The repository's XML is read and written in the invariant culture.
''' </summary>
Public Module PublicMethods
    Private _savedCulture As CultureInfo

    Public Sub SetCultureInfo()
        _savedCulture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub RestoreCultureInfo()
        If _savedCulture IsNot Nothing Then Thread.CurrentThread.CurrentCulture = _savedCulture
    End Sub
End Module

''' <summary>
''' A session file that the repository lists in discovered.dat.
''' </summary>
Public Class TTRepositoryFile
    Friend _path As String

    Public Sub New(path As String, repositoryID As Guid, dateModified As Date)
        _path = path
        Me.RepositoryID = repositoryID
        Me.DateModified = dateModified
    End Sub

    Public ReadOnly Property Path As String
        Get
            Return _path
        End Get
    End Property

    Public ReadOnly Property RepositoryID As Guid
    Public ReadOnly Property DateModified As Date
End Class

''' <summary>
''' A course of the repository (Courses\&lt;guid&gt;.dat), the subject of the course reports.
''' </summary>
Public Class TTCourse
End Class
