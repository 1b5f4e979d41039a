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

    End Class

End Namespace
