Imports System.Reflection
Imports Lorvonia.TTSessionLibrary
Imports Turning.TTResponseSources
Imports TTUserControls.MessagingForm
Imports Xunit

Public Class MessagingTests
    Implements IDisposable

    ''' <summary>
    ''' Every event MessagingForm raises, in order; tests compare whole sequences.
    ''' </summary>
    Private ReadOnly Events As New List(Of String)
    ''' <summary>
    ''' Starts connected; the display test switches it off to check the send controls.
    ''' </summary>
    Private ReadOnly RS As New TTResponseSource With {.RWWConnected = True}

    Public Sub New()
        ' MessagingForm's events and window are shared, so handlers are attached for each test and
        ' removed again in Dispose.
        AddHandler MessagingForm.NewFeedback, AddressOf OnNewFeedback
        AddHandler MessagingForm.Showing, AddressOf OnShowing
        AddHandler MessagingForm.Closing, AddressOf OnClosing
        AddHandler MessagingForm.SendSessionMessage, AddressOf OnSendSession
        AddHandler MessagingForm.SendDeviceMessage, AddressOf OnSendDevice
        ' Init hands the response source to MessagingForm, which reads its connection state.
        MessagingForm.Init(RS)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dropping the shared window first lets the next test start with Form() returning Nothing,
        ' as the test of calls without a window requires.
        MessagingForm.Dispose()
        RemoveHandler MessagingForm.NewFeedback, AddressOf OnNewFeedback
        RemoveHandler MessagingForm.Showing, AddressOf OnShowing
        RemoveHandler MessagingForm.Closing, AddressOf OnClosing
        RemoveHandler MessagingForm.SendSessionMessage, AddressOf OnSendSession
        RemoveHandler MessagingForm.SendDeviceMessage, AddressOf OnSendDevice
    End Sub

    Private Sub OnNewFeedback()
        Events.Add("NewFeedback")
    End Sub
    Private Sub OnShowing()
        Events.Add("Showing")
    End Sub
    Private Sub OnClosing()
        Events.Add("Closing")
    End Sub
    Private Sub OnSendSession(text As String)
        ' "Session " plus the text, or "Device " plus the id and text, are the forms the send test
        ' expects.
        Events.Add("Session " & text)
    End Sub
    Private Sub OnSendDevice(deviceId As String, text As String)
        Events.Add("Device " & deviceId & " " & text)
    End Sub

    ' The window MessagingForm keeps (Nothing before it is created).
    Private Shared Function Form() As frmMessaging
        Return CType(GetType(MessagingForm).GetField("oForm", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), frmMessaging)
    End Function

    Private Shared Function History() As String
        Return Form().txtMsgHistory.Text
    End Function

    Private Shared Function Entries() As String()
        ' Splits the history on line feeds and drops empty lines, so index 0 is the first entry
        ' shown.
        Return History().Split(ControlChars.Lf).Where(Function(l) l <> "").ToArray()
    End Function

    ' Ann answers on A1; Ben is assigned B2 but took no part.
    Private Shared Function NewSession(Optional anonymous As Boolean = False) As TTSession
        Dim s As New TTSession With {.IsAnonymous = anonymous}
        Dim ann As New TTParticipant With {.FirstName = "Ann", .LastName = "Lee", .UserName = "alee", .UserData = "Room 4", .AssignedDeviceID = "A1"}
        ' Only the A1 participant gets a responder, which points back to it; the B2 participant
        ' has none.
        ann.Responder = New TTResponder With {.Participant = ann, .DeviceID = "A1"}
        s.ParticipantList.Participants.Add(ann)
        s.ParticipantList.Participants.Add(New TTParticipant With {.FirstName = "Ben", .LastName = "Ortiz", .AssignedDeviceID = "B2"})
        Return s
    End Function

    <Fact>
    Public Sub SetSessionShowsTheSessionsFeedback()
        Dim s As TTSession = NewSession()
        ' ID A1 is matched to the participant on that device, and ID P is shown as the presenter.
        s.UserFeedBack.Add(New TTUserFeedback With {.ID = "A1", .Message = "a question", .Time = #3/1/2024 10:00:00 AM#})
        s.UserFeedBack.Add(New TTUserFeedback With {.ID = "P", .Message = "an answer", .Time = #3/1/2024 10:01:00 AM#})
        MessagingForm.SetSession(s)
        Dim lines() As String = Entries()
        Assert.Contains("Ann Lee", lines(0))
        Assert.Contains("a question", lines(0))
        Assert.Contains("Presenter", lines(1))
        Assert.Contains("an answer", lines(1))
    End Sub

    <Fact>
    Public Sub NewFeedbackIsRaisedOnlyWhileHiddenAndDisplayKeepsTheHistory()
        Dim s As TTSession = NewSession()
        s.UserFeedBack.Add(New TTUserFeedback With {.ID = "A1", .Message = "saved", .Time = Now})
        MessagingForm.SetSession(s)
        ' Both the saved feedback and this one arrive while the window is hidden, and the list
        ' holds two NewFeedback events.
        MessagingForm.AddFeedback("A1", "", "one", Now)
        Assert.Equal({"NewFeedback", "NewFeedback"}, Events)
        MessagingForm.Display()
        ' Once the window is shown, new feedback raises nothing; the only new event is Showing,
        ' from Display.
        MessagingForm.AddFeedback("A1", "", "two", Now)
        Assert.Equal({"NewFeedback", "NewFeedback", "Showing"}, Events)
        ' The entry added while hidden is still in the history after Display.
        Assert.Contains("one", History())
    End Sub

    <Fact>
    Public Sub DisplayShowsAndFollowsTheConnection()
        ' Disconnected before Display, so the form opens with sending disabled.
        RS.RWWConnected = False
        MessagingForm.SetSession(NewSession())
        MessagingForm.Display()
        Assert.True(MessagingForm.FormVisible())
        Assert.Equal({"Showing"}, Events)
        Assert.False(Form().btnSendMsg.Enabled)
        Assert.False(Form().txtMessage.Enabled)
        RS.RWWConnected = True
        ' Raising DevicesChanged makes the form read the connection state again and enable its
        ' controls.
        RS.ChannelManager.RaiseDevicesChanged()
        Assert.True(Form().btnSendMsg.Enabled)
        Assert.True(Form().cboRecipient.Enabled)
    End Sub

    <Fact>
    Public Sub SendGoesToAllOrToTheChosenDevice()
        MessagingForm.SetSession(NewSession())
        ' Feedback from A1 puts that device into the recipient list, after index 0, the entry for
        ' all.
        MessagingForm.AddFeedback("A1", "", "hello", Now)
        MessagingForm.Display()
        Form().txtMessage.Text = "to all"
        Form().btnSendMsg.PerformClick()
        ' Index 1 is A1, so this message goes to that device alone.
        Form().cboRecipient.SelectedIndex = 1
        Form().txtMessage.Text = "to Ann"
        Form().btnSendMsg.PerformClick()
        Assert.Equal({"NewFeedback", "Showing", "Session to all", "Device A1 to Ann"}, Events)
    End Sub

    <Fact>
    Public Sub ClosingOnlyHides()
        MessagingForm.SetSession(NewSession())
        MessagingForm.Display()
        Dim f As frmMessaging = Form()
        ' Closing raises Closing but only hides the window: it is not disposed, and MessagingForm
        ' keeps the same instance.
        f.Close()
        Assert.Contains("Closing", Events)
        Assert.False(MessagingForm.FormVisible())
        Assert.False(f.IsDisposed)
        Assert.Same(f, Form())
    End Sub

    <Fact>
    Public Sub QueriesDoNothingWithoutAWindowAndDisposeDropsIt()
        ' With no window yet, these calls do nothing and create none.
        MessagingForm.UpdateLanguage()
        MessagingForm.UpdateParticipantInfo()
        Assert.False(MessagingForm.FormVisible())
        Assert.False(MessagingForm.HasFocus())
        Assert.Null(Form())
        MessagingForm.Display()
        MessagingForm.Hide()
        Assert.False(MessagingForm.FormVisible())
        Dim f As frmMessaging = Form()
        ' Dispose disposes the window and clears the field, so a later Display would create a new
        ' one.
        MessagingForm.Dispose()
        Assert.True(f.IsDisposed)
        Assert.Null(Form())
    End Sub

    <Fact>
    Public Sub AFeedbackWithoutItsParticipantShowsTheDevice()
        MessagingForm.SetSession(NewSession())
        ' Z9 belongs to nobody in the session, and B2's participant has no responder, so both are
        ' shown by device.
        MessagingForm.AddFeedback("Z9", "", "deleted", Now)
        MessagingForm.AddFeedback("B2", "", "reassigned", Now)
        ' A repeated device adds no second recipient.
        MessagingForm.AddFeedback("Z9", "", "again", Now)
        Assert.Contains("Z9", History())
        Assert.Contains("B2", History())
        Assert.DoesNotContain("Ben", History())
        ' After the entry for all, each device appears once, in the order its first feedback came.
        Assert.Equal({"Z9", "B2"}, Form().cboRecipient.Items.Cast(Of Object).Skip(1).Select(Function(o) o.ToString()))
    End Sub

    <Fact>
    Public Sub AnAnonymousSessionHidesNamesAndDevices()
        MessagingForm.SetSession(NewSession(True))
        ' An anonymous session hides both the name and the device in the history.
        MessagingForm.AddFeedback("A1", "", "secret", Now)
        Assert.DoesNotContain("Ann", History())
        Assert.DoesNotContain("A1", History())
        Assert.Contains("secret", History())
        ' The recipient list still holds the device, so the presenter can still answer.
        Assert.Equal("A1", Form().cboRecipient.Items(1).ToString())
    End Sub

    <Fact>
    Public Sub APresenterMessageNamesItsRecipient()
        Dim s As TTSession = NewSession()
        ' Someone without a device, whom a message to all must not name.
        s.ParticipantList.Participants.Add(New TTParticipant With {.FirstName = "Cy"})
        MessagingForm.SetSession(s)
        ' An empty first argument marks the presenter as sender; the second is the recipient
        ' device, empty for all.
        MessagingForm.AddFeedback("", "A1", "for Ann", Now)
        MessagingForm.AddFeedback("", "", "for all", Now)
        Dim lines() As String = Entries()
        Assert.Contains("Presenter to Ann Lee", lines(0))
        ' A message to all names nobody after "Presenter".
        Assert.StartsWith("Presenter (", lines(1))
    End Sub

    <Fact>
    Public Sub TheChosenParticipantInformationIsShown()
        Dim s As TTSession = NewSession()
        s.UserFeedBack.Add(New TTUserFeedback With {.ID = "A1", .Message = "hi", .Time = Now})
        MessagingForm.SetSession(s)
        ' Entry 1 shows user names, so the participant's user name appears.
        Choose(1)
        Assert.Contains("alee", History())
        ' Entry 2 shows user data instead of names.
        Choose(2)
        MessagingForm.UpdateParticipantInfo()
        ' Feedback added after the switch follows the new choice: user data, and no name.
        MessagingForm.AddFeedback("A1", "", "again", Now)
        Assert.Contains("Room 4", History())
        Assert.DoesNotContain("Ann", History())
    End Sub

    ' What the combo box does when the user picks an entry.
    Private Shared Sub Choose(i As Integer)
        ' Setting SelectedIndex does not raise SelectionChangeCommitted, which Windows Forms
        ' raises only for picks made by the user, so OnSelectionChangeCommitted is invoked
        ' directly.
        Form().cboParticipantInformation.SelectedIndex = i
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form().cboParticipantInformation, {EventArgs.Empty})
    End Sub
End Class
