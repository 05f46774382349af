Imports Lorvonia.TTSessionLibrary
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Public Interface ITPSlide
    Enum TPSlideType
        MultiChoiceSlide = 1
        MultiChoiceResultSlide = 2
    End Enum

    ReadOnly Property SlideType As TPSlideType
    ReadOnly Property IsPollingSlide As Boolean
    Property SlideGUID As Guid
    Sub SaveSlide()
End Interface

Public Module TPSlides
    Friend Const SlideTypeTag As String = "TPSlideType"

    ''' <summary>
    ''' The add-in's view of a slide, read from its tags; Nothing for a slide the add-in never set
    ''' up. A slide whose tags can't be read is logged, shown when showErrors, and taken as plain.
    ''' </summary>
    Public Function LoadSlide(ByVal slide As PowerPoint.Slide, ByVal showErrors As Boolean) As ITPSlide
        Try
            Select Case slide.Tags(SlideTypeTag)
                Case ITPSlide.TPSlideType.MultiChoiceSlide.ToString
                    Return New TPPollingSlide(slide)
                Case ITPSlide.TPSlideType.MultiChoiceResultSlide.ToString
                    Return New TPMultiChoiceResultSlide(slide)
            End Select
        Catch ex As Exception
            TTLog.LogMessage(TTLog.LogEventType.ErrorEvent, "LoadSlide", ex)
            If showErrors Then TTUI.TTExceptionForm.Display(ex, "The slide's settings can't be read.")
        End Try
        Return Nothing
    End Function
End Module

''' <summary>
''' A slide the add-in set up; its settings are kept in the slide's tags.
''' </summary>
Public MustInherit Class TPSlide
    Implements ITPSlide

    Protected ReadOnly _slide As PowerPoint.Slide

    Protected Sub New(ByVal slide As PowerPoint.Slide)
        _slide = slide
        Guid.TryParse(slide.Tags("TPSlideGUID"), SlideGUID)
    End Sub

    Public MustOverride ReadOnly Property SlideType As ITPSlide.TPSlideType Implements ITPSlide.SlideType

    Public Overridable ReadOnly Property IsPollingSlide As Boolean Implements ITPSlide.IsPollingSlide
        Get
            Return False
        End Get
    End Property

    Public Property SlideGUID As Guid Implements ITPSlide.SlideGUID

    Public Overridable Sub SaveSlide() Implements ITPSlide.SaveSlide
        _slide.Tags.Add(SlideTypeTag, SlideType.ToString)
        _slide.Tags.Add("TPSlideGUID", SlideGUID.ToString)
    End Sub
End Class

''' <summary>
''' A slide that polls its question; the question is kept in the session file's XML.
''' </summary>
Public Class TPPollingSlide
    Inherits TPSlide

    Public Property Question As TTQuestion

    Friend Sub New(ByVal slide As PowerPoint.Slide)
        MyBase.New(slide)
        Question = TTSession.Parse(slide.Tags("TPQuestion")).Questions(0)
    End Sub

    Public Overrides ReadOnly Property SlideType As ITPSlide.TPSlideType
        Get
            Return ITPSlide.TPSlideType.MultiChoiceSlide
        End Get
    End Property

    Public Overrides ReadOnly Property IsPollingSlide As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub SaveSlide()
        MyBase.SaveSlide()
        Dim session As New TTSession
        session.Questions.Add(Question)
        _slide.Tags.Add("TPQuestion", session.ToXml())
    End Sub
End Class

''' <summary>
''' A slide that shows a multi-choice question's results, optionally only those of the
''' participants with one value of a demographic group. Each change is written to the slide at once.
''' </summary>
Public Class TPMultiChoiceResultSlide
    Inherits TPSlide

    Friend Sub New(ByVal slide As PowerPoint.Slide)
        MyBase.New(slide)
    End Sub

    Public Overrides ReadOnly Property SlideType As ITPSlide.TPSlideType
        Get
            Return ITPSlide.TPSlideType.MultiChoiceResultSlide
        End Get
    End Property

    Public Property DemographicGroup As String
        Get
            Return _slide.Tags("TPDemographicGroup")
        End Get
        Set(ByVal value As String)
            _slide.Tags.Add("TPDemographicGroup", value)
        End Set
    End Property

    Public Property Demographic As String
        Get
            Return _slide.Tags("TPDemographic")
        End Get
        Set(ByVal value As String)
            _slide.Tags.Add("TPDemographic", value)
        End Set
    End Property

    Public Property UseDemographic As Boolean
        Get
            Return _slide.Tags("TPUseDemographic") = Boolean.TrueString
        End Get
        Set(ByVal value As Boolean)
            _slide.Tags.Add("TPUseDemographic", value.ToString)
        End Set
    End Property
End Class

Public Class TPDemographicSlide
    ''' <summary>
    ''' A demographic group: its name, its values, and the slide whose question assigns it.
    ''' </summary>
    Public Class DemoData
        Public ReadOnly Property Name As String
        Public ReadOnly Property Groups As New List(Of String)
        Public Property SlideGUID As Guid

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Sub AddGroup(ByVal group As String)
            Groups.Add(group)
        End Sub
    End Class
End Class
