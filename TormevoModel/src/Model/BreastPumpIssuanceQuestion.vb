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


        ''' <summary>Stores the questions with their answers and deletes the answers removed from them.</summary>
        Public Shared Sub AddOrUpdateAllBreastPumpIssuanceQuestions(Questions As List(Of BreastPumpIssuanceQuestion), DeletedAnswers As List(Of BreastPumpIssuanceQuestionAnswer))
            DataServicesFactory.GetCertificationDataService().SaveBreastPumpIssuanceQuestions(Questions, DeletedAnswers.Select(Function(a) a.ID).ToList())
        End Sub

    End Class

End Namespace
