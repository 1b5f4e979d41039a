''' <summary>
''' Screen that transfers product items between warehouses for an inventory transfer request;
''' SetReRunSearchFlag asks the request search to run again when it is shown next.
''' </summary>
Public Class TransferProductItem
    Inherits ViewModelBase

    Public Event SetReRunSearchFlag()

    ''' <summary>Opens the transfer of the request of that ID.</summary>
    Public Sub New(ByVal InventoryTransferRequestID As Integer)
        Me.InventoryTransferRequestID = InventoryTransferRequestID
    End Sub

    ''' <summary>The transfer request's ID.</summary>
    Public ReadOnly Property InventoryTransferRequestID As Integer
End Class
