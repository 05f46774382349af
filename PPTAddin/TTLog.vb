' Keeps the last 100 log records in memory and, once Initialize has opened a timestamped file in
' the logs folder under application data, also appends each record to that file as indented JSON.
' Every logging call builds a TTLogMessage through GenerateLogMessage, which adds it to the
' in-memory buffer, and InternalLog then writes it to disk if a file is open. Before Initialize or
' after Terminate, records still go into the buffer but are not written. Terminate closes the file
' and renames it with a suffix, and Restart starts a fresh file. WriteErrorLog saves the buffer to
' a separate file as a JSON array.
Imports System.Reflection
Imports Newtonsoft.Json
Imports Lorvonia.TTSessionLibrary
Imports Turning.TTNamedPipe
Imports System.Threading

Public Module TTLog
  Private _detailLevel As LogEventDetail = LogEventDetail.Standard
  Private Const MAX_ERROR_LOG_LENGTH As Integer = 100
  Private ReadOnly _jsonSettings As New JsonSerializerSettings
  Private _errorlog As New List(Of TTLogMessage)
  Private _LogFile As System.IO.FileStream
  Private logDirectory As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories\Logs"
  Private currentLogName As String
  Private Const maxLogCount As Integer = 20

  Public Sub DeleteOldLogs()
    Try
      ' Names are "tpa " plus a yyyy.MM.dd HH.mm.ss stamp, so sorting them puts the oldest first;
      ' with 23 files the first 3 are deleted, leaving 20, and any failure leaves the rest in
      ' place.
      Dim files = IO.Directory.GetFiles(logDirectory, "tpa *.*").OrderBy(Function(f) f).ToList
      While (files.Count > maxLogCount)
        IO.File.Delete(files(0))
        files.RemoveAt(0)
      End While
    Catch ex As Exception

    End Try
  End Sub

  Public Sub OpenLogFolder()
    Process.Start("explorer.exe", logDirectory)
  End Sub

  Public Sub Initialize(Optional level As LogEventDetail = LogEventDetail.Standard)
    _detailLevel = level

    ' Old logs are pruned before the new file is created, so up to 21 files can exist afterwards.
    DeleteOldLogs()

    ' Two Initialize calls within the same second build the same name, so an existing file with
    ' that name is deleted first.
    currentLogName = logDirectory + String.Format("\tpa {0}.txt", Now.ToString("yyyy.MM.dd HH.mm.ss"))

    ' first delete some old files
    Common.DeleteIfExists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories\Logs\AddInData.txt")
    Common.DeleteIfExists(currentLogName)

    ' The directory must exist before OpenWrite; CreateDirectory does nothing if it is already
    ' there.
    IO.Directory.CreateDirectory(logDirectory)

    _LogFile = IO.File.OpenWrite(currentLogName)
    ' These settings are shared by InternalLog and WriteErrorLog, so null strings and default
    ' values such as a zero threadId are left out of the output.
    _jsonSettings.NullValueHandling = NullValueHandling.Ignore
    _jsonSettings.DefaultValueHandling = DefaultValueHandling.Ignore

  End Sub

  ''' <summary>
  ''' Renames the closed file, e.g. "x.txt" becomes "x.CLOSED.txt"; Replace changes every ".txt" in
  ''' the path. If any step throws, the error is swallowed and _LogFile keeps its closed stream,
  ''' which InternalLog's CanWrite check then skips.
  ''' </summary>
  Public Sub Terminate(Optional message As String = "CLOSED")
    Try
      _LogFile.Close()
      IO.File.Move(currentLogName, currentLogName.Replace(".txt", String.Format(".{0}.txt", message)))
      _LogFile = Nothing
    Catch ex As Exception

    End Try
  End Sub

  Public Sub Restart()
    _LogFile.Close()
    ' Initialize is called with no argument, so the detail level goes back to Standard.
    Terminate("RESTART")
    Initialize()
  End Sub

  Public Enum LogEventType
    ErrorEvent = 1
    ActionEvent = 2
    DataEvent = 3
    Information = 4
    Warning = 5
    [Error] = 6
    FunctionEntry = 7
  End Enum

  Public Enum LogEventDetail
    Standard = 1
    Debug = 2
    Trace = 3
    Verbose = 4
  End Enum


  ''' <summary>
  ''' Json.NET serializes these public fields, one object per record.
  ''' </summary>
  Private Class TTLogMessage
    Public timestamp As String
    Public eventtype As String
    Public level As String
    Public name As String
    Public location As String
    Public data As String
    Public threadId As Integer

    Public Sub New(logtype As LogEventType, detail As LogEventDetail, act As String, loc As String, dump As String)
      ' GetName stores the member name, e.g. "ActionEvent", rather than its number.
      eventtype = [Enum].GetName(logtype.GetType, logtype)
      level = [Enum].GetName(detail.GetType, detail)
      location = loc
      name = act
      data = dump
      threadId = Thread.CurrentThread.ManagedThreadId
      ' Only the time of day is kept; the date is in the file name.
      timestamp = Now.ToString("H:mm:ss.fff")
    End Sub
  End Class

  Public Sub LogTrace(logType As LogEventType, Optional name As String = Nothing, Optional body As String = Nothing)
    Dim item As TTLogMessage = GenerateLogMessage(logType, LogEventDetail.Trace, name, body)

    ' The record is already buffered here; it goes to the file only for ErrorEvent or when the
    ' level is Trace or Verbose.
    If _LogFile IsNot Nothing AndAlso (logType = LogEventType.ErrorEvent OrElse _detailLevel >= LogEventDetail.Trace) Then
      InternalLog(item)
    End If
  End Sub

  Public Sub LogMessage(logType As LogEventType, name As String, ex As Exception)
    Dim item As TTLogMessage = GenerateLogMessage(logType, LogEventDetail.Trace, name, TTUI.TTExceptionForm.RecursiveExceptionText(ex, 3))

    ' Unlike LogTrace, this ignores the detail level and writes whenever a file is open.
    If _LogFile IsNot Nothing Then
      InternalLog(item)
    End If
  End Sub

  Public Sub LogMessage(logType As LogEventType, Optional name As String = Nothing, Optional body As String = Nothing)
    Dim item As TTLogMessage = GenerateLogMessage(logType, LogEventDetail.Trace, name, body)

    If _LogFile IsNot Nothing Then
      InternalLog(item)
    End If
  End Sub

  Private Function GenerateLogMessage(logType As LogEventType, detail As LogEventDetail, name As String, body As String) As TTLogMessage
    Dim location As String = "Unknown"
    Try
      ' Skipping two frames passes over this function and the public Log method, so frame 0 is
      ' their caller; calling this from one more helper would shift the reported location.
      Dim frame As StackFrame = (New StackTrace(2)).GetFrame(0)
      location = frame.GetMethod.ReflectedType.FullName + "." + frame.GetMethod.Name
    Catch ex As Exception
      location = "Unknown"
    End Try

    If name Is Nothing AndAlso logType = LogEventType.ActionEvent Then
      name = "Entered"
    End If

    Dim item As New TTLogMessage(logType, detail, name, location, body)

    _errorlog.Add(item)
    ' The oldest record is dropped first, so the buffer never holds more than 100.
    While _errorlog.Count > MAX_ERROR_LOG_LENGTH
      _errorlog.RemoveAt(0)
    End While
    Return item
  End Function

  ' use this to write the error log data
  Public Sub WriteErrorLog()
    ' first delete some old files
    Common.DeleteIfExists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories\AddInErrorLog.txt")

    ' This does not rely on Initialize: it creates the folder and sets the JSON options itself,
    ' then replaces the previous error log.
    IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories")

    _jsonSettings.NullValueHandling = NullValueHandling.Ignore
    _jsonSettings.DefaultValueHandling = DefaultValueHandling.Ignore

    IO.File.WriteAllText(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\DraleZa8\Repositories\AddInErrorLog.txt", JsonConvert.SerializeObject(_errorlog, Formatting.Indented, _jsonSettings))

  End Sub

  Private Sub InternalLog(msg As TTLogMessage)
    ' After Close, CanWrite is False, so writes following Terminate are dropped.
    If _LogFile IsNot Nothing AndAlso _LogFile.CanWrite Then
      Dim json As String = JsonConvert.SerializeObject(msg, Formatting.Indented, _jsonSettings)
      Dim logLine As Byte() = System.Text.Encoding.UTF8.GetBytes(json + ControlChars.CrLf)
      _LogFile.Write(logLine, 0, logLine.Length)
      ' Flushing after each record means the file holds every record as soon as the call returns.
      _LogFile.Flush()
    End If
  End Sub

End Module
