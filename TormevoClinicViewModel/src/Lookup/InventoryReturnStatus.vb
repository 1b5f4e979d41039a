' Presents an inventory-return status model as a lookup. The constructor stores the model in the
' inherited base, and InventoryReturnStatusModel returns it cast to its type, or Nothing.
Namespace Lookup
Public Class InventoryReturnStatus 
    Inherits LookupBase

    Public ReadOnly Property InventoryReturnStatusModel() As Tormevo.Model.Lookup.InventoryReturnStatus
        Get
            Return CType(m_LookupBase, Tormevo.Model.Lookup.InventoryReturnStatus)
        End Get
    End Property

    Public Sub New(InventoryReturnStatusModel As Tormevo.Model.Lookup.InventoryReturnStatus)
        m_LookupBase = InventoryReturnStatusModel
    End Sub

End Class

End Namespace
