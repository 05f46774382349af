' Provides the option controls for the session log report. InitializeOptions copies the four
' event-type flags from g_oSettings into the checkboxes, clears any responder filter, and binds a
' sorted responder list to the combo box. Afterwards, each control change writes its value back
' into g_oSettings and then re-runs the report against the browser's current DocumentText. The
' _isLoading flag is true only inside InitializeOptions, so assigning controls there, which raises
' their change events, does not regenerate the report.
Imports System.Collections.Generic
Imports Lorvonia.TTSessionLibrary

Public Class SessionLogOptions : Inherits BaseReportOptions

    Private _report As TTSessionLogReport
    Private _browser As WebBrowser
    Private _isLoading As Boolean = False
    ''' <summary>
    ''' Wraps a responder for the combo box; a Nothing Value stands for the unfiltered "All
    ''' Participants" choice.
    ''' </summary>
    Public Class ComboItem : Implements IComparable(Of ComboItem)
        Public Property Text As String
        Public Property Value As TTResponder
        Public Overloads Function ToString()
            Return Text
        End Function
        Public Sub New(name As String, v As TTResponder)
            Me.Text = name
            Me.Value = v
        End Sub
        ''' <summary>
        ''' Orders items by participant display name, but an item whose Value is Nothing compares as
        ''' smaller, so "All Participants" sorts ahead of every responder.
        ''' </summary>
        Function comp(other As ComboItem) As Integer Implements System.IComparable(Of ComboItem).CompareTo
            If (Value Is Nothing) Then Return -1
            If (other.Value Is Nothing) Then Return 1
            Return String.Compare(Value.Participant.DisplayName, other.Value.Participant.DisplayName)
        End Function
    End Class

    Public Sub New(ByVal report As TTSessionLogReport, ByVal browser As WebBrowser)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _report = report
        _browser = browser
        InitializeOptions()
    End Sub

    Private Sub InitializeOptions()
        _isLoading = True

        'assign all the values from the report object to the form control
        chkSessionEvents.Checked = g_oSettings.ShowSessionEvents
        chkMessaging.Checked = g_oSettings.ShowMessaging
        chkParticipants.Checked = g_oSettings.ShowParticipantEvents
        chkResponseEvents.Checked = g_oSettings.ShowResponseEvents
        ' Starts each new panel unfiltered, matching the "All Participants" entry that sorts
        ' first.
        g_oSettings.ResponderFilter = Nothing

        Dim items As New List(Of ComboItem)
        Dim item As ComboItem
        cboResponders.Items.Clear()
        item = New ComboItem("All Participants", Nothing)
        items.Add(item)
        For Each oResponder As TTResponder In _report.Session.BaseSession.Responders
            item = New ComboItem(oResponder.Participant.DisplayName, oResponder)
            items.Add(item)
        Next
        ' For example, responders "Zoe" and "Adam" plus the Nothing entry sort to All
        ' Participants, Adam, Zoe.
        items.Sort()

        cboResponders.DisplayMember = "Text"
        cboResponders.ValueMember = "Value"
        ' DataSource is assigned after DisplayMember and ValueMember so the binding picks up both
        ' member names.
        cboResponders.DataSource = items
        _isLoading = False
    End Sub
    Private Sub CheckResponderFilter()
        ' The responder combo is enabled only while participant or response events are shown.
        cboResponders.Enabled = chkParticipants.Checked OrElse chkResponseEvents.Checked
    End Sub
    Private Sub chkSessionEvents_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSessionEvents.CheckedChanged
        g_oSettings.ShowSessionEvents = chkSessionEvents.Checked
        CheckResponderFilter()
        ' The same save-then-regenerate pattern repeats in every handler below; during loading
        ' only the setting is written.
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub chkMessaging_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMessaging.CheckedChanged
        g_oSettings.ShowMessaging = chkMessaging.Checked
        CheckResponderFilter()
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub chkParticipants_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkParticipants.CheckedChanged
        g_oSettings.ShowParticipantEvents = chkParticipants.Checked
        CheckResponderFilter()
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub chkResponseEvents_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkResponseEvents.CheckedChanged
        g_oSettings.ShowResponseEvents = chkResponseEvents.Checked
        CheckResponderFilter()
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub

    Private Sub cboResponders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboResponders.SelectedIndexChanged
        ' Choosing "All Participants" yields a SelectedValue of Nothing, which clears the filter.
        g_oSettings.ResponderFilter = CType(cboResponders.SelectedValue, TTResponder)
        If (Not _isLoading) Then _report.InitiateReport(_browser.DocumentText, True, False)
    End Sub
End Class
