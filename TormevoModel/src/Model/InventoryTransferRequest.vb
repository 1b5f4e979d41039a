Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Transfer Request record, as the view models read it.
    ''' </summary>
    Public Class InventoryTransferRequest
        Inherits ModelBase

        Public Property FromWarehouseID As Integer?
        Public Property RequestAppUserID As Integer
        Public Property RequestDate As Date
        Public Property ApprovalDate As Date
        Public Property ctInventoryTransferRequestStatusID As Integer
        Public Property FamilyID As Integer
        Public Property InventoryTransferRequestProducts As New List(Of InventoryTransferRequestProduct)
        Public Property ApprovalAppUserID As Integer
        Public Property CommentThreadID As Integer?
        Public Property SingleOrMultipleProduct As String
        Public Property ProductTypeID As Integer
        Public Property ParentInventoryTransferRequestID As Integer
        Public Property ctInventoryTransferRequestSubmitToTypeID As Integer
        Public Property FamilyName As String
        Public Property InventoryTransferRequestStatusName As String
        Public Property ToWarehouseID As Integer


        Public Shared Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer?, FromLocationWarehouseId As Integer?, StatusId As Integer?, FamilyID As Integer?, ProductTypeId As Integer?) As List(Of InventoryTransferRequestResult)
            Return DataServicesFactory.GetInventoryDataService().SearchInventoryTransferRequests(ToLocationWarehouseId, FromLocationWarehouseId, StatusId, FamilyID, ProductTypeId)
        End Function

        Public Property FromWarehouse As Warehouse

        ''' <summary>The transfer request of that ID with its product lines and items; Nothing when there is none.</summary>
        Public Shared Function GetInventoryTransferRequest(ID As Integer) As InventoryTransferRequest
            Return DataServicesFactory.GetInventoryDataService().GetInventoryTransferRequest(ID)
        End Function

        ''' <summary>
        ''' Carries the request out: each item approved on its product lines leaves the source warehouse and
        ''' enters the destination one (a stock item held in a warehouse moves with it) and is recorded as
        ''' received; the request is then saved as fulfilled.
        ''' </summary>
        Public Sub Transfer()
            Dim source As New Warehouse With {.ID = FromWarehouseID.GetValueOrDefault()}
            Dim destination As New Warehouse With {.ID = ToWarehouseID}
            For Each line In InventoryTransferRequestProducts
                For Each requestItem In line.InventoryTransferRequestItems.Where(Function(_I) _I.QuantityApproved > 0)
                    source.TransferOut(requestItem.ItemID, requestItem.QuantityApproved, ToWarehouseID)
                    destination.TransferIn(requestItem.ItemID, requestItem.QuantityApproved)
                    requestItem.QuantityReceived = requestItem.QuantityApproved
                    Dim stockItem As Item = Item.GetItem(requestItem.ItemID)
                    If stockItem IsNot Nothing AndAlso stockItem.WarehouseID.HasValue Then
                        stockItem.WarehouseID = ToWarehouseID
                        stockItem.Save()
                    End If
                Next
            Next
            ctInventoryTransferRequestStatusID = InventoryTransferRequestStatus.RequestFulfilled
            Save()
        End Sub

        ''' <summary>Adds the request with its products and items, or updates it when it has an ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataService().SaveInventoryTransferRequest(Me)
        End Sub
    End Class
End Namespace
