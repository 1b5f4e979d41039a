Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance answer record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceAnswer
        Inherits ModelBase

        Public Property BreastPumpIssuanceQuestionAnswer As BreastPumpIssuanceQuestionAnswer
        Public Property FreeFormAnswerText As String

    End Class

End Namespace
