Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance question answer record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceQuestionAnswer
        Inherits ModelBase

    End Class

End Namespace
