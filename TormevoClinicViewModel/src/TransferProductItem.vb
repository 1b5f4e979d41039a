''' <summary>
''' Screen that transfers product items between warehouses for an inventory transfer request;
''' SetReRunSearchFlag asks the request search to run again when it is shown next.
''' </summary>
Public Class TransferProductItem
    Inherits ViewModelBase

    Public Event SetReRunSearchFlag()

    Private m_Request As Model.InventoryTransferRequest
    Private m_FromWarehouseName As String
    Private m_ToWarehouseName As String

    ''' <summary>Opens the transfer of the request of that ID.</summary>
    Public Sub New(ByVal InventoryTransferRequestID As Integer)
        Me.InventoryTransferRequestID = InventoryTransferRequestID
        If MessageBoxVM Is Nothing Then MessageBoxVM = New MessageBoxVM
        LoadRequest()
    End Sub

    ''' <summary>The transfer request's ID.</summary>
    Public ReadOnly Property InventoryTransferRequestID As Integer

    ''' <summary>The transfer request, with its product lines and the items approved on them.</summary>
    Public Property Request As Model.InventoryTransferRequest
        Get
            Return m_Request
        End Get
        Private Set(value As Model.InventoryTransferRequest)
            m_Request = value
            RaisePropertyChanged("Request", "ProductLines", "Items", "IsTransferred")
        End Set
    End Property

    ''' <summary>The product lines of the request, each with its product.</summary>
    Public ReadOnly Property ProductLines As List(Of Model.InventoryTransferRequestProduct)
        Get
            Return If(m_Request Is Nothing, New List(Of Model.InventoryTransferRequestProduct), m_Request.InventoryTransferRequestProducts)
        End Get
    End Property

    ''' <summary>The items the transfer moves (with the quantities approved and received).</summary>
    Public ReadOnly Property Items As List(Of Model.InventoryTransferRequestItem)
        Get
            Return ProductLines.SelectMany(Function(_L) _L.InventoryTransferRequestItems).ToList()
        End Get
    End Property

    Public Property FromWarehouseName As String
        Get
            Return m_FromWarehouseName
        End Get
        Set(value As String)
            m_FromWarehouseName = value
            RaisePropertyChanged("FromWarehouseName")
        End Set
    End Property

    Public Property ToWarehouseName As String
        Get
            Return m_ToWarehouseName
        End Get
        Set(value As String)
            m_ToWarehouseName = value
            RaisePropertyChanged("ToWarehouseName")
        End Set
    End Property

    ''' <summary>The request has been carried out (fulfilled).</summary>
    Public ReadOnly Property IsTransferred As Boolean
        Get
            Return m_Request IsNot Nothing AndAlso m_Request.ctInventoryTransferRequestStatusID = Model.InventoryTransferRequestStatus.RequestFulfilled
        End Get
    End Property

    ''' <summary>Moves the approved items from the source warehouse to the destination one.</summary>
    Public ReadOnly Property TransferCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnTransfer, Function() Not PageIsReadOnly AndAlso m_Request IsNot Nothing AndAlso Not IsTransferred AndAlso Items.Any(Function(_I) _I.QuantityApproved > 0))
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(param) EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing))
        End Get
    End Property

    Private Sub LoadRequest()
        Request = Model.InventoryTransferRequest.GetInventoryTransferRequest(InventoryTransferRequestID)
        If m_Request Is Nothing Then
            AddValidationError("Request", "The inventory transfer request was not found.")
            Return
        End If
        For Each line In m_Request.InventoryTransferRequestProducts.Where(Function(_L) _L.Product Is Nothing)
            line.Product = Model.Product.GetProduct(line.ProductID)
        Next
        Dim source = If(m_Request.FromWarehouseID.HasValue, Model.Warehouse.GetWarehouse(m_Request.FromWarehouseID.Value), Nothing)
        Dim destination = Model.Warehouse.GetWarehouse(m_Request.ToWarehouseID)
        FromWarehouseName = If(source Is Nothing, CStr(m_Request.FromWarehouseID.GetValueOrDefault()), source.Name)
        ToWarehouseName = If(destination Is Nothing, CStr(m_Request.ToWarehouseID), destination.Name)
    End Sub

    Private Sub OnTransfer(ByVal param As Object)
        ClearAllValidationErrors()
        Try
            m_Request.Transfer()
        Catch ex As Framework.Exceptions.InsufficientOnHandInventoryException
            AddValidationError("Request", "The source warehouse does not hold enough of the items to transfer.")
            IsValidationErrorSummaryVisible = True
            Return
        End Try
        RaiseEvent SetReRunSearchFlag()
        LoadRequest()
        PostStatusMessage("The product items were transferred.")
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
End Class
