''' <summary>
''' Screen that orders products for an inventory transfer request; SetReRunSearchFlag asks the
''' request search to run again when it is shown next.
''' </summary>
Public Class OrderProduct
    Inherits ViewModelBase

    Public Event SetReRunSearchFlag()

    ''' <summary>Opens the order of the transfer request.</summary>
    Public Sub New(ByVal Request As Model.InventoryTransferRequest)
        Me.Request = Request
    End Sub

    ''' <summary>The transfer request ordered.</summary>
    Public ReadOnly Property Request As Model.InventoryTransferRequest
End Class
