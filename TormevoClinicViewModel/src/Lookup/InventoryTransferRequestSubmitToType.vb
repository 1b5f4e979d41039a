' Lookup view model for an inventory transfer request submit-to type. The constructor stores the
' model in the inherited base, and the typed property recovers it through a cast, or returns
' Nothing.
Namespace Lookup
Public Class InventoryTransferRequestSubmitToType 
    Inherits LookupBase

	Public Sub New(ByVal InventoryTransferRequestSubmitToType As Tormevo.Model.Lookup.InventoryTransferRequestSubmitToType)
        Me.m_LookupBase = InventoryTransferRequestSubmitToType
    End Sub

    Public ReadOnly Property InventoryTransferRequestSubmitToTypeModel() As Tormevo.Model.Lookup.InventoryTransferRequestSubmitToType
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.InventoryTransferRequestSubmitToType)
        End Get
    End Property

End Class
End Namespace
