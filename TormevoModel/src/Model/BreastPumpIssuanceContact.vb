Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance contact record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceContact
        Inherits ModelBase

    End Class

End Namespace
