Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance answer record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceAnswer
        Inherits ModelBase

    End Class

End Namespace
