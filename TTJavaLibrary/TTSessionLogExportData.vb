''' <summary>
''' The session log report's export data: its entries in time order.
''' </summary>
Public Class TTSessionLogExportData
    Inherits TTBaseExportData

    Public sessionEvents As List(Of SessionEventData)

    Public Sub New()
        _Type = CStr(ExportType.SESSION_LOG)
    End Sub
End Class

Public Class SessionEventData
    Public time As Date
    Public text As String
End Class
