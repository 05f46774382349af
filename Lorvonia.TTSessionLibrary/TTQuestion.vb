Imports System.IO
Imports System.Text.RegularExpressions

Public Interface ITTQuestion
    ReadOnly Property TPQuestionType As eQuestionType
    ReadOnly Property Base As TTQuestion
End Interface

Public Interface ITTMultiChoiceQuestion
    Inherits ITTQuestion
    Shadows ReadOnly Property Base As MultiChoiceQuestion
    ReadOnly Property MCBase As MultiChoiceQuestion
    ReadOnly Property AnswerCount As Integer
    ReadOnly Property Answers As List(Of TTAnswer)
    ReadOnly Property IsGraded As Boolean
End Interface

''' <summary>
''' A question of the session with the responses each device gave to it.
''' </summary>
Public Class TTQuestion
    Implements ITTQuestion

    Public Property Index As Integer
    Public Property Text As String
    Public Property StartTime As Date
    Public Property EndTime As Date
    Public Property BaseQuestionType As eQuestionType
    Friend _session As TTSession
    Friend ReadOnly _responses As New Dictionary(Of String, ResponseHistory)

    Public ReadOnly Property TPQuestionType As eQuestionType Implements ITTQuestion.TPQuestionType
        Get
            Return BaseQuestionType
        End Get
    End Property

    Public ReadOnly Property Base As TTQuestion Implements ITTQuestion.Base
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the device gave no response.
    ''' </summary>
    Public ReadOnly Property ResponseHistory(ByVal deviceId As String) As ResponseHistory
        Get
            Dim history As ResponseHistory = Nothing
            _responses.TryGetValue(deviceId, history)
            Return history
        End Get
    End Property

    Friend Sub AddResponse(ByVal deviceId As String, ByVal response As String, ByVal timeStamp As Date)
        If Not _responses.ContainsKey(deviceId) Then _responses(deviceId) = New ResponseHistory
        _responses(deviceId).ResponseHistory.Add(New ResponseEntry With {.Response = response, .TimeStamp = timeStamp})
    End Sub
End Class

Public Class ResponseHistory
    Public ReadOnly Property ResponseHistory As New List(Of ResponseEntry)
End Class

Public Class ResponseEntry
    Public Property Response As String
    Public Property TimeStamp As Date
End Class

Public Class TTAnswer
    Public Property Text As String
    Public Property IsCorrect As Boolean
End Class

''' <summary>
''' Single response, multi response and priority ranking questions (BaseQuestionType tells them
''' apart). True/false, team and group assignment questions are single response ones with a flag.
''' </summary>
Public Class MultiChoiceQuestion
    Inherits TTQuestion
    Implements ITTMultiChoiceQuestion

    Public Property GroupAssignment As Boolean
    Public Property GroupName As String
    Public Property Team As Boolean
    Public Property TrueFalse As Boolean
    Public Property BulletStyle As eBulletStyle

    Public ReadOnly Property Answers As New List(Of TTAnswer) Implements ITTMultiChoiceQuestion.Answers

    Private ReadOnly Property MCBase As MultiChoiceQuestion Implements ITTMultiChoiceQuestion.MCBase, ITTMultiChoiceQuestion.Base
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property AnswerCount As Integer Implements ITTMultiChoiceQuestion.AnswerCount
        Get
            Return Answers.Count
        End Get
    End Property

    ''' <summary>
    ''' Whether the question is scored: the file's "graded" attribute, else whether an answer is correct.
    ''' </summary>
    Public Property IsGraded As Boolean Implements ITTMultiChoiceQuestion.IsGraded

    ''' <summary>
    ''' The bullet of the answer at a 0-based index in this question's bullet style.
    ''' </summary>
    Public Function GetBullet(ByVal index As Integer) As String
        Select Case BulletStyle
            Case eBulletStyle.Zero
                Return CStr(index)
            Case eBulletStyle.UpperAlpha, eBulletStyle.LowerAlpha
                Dim bullet As String = ""
                Dim n As Integer = index + 1
                Do While n > 0
                    n -= 1
                    bullet = Chr(Asc("A"c) + n Mod 26) & bullet
                    n \= 26
                Loop
                Return If(BulletStyle = eBulletStyle.LowerAlpha, bullet.ToLowerInvariant(), bullet)
            Case eBulletStyle.UpperRoman, eBulletStyle.LowerRoman
                Dim values() As Integer = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
                Dim numerals() As String = {"M", "CM", "D", "CD", "C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
                Dim bullet As String = ""
                Dim n As Integer = index + 1
                For i As Integer = 0 To values.Length - 1
                    Do While n >= values(i)
                        bullet &= numerals(i)
                        n -= values(i)
                    Loop
                Next
                Return If(BulletStyle = eBulletStyle.LowerRoman, bullet.ToLowerInvariant(), bullet)
            Case Else
                Return CStr(index + 1)
        End Select
    End Function
End Class

''' <summary>
''' Each match is an item to pair with one of the question's answers.
''' </summary>
Public Class MatchingQuestion
    Inherits MultiChoiceQuestion

    Friend ReadOnly _matches As New List(Of TTMatch)

    Public ReadOnly Property MatchCount As Integer
        Get
            Return _matches.Count
        End Get
    End Property

    Public ReadOnly Property Match(ByVal i As Integer) As TTMatch
        Get
            Return _matches(i)
        End Get
    End Property
End Class

Public Class TTMatch
    Public Property Text As String
    ''' <summary>
    ''' The question's answer this item matches, or Nothing.
    ''' </summary>
    Public Property Answer As TTAnswer
End Class

Public Class NumericResponseQuestion
    Inherits TTQuestion

    Public Property AcceptableValue As Nullable(Of Double)
    Public Property MinimumValue As Nullable(Of Double)
    Public Property MaximumValue As Nullable(Of Double)
End Class

Public Class ShortAnswerQuestion
    Inherits TTQuestion

    Public ReadOnly Property Keywords As New List(Of String)

    Public ReadOnly Property KeywordCount As Integer
        Get
            Return Keywords.Count
        End Get
    End Property
End Class

Public Class EssayQuestion
    Inherits TTQuestion

    Public Property HTMLRationale As String

    ''' <summary>
    ''' The rationale with each relative image source made a full file URL in the session's
    ''' working directory.
    ''' </summary>
    Public ReadOnly Property HTMLRationaleWithFullImagePaths As String
        Get
            Dim folder As String = _session?.WorkingDirectory
            If String.IsNullOrEmpty(folder) OrElse HTMLRationale Is Nothing Then Return HTMLRationale
            Dim url As String = New Uri(Path.GetFullPath(folder).TrimEnd("\"c, "/"c) & "/").AbsoluteUri
            Return Regex.Replace(HTMLRationale, "(src\s*=\s*[""'])(?![a-zA-Z][\w+.-]*:|[/\\])", "${1}" & url, RegexOptions.IgnoreCase)
        End Get
    End Property
End Class
