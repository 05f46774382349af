' Settings panel for a multiple-choice result slide, used to tie its results to a demographic
' group and one value of that group. SetTPSlide must be called first. It shows the panel only for
' result slides, keeps the slide, builds the group list and restores the saved choices. After
' that, each change handler writes the edit straight back into the kept slide. The group list
' joins legacy groups fetched over the named pipe with group-assignment questions found on the
' active presentation's slides. While collecting them, it also gives polling slides that share a
' GUID a new one.
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Friend Class TTSpecialSlideSettings
    ''' <summary>
    ''' The change handlers use this without a null check, so they expect SetTPSlide to have stored
    ''' a result slide.
    ''' </summary>
    Private m_oResultSlide As TPMultiChoiceResultSlide
    Public Property Demographic As TPDemographicSlide.DemoData
    ''' <summary>
    ''' Rebuilt by PopulateDemographicGroups; its names fill cboDemographicGroup in the same order.
    ''' </summary>
    Private Property Demos As New List(Of TPDemographicSlide.DemoData)

    Private Sub Initialize()
        m_oResultSlide = Nothing
    End Sub

    Public Sub SetTPSlide(ByVal oTPSlide As ITPSlide)
        Me.SuspendLayout()
        Initialize()


        If oTPSlide.SlideType = ITPSlide.TPSlideType.MultiChoiceResultSlide Then
            Me.Visible = True
            m_oResultSlide = CType(oTPSlide, TPMultiChoiceResultSlide)
            ' Runs before the texts are restored, so the group handler fills the values from this
            ' deck's groups and keeps the saved value when it is one of them.
            PopulateDemographicGroups()

            ' Setting these texts fires the change handlers, which write the same values back into
            ' the slide.
            cboDemographic.Text = m_oResultSlide.Demographic
            cboDemographicGroup.Text = m_oResultSlide.DemographicGroup
            chkDemographic.Checked = m_oResultSlide.UseDemographic
            pnlDemographic.Visible = m_oResultSlide.UseDemographic

        Else
            ' For other slide types m_oResultSlide stays Nothing.
            Me.Visible = False

        End If
        Me.ResumeLayout()
    End Sub

    Public Sub PopulateDemographicGroups()
        Demos.Clear()
        ' first load the legacy groups
        Dim d As TPDemographicSlide.DemoData
        Dim oResponse = g_oPipeClient.GetData(g_oPipeClient.CreateMessage(Turning.TTNamedPipe.Messages.ClientMessages.GetDemographicGroups), 2000)
        ' With no response, only groups taken from the slides are listed.
        If oResponse IsNot Nothing Then
            Dim groupItems() = Split(oResponse.Value("DemographicGroups"), ControlChars.CrLf)
            For Each groupitem As String In groupItems
                Dim itemdata() = Split(groupitem, vbTab)
                ' Each CrLf line is a group name followed by tab-separated values; only lines with
                ' more than two fields are used, so "Age", "18-25", "26-40" gives a group with two
                ' values, while a name with a single value is skipped.
                If itemdata.Length > 2 Then
                    d = New TPDemographicSlide.DemoData(itemdata(0))
                    For i As Integer = 1 To itemdata.Length - 1 Step 1
                        d.AddGroup(itemdata(i))
                    Next
                    Demos.Add(d)

                End If
            Next
        End If

        ' now iterate through the slides and add the new demographic groups
        Dim slideGuidCheck As New SortedList(Of Guid, String)
        For Each oSlide As PowerPoint.Slide In PPApp.ActivePresentation.Slides
            Dim oTPSlide As ITPSlide = LoadSlide(oSlide, False)

            If oTPSlide IsNot Nothing AndAlso oTPSlide.IsPollingSlide Then
                ' The first slide with a GUID keeps it, and each later duplicate gets a new GUID
                ' and is saved, so the polling slides end up with distinct GUIDs.
                If slideGuidCheck.ContainsKey(oTPSlide.SlideGUID) Then
                    oTPSlide.SlideGUID = Guid.NewGuid
                    oTPSlide.SaveSlide()
                    slideGuidCheck.Add(oTPSlide.SlideGUID, "")
                Else
                    slideGuidCheck.Add((oTPSlide.SlideGUID), "")
                End If

                ' now look at the multichoice questions with demographic flag and question groups
                Select Case oTPSlide.SlideType
                    Case ITPSlide.TPSlideType.MultiChoiceSlide
                        Dim oQuestion As Lorvonia.TTSessionLibrary.MultiChoiceQuestion = CType(CType(oTPSlide, TPPollingSlide).Question, Lorvonia.TTSessionLibrary.MultiChoiceQuestion)
                        If oQuestion.GroupAssignment Then
                            Dim groupName = oQuestion.GroupName
                            If groupName = "" Then
                                groupName = oQuestion.Text
                            End If
                            ' A 45-character name becomes its first 30 characters plus "...", 33
                            ' in all.
                            If groupName.Length > 30 Then
                                groupName = groupName.Substring(0, 30) + "..."
                            End If
                            d = New TPDemographicSlide.DemoData(groupName)
                            For Each ans As Lorvonia.TTSessionLibrary.TTAnswer In oQuestion.Answers
                                d.AddGroup(ans.Text)
                            Next
                            d.SlideGUID = oTPSlide.SlideGUID
                            ' Legacy groups are added first, so they win on a name clash; later
                            ' slides with an existing name are dropped.
                            If Demos.Find(Function(item As TPDemographicSlide.DemoData) item.Name = d.Name) Is Nothing Then
                                Demos.Add(d)
                            End If
                        End If


                End Select

            End If
        Next
        cboDemographicGroup.Items.Clear()
        For i As Integer = 0 To Demos.Count - 1 Step 1
            cboDemographicGroup.Items.Add(Demos(i).Name)
        Next

    End Sub

    Private Sub cboDemographicGroup_TextChanged(sender As Object, e As EventArgs) Handles cboDemographicGroup.TextChanged
        m_oResultSlide.DemographicGroup = cboDemographicGroup.Text
        ' The slide gets the raw text, but the lookup trims it; when no group matches, the value
        ' list is left empty and the current value stays.
        Dim demo = Demos.Find(Function(item As TPDemographicSlide.DemoData) item.Name = cboDemographicGroup.Text.Trim)
        cboDemographic.Items.Clear()
        If demo IsNot Nothing AndAlso demo.Groups.Count > 0 Then
            For i As Integer = 0 To demo.Groups.Count - 1 Step 1
                cboDemographic.Items.Add(demo.Groups(i))
            Next
            ' A saved value that is not in this group is replaced by the group's first value,
            ' which fires cboDemographic_TextChanged and updates the slide.
            If Not demo.Groups.Contains(cboDemographic.Text) Then
                cboDemographic.Text = demo.Groups(0)
            End If
        End If
    End Sub

    Private Sub cboDemographic_TextChanged(sender As Object, e As EventArgs) Handles cboDemographic.TextChanged
        m_oResultSlide.Demographic = cboDemographic.Text.Trim
    End Sub

    Private Sub chkDemographic_CheckedChanged(sender As Object, e As EventArgs) Handles chkDemographic.CheckedChanged
        ' The panel's visibility always follows the check box, matching what SetTPSlide restores.
        pnlDemographic.Visible = chkDemographic.Checked
        m_oResultSlide.UseDemographic = chkDemographic.Checked
    End Sub
End Class
