' Builds the answer key report for a session as HTML: a heading with the session file name, a
' block of file dates and counts, then one numbered row per question showing its correct answer.
' DisplayReport runs these steps in order inside a 700px outer table, and AddCSS supplies the
' class rules those rows use. The AddCorrectAnswer overloads pick the answer cell by question
' type, with '-' written wherever no answer can be shown. After all rows are appended, the whole
' shared builder is passed through RemoveEmptySpans and replaced by the result.
Imports Lorvonia.Repository
Imports Lorvonia.TTSessionLibrary

Public Class TTAnswerKeyQuestionListReport
    Inherits TTBaseSessionReport

    Public Sub New()
        _reportTitle = My.Resources.Localization.answerKeyQuestionList
        _reportType = ReportTypes.ANSWER_KEY
    End Sub

    ''' <summary>
    ''' Base styles are appended first so these rules follow them in the same stylesheet; the
    ''' selectors match the classes written by AddQuestionListName, AddQuestionListInfo and
    ''' AddQuestionList.
    ''' </summary>
    Protected Overrides Sub AddCSS()
        MyBase.AddCSS()

        _htmlString?.Append("table.questionListNameTable {" & vbCrLf)
        _htmlString?.Append(vbTab & "font-weight: bold;" & vbCrLf)
        _htmlString?.Append(vbTab & "text-decoration: underline;" & vbCrLf)
        _htmlString?.Append(vbTab & "font-size: 18px;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.questionListNameTable td {" & vbCrLf)
        _htmlString?.Append(vbTab & "vertical-align: top;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.questionTable {" & vbCrLf)
        _htmlString?.Append(vbTab & "border-collapse: collapse;" & vbCrLf)
        _htmlString?.Append(vbTab & "border-spacing: 0px;" & vbCrLf)
        _htmlString?.Append(vbTab & "margin-top: 0px;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.questionTable td {" & vbCrLf)
        _htmlString?.Append(vbTab & "vertical-align: top;" & vbCrLf)
        _htmlString?.Append(vbTab & "line-height: 126%;" & vbCrLf)
        _htmlString?.Append(vbTab & "word-wrap: break-word;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.sessionInfoTable {" & vbCrLf)
        _htmlString?.Append(vbTab & "float: left;" & vbCrLf)
        _htmlString?.Append(vbTab & "border-collapse: collapse;" & vbCrLf)
        _htmlString?.Append(vbTab & "border-spacing: 0px;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.sessionInfoTable td {" & vbCrLf)
        _htmlString?.Append(vbTab & "vertical-align:text-top;" & vbCrLf)
        _htmlString?.Append(vbTab & "padding-bottom: 6px;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.sessionInfoTable td.header {" & vbCrLf)
        _htmlString?.Append(vbTab & "text-align: right;" & vbCrLf)
        _htmlString?.Append(vbTab & "padding-right: 30px;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

        _htmlString?.Append("table.sessionInfoTable td.data {" & vbCrLf)
        _htmlString?.Append(vbTab & "text-align: left;" & vbCrLf)
        _htmlString?.Append(vbTab & "padding-right: 145px;" & vbCrLf)
        _htmlString?.Append("}" & vbCrLf & vbCrLf)

    End Sub

    ''' <summary>
    ''' Each helper writes a full table row, so the name, info block and question list stack top to
    ''' bottom. AddQuestionList must run last because it rewrites the whole builder.
    ''' </summary>
    Protected Overrides Sub DisplayReport()
        _htmlString?.Append("<table style='width: 700px;'>")
        AddQuestionListName()
        AddQuestionListInfo()
        AddQuestionList()
        _htmlString?.Append("</table>")
    End Sub

    Private Sub AddQuestionListName()
        _htmlString?.Append("<tr>")
        _htmlString?.Append("<td>")
        _htmlString?.Append("<table class='questionListNameTable' style='width: 680px;'>")
        _htmlString?.Append("<tr>")
        _htmlString?.Append("<td style='text-align: center; padding-bottom: 30px;'>")
        _htmlString?.Append(_session.BaseSession.PlainFileName)
        ' A version label is added only for sessions with versions, as the file name followed by a
        ' space and the session's Text.
        If _session.BaseSession.HasVersions Then
            _htmlString?.Append(" " & _session.Text)
        End If
        _htmlString?.Append("</td>")
        _htmlString?.Append("</tr>")
        _htmlString?.Append("</table>")
        _htmlString?.Append("</td>")
        _htmlString?.Append("</tr>")
    End Sub


    Private Sub AddQuestionListInfo()
        _htmlString?.Append("<tr>")
        _htmlString?.Append("<td style='padding-bottom: 20px;'>")
        _htmlString?.Append("<table class='sessionInfoTable'>")

        _htmlString?.Append("<tr>")
        _htmlString?.Append("<td class='header' nowrap><b>" & DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.dateCreated) & "</b></td>")
        ' Both dates are read from the session file on disk each time the report renders, using
        ' the default Date-to-String conversion.
        _htmlString?.Append("<td class='data' nowrap>" & IO.File.GetCreationTime(_session.BaseSession.FileName) & "</td>")
        _htmlString?.Append("<td class='header' nowrap><b>" & DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.questionCount) & "</b></td>")
        _htmlString?.Append("<td class='data' nowrap>" & _session.QuestionCount & "</td>")
        _htmlString?.Append("</tr>")


        _htmlString?.Append("<tr>")
        _htmlString?.Append("<td class='header' nowrap><b>" & DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.dateModified) & "</b></td>")
        _htmlString?.Append("<td class='data' nowrap>" & IO.File.GetLastWriteTime(_session.BaseSession.FileName) & "</td>")
        ' With no versions, a blank cell spanning two columns keeps this row at four columns, so
        ' it lines up with the row above.
        If _session.BaseSession.VersionCount > 0 Then
            _htmlString?.Append("<td class='header' nowrap><b>" & DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.versionCount) & "</b></td>")
            _htmlString?.Append("<td class='data' nowrap>" & _session.BaseSession.VersionCount & "</td>")
        Else
            _htmlString?.Append("<td colspan='2'>&nbsp;</td>")
        End If
        _htmlString?.Append("</tr>")

        _htmlString?.Append("</table>")
        _htmlString?.Append("</td>")
        _htmlString?.Append("</tr>")
    End Sub

    Private Sub AddQuestionList()
        Dim htmlString As String
        ' Zero questions produce no rows, but the builder is still filtered and rebuilt below.
        ' Numbers shown are one-based: index 0 appears as '1. '.
        For i As Integer = 0 To _session.QuestionCount - 1
            _htmlString?.Append("<tr>")
            _htmlString?.Append("<td>")
            _htmlString?.Append("<table class='questionTable'>")
            _htmlString?.Append("<tr>")
            _htmlString?.Append("<td style='width: 30px; padding-bottom: 10px;'>")
            _htmlString?.Append(i + 1 & ". ")
            _htmlString?.Append("</td>")
            AddCorrectAnswer(_session.Question(i))
            _htmlString?.Append("</tr>")
            _htmlString?.Append("</table>")
            _htmlString?.Append("</td>")
            _htmlString?.Append("</tr>")
        Next

        ' RemoveEmptySpans receives the entire builder, including the CSS, heading and info rows.
        ' Its result therefore replaces everything appended so far, not only the question rows.
        htmlString = RemoveEmptySpans(_htmlString)

        _htmlString.Clear().Append(htmlString)
    End Sub

    Private Sub AddCorrectAnswer(ByVal question As ITTQuestion)
        ' Choice and matching questions cast the question itself to the multi-choice interface,
        ' while numeric, short answer and essay questions cast the wrapped Base object. Each
        ' question writes exactly one answer cell.
        If question.TPQuestionType = TTQuestionType.SingleResponse OrElse question.TPQuestionType = TTQuestionType.MultiResponse OrElse question.TPQuestionType = TTQuestionType.Matching Then
            AddCorrectAnswer(CType(question, ITTMultiChoiceQuestion))
        ElseIf question.TPQuestionType = TTQuestionType.Numeric Then
            AddCorrectAnswer(CType(question.Base, NumericResponseQuestion))
        ElseIf question.TPQuestionType = TTQuestionType.ShortAnswer Then
            AddCorrectAnswer(CType(question.Base, ShortAnswerQuestion))
        ElseIf question.TPQuestionType = TTQuestionType.Essay Then
            AddCorrectAnswer(CType(question.Base, EssayQuestion))
        Else 'Unknown
            ' Unlisted types still get a cell, so every row keeps its two columns.
            _htmlString?.Append("<td style='padding-bottom: 10px;'>" & "-" & "</td>")
        End If
    End Sub

    Private Sub AddCorrectAnswer(ByVal question As ITTMultiChoiceQuestion)
        Dim baseQuestion As MultiChoiceQuestion = question.Base

        _htmlString?.Append("<td style='padding-bottom: 10px;'>")
        If question.TPQuestionType = TTQuestionType.Matching Then
            Dim mq As MatchingQuestion = CType(question.Base, MatchingQuestion)
            ' There is one slot per match, filled in match order rather than answer order.
            Dim answers(mq.MatchCount - 1) As String

            For iMatch As Integer = 0 To mq.MatchCount - 1
                For iAnswer As Integer = 0 To question.AnswerCount - 1
                    ' Answers are matched by object identity, and the bullet for that answer's
                    ' position is stored. For example, if match 0 points to the answer at index 2,
                    ' slot 0 gets GetBullet(2). A match whose answer is not found leaves its slot
                    ' Nothing.
                    If question.Answers(iAnswer) Is mq.Match(iMatch).Answer Then
                        answers(iMatch) = mq.GetBullet(iAnswer)
                        Exit For
                    End If
                Next
            Next
            _htmlString?.Append(Join(answers, ", "))
        Else
            ' Ungraded questions show '-'. Graded ones join the bullets of the correct answers
            ' with '; ', so answers 0 and 3 give GetBullet(0), '; ', GetBullet(3). A graded
            ' question with no correct answer gives an empty cell.
            If question.IsGraded Then
                Dim answers As New List(Of String)
                For i As Integer = 0 To question.AnswerCount - 1
                    If question.Answers(i).IsCorrect Then
                        answers.Add(baseQuestion.GetBullet(i))
                    End If
                Next
                _htmlString?.Append(Join(answers.ToArray(), "; "))
            Else
                _htmlString?.Append("-")
            End If
        End If
        _htmlString?.Append("</td>")
    End Sub

    Private Sub AddCorrectAnswer(ByVal question As NumericResponseQuestion)
        Dim verboseString As String = Nothing

        ' Builds up to two parts, the acceptable value and then the range, with <br> between them
        ' only when both exist. For value 5 and range 1 to 10, the cell shows the acceptable-value
        ' label and ' 5<br>', then the range label and ' {1, 10}'.
        If HasAcceptableValue(question) Then
            verboseString = DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.acceptableValue) & " " & question.AcceptableValue
        End If

        If HasRange(question) Then
            If Not IsNothing(verboseString) Then
                verboseString = verboseString & "<br>"
            Else
                ' Starting from an empty string lets the range text be appended without a leading
                ' <br> when there is no acceptable value.
                verboseString = ""
            End If

            verboseString = verboseString & DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.range) & " {" & question.MinimumValue & ", " & question.MaximumValue & "}"
        End If
        _htmlString?.Append("<td style='padding-bottom: 10px;'>")
        ' When neither part is present, verboseString is still Nothing, so the cell shows '-'.
        If Not String.IsNullOrEmpty(verboseString) Then
            _htmlString?.Append(verboseString)
        Else
            _htmlString?.Append("-")
        End If
        _htmlString?.Append("</td>")
    End Sub

    Private Sub AddCorrectAnswer(ByVal question As ShortAnswerQuestion)
        _htmlString?.Append("<td style='padding-bottom: 10px;'>")
        If question.KeywordCount > 0 Then
            ' Keywords are joined with '; ' before HTML-encoding, so the separators are encoded
            ' together with the text; for example, keywords a and b become 'a; b'.
            _htmlString?.Append(DisplayString(My.Resources.Localization.FieldColon, My.Resources.Localization.keywords) & " " & HTMLEncode(Join(question.Keywords.ToArray(), "; ")))
        Else
            _htmlString?.Append("-")
        End If
        _htmlString?.Append("</td>")
    End Sub

    Private Sub AddCorrectAnswer(ByVal question As EssayQuestion)
        _htmlString?.Append("<td style='padding-bottom: 10px;'>")
        ' The emptiness check is on HTMLRationale, but the text written is the full-image-path
        ' variant, inserted as HTML without encoding.
        If Not String.IsNullOrEmpty(question.HTMLRationale) Then
            _htmlString?.Append(question.HTMLRationaleWithFullImagePaths)
        Else
            _htmlString?.Append("-")
        End If
        _htmlString?.Append("</td>")
    End Sub

    ''' <summary>
    ''' The answer key supplies no export data object.
    ''' </summary>
    Protected Overrides Function InitializeExportData() As TTJavaLibrary.TTBaseExportData
        Return Nothing
    End Function

End Class
