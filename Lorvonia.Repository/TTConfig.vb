Imports System.IO
Imports System.Net
Imports Newtonsoft.Json

''' <summary>
''' The region the program works in. The regions are a JSON list read from the config source, a
''' URL setting (file or http); the chosen region is kept in region.config in the application data
''' folder, which may also name the config source (ConfigSourceUrl). Without one, the source is
''' regions.json beside the program.
''' </summary>
Public Module TTConfig

    Public Class Region
        Public Property Key As String
        Public Property DisplayName As String
        Public Property GatewayUrl As String
        Public Property AccountServerUrl As String
        Public Property IsBeta As Boolean
        Public Property DebugMode As Boolean
    End Class

    Public Class SavedConfig
        Public Property ConfigSourceUrl As String
        Public Property Region As Region
        Public Property Updated As Date
    End Class

    Friend _configFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DraleZa8", "region.config")
    Private _regions As List(Of Region)

    Private Function Saved() As SavedConfig
        If Not File.Exists(_configFile) Then Return New SavedConfig
        Return JsonConvert.DeserializeObject(Of SavedConfig)(File.ReadAllText(_configFile))
    End Function

    Private Sub Save(config As SavedConfig)
        Directory.CreateDirectory(Path.GetDirectoryName(_configFile))
        File.WriteAllText(_configFile, JsonConvert.SerializeObject(config, Formatting.Indented))
    End Sub

    Public ReadOnly Property ConfigSourceUrl As String
        Get
            Return If(Saved().ConfigSourceUrl, New Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "regions.json")).AbsoluteUri)
        End Get
    End Property

    ''' <summary>
    ''' Reads the regions from the config source. A proxy that asks for credentials (407) gives an
    ''' exception with the message "Proxy Authentication Required"; the caller sets
    ''' WebRequest.DefaultWebProxy.Credentials and tries again.
    ''' </summary>
    Private Function DownloadRegions() As List(Of Region)
        Try
            Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
                _regions = JsonConvert.DeserializeObject(Of List(Of Region))(client.DownloadString(ConfigSourceUrl))
            End Using
            Return _regions
        Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.ProxyAuthenticationRequired
            Throw New Exception("Proxy Authentication Required", ex)
        End Try
    End Function

    ''' <summary>The regions as key and display name.</summary>
    Public Function LoadConfigList() As List(Of DictionaryEntry)
        Return DownloadRegions().Select(Function(r) New DictionaryEntry(r.Key, r.DisplayName)).ToList()
    End Function

    ''' <summary>Chooses the region of that key from the list last read.</summary>
    Public Sub SetConfig(key As String)
        Dim config As SavedConfig = Saved()
        config.Region = If(_regions, DownloadRegions()).First(Function(r) r.Key = key)
        config.Updated = Now
        Save(config)
    End Sub

    Public ReadOnly Property HasConfig As Boolean
        Get
            Return Saved().Region IsNot Nothing
        End Get
    End Property

    ''' <summary>The chosen region is read again from the source once a day.</summary>
    Public ReadOnly Property IsConfigUptodate As Boolean
        Get
            Return Saved().Updated > Now.AddDays(-1)
        End Get
    End Property

    ''' <summary>Reads the chosen region again from the source; one that is gone stays as it was.</summary>
    Public Sub UpdateConfig()
        Dim config As SavedConfig = Saved()
        config.Region = If(DownloadRegions().FirstOrDefault(Function(r) r.Key = config.Region?.Key), config.Region)
        config.Updated = Now
        Save(config)
    End Sub

    Private ReadOnly Property Current As Region
        Get
            Return If(Saved().Region, New Region)
        End Get
    End Property

    Public ReadOnly Property GatewayUrl As String
        Get
            Return Current.GatewayUrl
        End Get
    End Property

    Public ReadOnly Property AccountServerUrl As String
        Get
            Return Current.AccountServerUrl
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            Return Current.DisplayName
        End Get
    End Property

    Public ReadOnly Property isBeta As Boolean
        Get
            Return Current.IsBeta
        End Get
    End Property

    Public ReadOnly Property DebugMode As Boolean
        Get
            Return Current.DebugMode
        End Get
    End Property

End Module
