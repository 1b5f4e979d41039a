Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance question answer record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceQuestionAnswer
        Inherits ModelBase

        Public Property AnswerText As String
        Public Property BreastPumpIssuanceQuestionID As Integer
        Public Property IsActive As Boolean
        Public Property ProductType As ProductType
        Public Property SortOrder As Integer

    End Class

End Namespace
