Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance question record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceQuestion
        Inherits ModelBase

        Public Property BreastPumpIssuanceQuestionAnswers As ObservableCollection(Of BreastPumpIssuanceQuestionAnswer)
        Public Property DefaultNextBreastPumpIssuanceQuestionID As Integer
        Public Property IsActive As Boolean
        Public Property QuestionText As String
        Public Property QuestionType As Lookup.QuestionType
        Public Property QuestionTypeID As Integer
        Public Property SortOrder As Integer

    End Class

End Namespace
