' Base class for reports built from a course instead of a session. InitiateReport raises the
' started event and writes the header. It renders the report only when a course has been set
' through Course, then writes the footer. It returns the text through the ByRef html argument and
' starts a fresh builder for the next run. On running out of memory, it resets the builder,
' returns an empty string and shows a message rather than rethrowing.
Imports System.Text
Imports Lorvonia.Repository
Imports Lorvonia.TTSessionLibrary

Public MustInherit Class TTBaseCourseReport
    Inherits TTBaseReport

    Protected _course As TTCourse

    Protected Sub New()
    End Sub

#Region " Properties "
    Public Property Course As Repository.TTCourse
        Get
            Return _course
        End Get
        Set(value As Repository.TTCourse)
            _course = value
        End Set
    End Property
#End Region

#Region " Public Methods"
    Public Overrides Sub InitiateReport(ByRef html As String, Optional displayTitle As Boolean = True, Optional exportOnly As Boolean = False)
        Try
            RaiseReportStartedEvent()
            AddHeader(displayTitle)
            If IsNothing(_course) Then
                _htmlString?.Append(My.Resources.Localization.courseNotLoaded)
            Else
                DisplayReport()
            End If
            AddFooter()
            html = _htmlString?.ToString()
            _htmlString = New StringBuilder()
        Catch ex As OutOfMemoryException
            _htmlString = New StringBuilder()
            html = ""
            TTUI.TTMsgBox.ShowForm(DisplayString(My.Resources.Localization.InsufficientMemory, My.Application.Info.ProductName), MsgBoxStyle.OkOnly, "", Nothing, "OK")
        End Try
    End Sub

    Public Overrides Function ExportAsHtml(html As String) As Boolean
        Return False
    End Function
#End Region


End Class
