' Multiple-choice question that keeps its answer options, each with its own selection flag, in the
' list passed to the constructor.
Namespace SimpleXMLQuestions

    Public Class MultiSelectionQuestion
        Inherits Question

        Public Sub New(InID As Integer, InText As String, InAnswers As List(Of MultiSelectionQuestionAnswer))
            MyBase.New(InID, InText, QuestionTypes.Multi)

            QuestionAnswers = InAnswers
        End Sub

#Region " Properties "

        Public Property QuestionAnswers As List(Of MultiSelectionQuestionAnswer)

#End Region

    End Class


End Namespace
