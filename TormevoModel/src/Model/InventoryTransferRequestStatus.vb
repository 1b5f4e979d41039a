Namespace Tormevo.Model

    ''' <summary>
    ''' The statuses of an inventory transfer request (ctInventoryTransferRequestStatusID), each with the
    ''' text the request screens show (its StringValue). A new request is 1 and an approved one 2, as
    ''' InventoryTransferRequestStatusEnum has them.
    ''' </summary>
    Public Enum InventoryTransferRequestStatus
        <Framework.Attributes.StringEnumValue("Request New")> RequestNew = 1
        <Framework.Attributes.StringEnumValue("Approved")> Approved = InventoryTransferRequestStatusEnum.Approved
        <Framework.Attributes.StringEnumValue("Request Sent")> RequestSent = 3
        <Framework.Attributes.StringEnumValue("Request Fulfilled")> RequestFulfilled = 4
        <Framework.Attributes.StringEnumValue("Request Closed")> RequestClosed = 5
    End Enum

End Namespace
