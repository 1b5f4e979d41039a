' Reads and writes a flat list of questionnaire questions as XML, mapping each Question element to
' a subclass by its numeric Type attribute. LoadQuestions builds TextQuestion, BooleanQuestion or
' MultiSelectionQuestion objects from a document. SaveQuestions writes a list back into the same
' layout, so the two must agree on element names, attribute names and answer encodings. The base
' keeps ID, Text and Type, and each subclass only holds its answer.
Imports System.Windows.Markup
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Windows.Controls
Imports System.Xml.Linq
Imports System.Windows

Namespace SimpleXMLQuestions

    ''' <summary>
    ''' Base class for other ICQ questions.
    ''' </summary>
    Public MustInherit Class Question
        Public Const MultiSelectionValueSeperator As Char = "|"c

        ''' <summary>
        ''' The type of an ICQ question as stored in the XML.
        ''' </summary>
        Public Enum QuestionTypes
            ''' <summary>
            ''' These numbers are stored in the Type attribute (ShortText 1, YesNo 2, LongText 3,
            ''' Multi 4), so inserting or reordering members would change how saved documents load.
            ''' </summary>
            ShortText = 1
            YesNo
            LongText
            Multi
        End Enum

#Region " Constructors "

        ''' <summary>
        ''' Create a new Question.
        ''' </summary>
        ''' <param name="InID">Question ID</param>
        ''' <param name="InText">Question Text</param>
        ''' <param name="QuestionType">The type of question: YesNo, Multi opt, Text</param>
        Public Sub New(InID As Integer, InText As String, ByVal QuestionType As QuestionTypes)
            ID = InID
            Text = InText
            Type = QuestionType
        End Sub

#End Region

        Public Shared Function LoadQuestions(Doc As XDocument) As List(Of Question)
            Dim ApplicationQuestions As New List(Of Question)
            ' Collects every Question element at any depth under the Questions root; if the root
            ' has another name, the result is empty and an empty list is returned.
            Dim QuestionsXml = From _Node In Doc.<Questions>...<Question> Select _Node

            For Each _QuestionXml In QuestionsXml

                ' Integer.Parse throws if Type is missing or not a number; a number outside the
                ' four types matches no case, and that question is skipped.
                Select Case Integer.Parse(_QuestionXml.@Type)
                    Case QuestionTypes.ShortText
                        ' Short and long text differ only in the flag passed on; each reads the
                        ' Value of the first Answer element found under the question.
                        Dim _TextQuestion As New TextQuestion(CInt(_QuestionXml.@ID), _QuestionXml.@Text, _QuestionXml...<Answer>(0).@Value, False)
                        ApplicationQuestions.Add(_TextQuestion)

                    Case QuestionTypes.LongText
                        Dim _TextQuestion As New TextQuestion(CInt(_QuestionXml.@ID), _QuestionXml.@Text, _QuestionXml...<Answer>(0).@Value, True)
                        ApplicationQuestions.Add(_TextQuestion)

                    Case QuestionTypes.YesNo
                        Dim _BooleanQuestion As New BooleanQuestion(CInt(_QuestionXml.@ID), _QuestionXml.@Text, _QuestionXml...<Answer>(0).@Value)
                        ApplicationQuestions.Add(_BooleanQuestion)

                    Case QuestionTypes.Multi
                        ' Each option keeps its own ID and text; only a Value of exactly "1" marks
                        ' it selected, so an empty or missing value loads as unselected.
                        Dim answers = (From _Node In _QuestionXml...<Answers>...<Answer>
                                       Select New MultiSelectionQuestionAnswer With
                                       {
                                        .ID = CInt(_Node.@ID),
                                        .Text = _Node.@Text,
                                        .IsSelected = (_Node.@Value = "1")
                                       }).ToList
                        Dim _MultiSelectionQuestion As New MultiSelectionQuestion(CInt(_QuestionXml.@ID), _QuestionXml.@Text, answers)

                        ApplicationQuestions.Add(_MultiSelectionQuestion)


                End Select
            Next

            Return ApplicationQuestions
        End Function

        Public Shared Function SaveQuestions(Questions As IList(Of Question)) As XDocument
            Dim Doc As New XDocument
            Dim _QuestionsXml As New XElement("Questions")
            Dim _QuestionXml As XElement = Nothing



            ' Output has the layout LoadQuestions expects: one Question element per item with ID,
            ' Text and numeric Type attributes, then the answer in a child element.
            For Each _Question In Questions

                _QuestionXml = New XElement("Question")
                _QuestionXml.SetAttributeValue("ID", _Question.ID)
                _QuestionXml.SetAttributeValue("Text", _Question.Text)
                _QuestionXml.SetAttributeValue("Type", CInt(_Question.Type))

                ' The subclass tests are tried in this order; a Question of any other subclass is
                ' written with its attributes and no answer.
                If TypeOf _Question Is BooleanQuestion Then
                    Dim BoolAnswer As New XElement("Answer")
                    ' An unanswered yes/no question (Nothing) is written as an empty Value, so after
                    ' a save and reload it comes back unanswered rather than No.
                    BoolAnswer.SetAttributeValue("Value", If(CType(_Question, BooleanQuestion).Answer.HasValue, If(CType(_Question, BooleanQuestion).Answer.Value, "1", "0"), ""))
                    _QuestionXml.Add(BoolAnswer)
                ElseIf TypeOf _Question Is TextQuestion Then
                    Dim TextAnswer As New XElement("Answer")
                    ' If Answer is Nothing, SetAttributeValue leaves the Value attribute off the
                    ' element rather than writing an empty string.
                    TextAnswer.SetAttributeValue("Value", CType(_Question, TextQuestion).Answer)
                    _QuestionXml.Add(TextAnswer)
                ElseIf TypeOf _Question Is MultiSelectionQuestion Then
                    Dim AnswerNodes As New XElement("Answers")
                    Dim _MultiSelectionQuestion As MultiSelectionQuestion = DirectCast(_Question, MultiSelectionQuestion)

                    For Each _MultiSelectionAnswer In _MultiSelectionQuestion.QuestionAnswers
                        Dim AnswerNode As New XElement("Answer")
                        AnswerNode.SetAttributeValue("ID", _MultiSelectionAnswer.ID)
                        AnswerNode.SetAttributeValue("Text", _MultiSelectionAnswer.Text)
                        ' Unselected options are written with an empty Value, which LoadQuestions
                        ' reads back as unselected; options keep their list order.
                        AnswerNode.SetAttributeValue("Value", If(_MultiSelectionAnswer.IsSelected = True, "1", ""))
                        AnswerNodes.Add(AnswerNode)
                    Next
                    _QuestionXml.Add(AnswerNodes)
                End If

                _QuestionsXml.Add(_QuestionXml)
            Next

            Doc.Add(_QuestionsXml)
            Return Doc
        End Function

#Region " Properties "

        Public Property ID As Integer
        Public Property Text As String
        Public Property Type As QuestionTypes


#End Region

    End Class

End Namespace
