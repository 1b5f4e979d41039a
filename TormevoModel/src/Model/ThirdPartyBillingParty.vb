Namespace Tormevo.Model
    ''' <summary>
    ''' Third Party Billing Party record, as the view models read it.
    ''' </summary>
    Public Class ThirdPartyBillingParty
        Inherits ModelBase

        Public Property DisplayOrder As Integer
    End Class
End Namespace
