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


        Public Shared Function SearchInventoryTransferRequests(ToLocationWarehouseId As Integer?, FromLocationWarehouseId As Integer?, StatusId As Integer?, Arg3 As Integer?, ProductTypeId As Integer?) As List(Of InventoryTransferRequestResult)
            Return DataServicesFactory.GetInventoryDataService().SearchInventoryTransferRequests(ToLocationWarehouseId, FromLocationWarehouseId, StatusId, Arg3, ProductTypeId)
        End Function

        Public Property FromWarehouse As Warehouse

        ''' <summary>Adds the request with its products and items, or updates it when it has an ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataService().SaveInventoryTransferRequest(Me)
        End Sub
    End Class
End Namespace
