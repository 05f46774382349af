Imports Lorvonia.TTSessionLibrary
Imports Newtonsoft.Json

Public MustInherit Class TTBaseExportData
    ''' <summary>
    ''' The consumer matches on this text, so renaming a value breaks it there.
    ''' </summary>
    Public Const CORRECT_VALUE As String = "CORRECT"
    Public Const INCORRECT_VALUE As String = "INCORRECT"
    Public Const NO_VALUE As String = "NO_VALUE"

    'Not using the enum here because the underlying enum integer keeps changing
    ' causing the Java code to no longer work properly.
    Public Const MULTIPLE_CHOICE_SINGLE_RESPONSE As String = "MULTIPLE_CHOICE_SINGLE_RESPONSE"
    Public Const MULTIPLE_CHOICE_MULTIPLE_RESPONSE As String = "MULTIPLE_CHOICE_MULTIPLE_RESPONSE"
    Public Const SHORT_ANSWER As String = "SHORT_ANSWER"
    Public Const ESSAY As String = "ESSAY"
    Public Const DEMOGRAPHIC As String = "DEMOGRAPHIC"
    Public Const TEAM As String = "TEAM"
    Public Const TRUE_FALSE As String = "TRUE_FALSE"
    Public Const NUMERIC_RESPONSE As String = "NUMERIC_RESPONSE"
    Public Const PRIORITY_RANKING As String = "PRIORITY_RANKING"
    Public Const MATCHING As String = "MATCHING"
    Public Const MOMENT_TO_MOMENT As String = "MOMENT_TO_MOMENT"

    Public Const SESSION_NAME_LABEL_KEY As String = "sessionName"
    Public Const DATE_CREATED_LABEL_KEY As String = "dateCreated"
    Public Const ACTIVE_PARTICIPANTS_LABEL_KEY As String = "activeParticipants"
    Public Const TOTAL_PARTICIPANTS_LABEL_KEY As String = "totalParticipants"
    Public Const AVERAGE_SCORE_LABEL_KEY As String = "averageScore"
    Public Const QUESTION_COUNT_LABEL_KEY As String = "questionCount"

    'Put public properties out here because variable will get more help in intellisense than get/set properties
    Public reportTitle As String
    Public emptyDataMessage As String
    Public sessionName As String
    Public dateCreated As DateTime
    Public activeParticipants As Integer
    Public totalParticipants As Integer
    Public averageScore As Nullable(Of Double)
    Public questionCount As Integer
    Public labels As Dictionary(Of String, String)

    Public Enum ExportType
        ''' <summary>
        ''' These numbers are what _Type stores as text, so changing one changes how existing values
        ''' read.
        ''' </summary>
        RESULTS_BY_QUESTION = 0
        RESULTS_BY_PARTICIPANT = 1
        RESULTS_BY_DEMOGRAPHIC = 2
        RESULTS_DETAIL = 3
        COMPARATIVE_RESULTS = 4
        SESSION_LOG = 5
    End Enum

    ''' <summary>
    ''' Kept out of the JSON, which would otherwise carry the changing enum number.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property Type() As ExportType
        Get
            ' _Type holds the enum number as text, so "3" reads as RESULTS_DETAIL. Text that is
            ' not a number throws when read.
            Return CType(CInt(_Type), ExportType)
        End Get
    End Property

    Protected _Type As String

    'Need this to help the JSON serialization work better with JavaScript
    Public Function ShouldSerializeType() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Protected, so only subclasses can create instances.
    ''' </summary>
    Protected Sub New()

    End Sub

    'We return strings instead of enums so the Java code doesn't have to include these codes since the actual
    ' values may change in the future.
    Public Shared Function getCorrectValue(valueType As eValueType) As String
        Dim correctValue As String = Nothing
        Select Case valueType
            Case eValueType.Correct
                correctValue = CORRECT_VALUE
            Case eValueType.Incorrect
                correctValue = INCORRECT_VALUE
            Case eValueType.NoValue
                correctValue = NO_VALUE
        End Select

        ' Any value not listed returns Nothing.
        Return correctValue
    End Function

    Public Shared Function getQuestionType(question As ITTQuestion) As String
        Dim questionTypeCode As String = Nothing
        Dim Base As MultiChoiceQuestion
        ' Any kind not listed returns Nothing.
        Select Case question.TPQuestionType

            Case eQuestionType.SingleResponse
                ' MC is a base for several kinds, so the flags decide the code. The order matters:
                ' a question with more than one flag set gets the first match (group, then team,
                ' then true/false). The DirectCast throws if an MC question does not implement
                ' ITTMultiChoiceQuestion.
                Base = DirectCast(question, ITTMultiChoiceQuestion).MCBase
                'Since MC is used as a base for many question types we have to look at the question object to determine the actual type

                If Base.GroupAssignment Then 'Either optional or required question but based on a group type.
                    questionTypeCode = DEMOGRAPHIC
                ElseIf Base.Team Then
                    questionTypeCode = TEAM
                ElseIf Base.TrueFalse Then
                    questionTypeCode = TRUE_FALSE
                Else
                    questionTypeCode = MULTIPLE_CHOICE_SINGLE_RESPONSE
                End If
            Case eQuestionType.MultiResponse
                questionTypeCode = MULTIPLE_CHOICE_MULTIPLE_RESPONSE
            Case eQuestionType.ShortAnswer
                questionTypeCode = SHORT_ANSWER
            Case eQuestionType.Essay
                questionTypeCode = ESSAY
            Case eQuestionType.Numeric
                questionTypeCode = NUMERIC_RESPONSE
            Case eQuestionType.PriorityRanking
                questionTypeCode = PRIORITY_RANKING
            Case eQuestionType.Matching

                questionTypeCode = MATCHING
            ' Both of these values map to the same code.
            Case eQuestionType.M2M, eQuestionType.M2MLegacy
                questionTypeCode = MOMENT_TO_MOMENT
        End Select
        Return questionTypeCode
    End Function
End Class
