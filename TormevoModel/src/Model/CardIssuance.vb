Namespace Tormevo.Model

    ''' <summary>
    ''' Card issuance record, as the view models read it.
    ''' </summary>
    Public Class CardIssuance
        Inherits ModelBase

        Public Property CardHolderName As String
        Public Property FamilyID As Integer
        Public Property FosterIndividual As Individual
        Public Property FosterIndividualID As Integer?
        Public Property InventoryTransaction As Object
        Public Property IsCardNumberAlreadyUsed As Boolean
        Public Property ParentGuardianCareTaker As ParentGuardianCareTaker
        Public Property ParentGuardianCareTakerID As Integer?
        Public Property Proxy As Proxy
        Public Property ProxyID As Integer?

    End Class

End Namespace
