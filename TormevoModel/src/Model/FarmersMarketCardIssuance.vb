Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market card issuance record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCardIssuance
        Inherits ModelBase

        Public Property CardHolderName As String
        Public Property InventoryTransaction As Object
        Public Property ParentGuardianCareTaker As ParentGuardianCareTaker
        Public Property ParentGuardianCareTakerID As Integer?
        Public Property Proxy As Proxy

        ''' <summary>The family the card was issued to.</summary>
        Public Property FamilyID As Integer

        ''' <summary>The foster child the card was issued to; Nothing for the family card.</summary>
        Public Property FosterIndividualID As Integer?

        ''' <summary>The card number.</summary>
        Public Property CardNumber As String

    End Class

End Namespace
