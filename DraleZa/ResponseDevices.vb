Imports Turning.TTResponseSources

''' <summary>
''' The response devices (receivers) that the program works with.
''' </summary>
Public Module ResponseDevices
    Public m_oResponseSource As TTResponseSource

    ''' <summary>
    ''' Opens the response source on first use and reads the attached devices again.
    ''' </summary>
    Public Sub ReadDevices()
        If m_oResponseSource Is Nothing Then
            m_oResponseSource = New TTResponseSource
        End If
        m_oResponseSource.ChannelManager.RaiseDevicesChanged()
    End Sub
End Module
