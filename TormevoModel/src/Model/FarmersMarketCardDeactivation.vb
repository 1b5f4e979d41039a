Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market card deactivation record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCardDeactivation
        Inherits ModelBase

        Public Property CardHolderName As String
        Public Property CardIssuance As CardIssuance
        Public Property CardNumberAsReturnedByEBTSystem As String
        Public Property DeactivateReason As Lookup.DeactivateReason
        Public Property InventoryTransaction As Object

        ''' <summary>The family whose card was deactivated.</summary>
        Public Property FamilyID As Integer

        ''' <summary>The farmers market issuance of the card.</summary>
        Public Property FarmersMarketCardIssuanceID As Integer

        ''' <summary>Why the card was deactivated (lookup DeactivateReason ID).</summary>
        Public Property lkDeactivateReasonID As Integer

    End Class

End Namespace
