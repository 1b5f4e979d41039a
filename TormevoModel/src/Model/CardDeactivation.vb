Namespace Tormevo.Model

    ''' <summary>
    ''' Card deactivation record, as the view models read it.
    ''' </summary>
    Public Class CardDeactivation
        Inherits ModelBase

        Public Property CardHolderName As String
        Public Property CardIssuance As CardIssuance
        Public Property CardNumberAsReturnedByEBTSystem As String
        Public Property DeactivateIDCard As String
        Public Property DeactivateReason As Lookup.DeactivateReason
        Public Property Family As Family
        Public Property FamilyID As Integer
        Public Property InventoryTransaction As Object
        Public Property lkDeactivateReasonID As Integer

    End Class

End Namespace
