Namespace Tormevo.Model
    ''' <summary>
    ''' Third Party Billing Party record, as the view models read it.
    ''' </summary>
    Public Class ThirdPartyBillingParty
    End Class
End Namespace
