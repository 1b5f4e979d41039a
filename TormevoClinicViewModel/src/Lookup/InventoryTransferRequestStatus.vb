' Wraps an inventory transfer request status model as a lookup. The constructor stores the model
' in the inherited base, and InventoryTransferRequestStatusModel casts it back, failing on a
' different type.
Namespace Lookup
Public Class InventoryTransferRequestStatus 
    Inherits LookupBase

	Public Sub New(ByVal InventoryTransferRequestStatus As Tormevo.Model.Lookup.InventoryTransferRequestStatus)
        Me.m_LookupBase = InventoryTransferRequestStatus
    End Sub

    Public ReadOnly Property InventoryTransferRequestStatusModel() As Tormevo.Model.Lookup.InventoryTransferRequestStatus
        Get
            Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.InventoryTransferRequestStatus)
        End Get
    End Property

End Class
End Namespace
