Namespace Tormevo.Model

    ''' <summary>
    ''' Assessment question record, as the view models read it.
    ''' </summary>
    Public Class AssessmentQuestion
        Inherits ModelBase

        Public Property ctAssessmentQuestionTypeID As Integer
        Public Property QuestionText As String
        Public Property SortOrder As Integer

    End Class

End Namespace
