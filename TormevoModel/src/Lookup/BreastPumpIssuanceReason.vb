Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast pump issuance reason lookup item.
    ''' </summary>
    Public Class BreastPumpIssuanceReason
        Inherits LookupBase

    End Class

End Namespace
