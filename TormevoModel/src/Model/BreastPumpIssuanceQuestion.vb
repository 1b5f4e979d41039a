Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance question record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceQuestion
        Inherits ModelBase

    End Class

End Namespace
