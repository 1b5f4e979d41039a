Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment question record, as the view models read it.
    ''' </summary>
    Public Class AssessmentQuestion
        Inherits ModelBase

        Public Property ctAssessmentQuestionTypeID As Integer
        Public Property QuestionText As String
        Public Property SortOrder As Integer

        ''' <summary>The answers a participant may choose, in display order.</summary>
        Public Property AssessmentQuestionAnswers As New List(Of AssessmentQuestionAnswer)

    End Class

End Namespace
