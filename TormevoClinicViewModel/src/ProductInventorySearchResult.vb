' Exposes one inventory search result to the view and publishes selection changes through the
' application's event aggregator. PISearchResultSelectionChanged is a composite presentation event
' that carries a PISearchResultSelectionEventData payload, which names the product and warehouse
' plus the new selection state. Setting IsSelected updates local state, notifies bindings and then
' publishes that event, while SetSelected changes the state and notifies without publishing. Items
' wraps each child item model in a ProductInventoryItemSearchResult that points back to this
' object. Those child wrappers can call AddOrRemoveCheckedProductItem, which forwards to the
' SearchProductInventory view model passed in at construction.
Imports Tormevo.Model

''' <summary>
''' Identifies a row by its product and warehouse pair, because this payload does not carry the
''' row's own ID.
''' </summary>
Public Class PISearchResultSelectionEventData
    Public ProductID As Integer
    Public WarehouseID As Integer
    Public IsSelected As Boolean
End Class

Public Class PISearchResultSelectionChanged
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of PISearchResultSelectionEventData)
End Class

Public Class ProductInventorySearchResult
    Inherits ViewModelBase
    Private m_ProductInventorySearchResultModel As Model.ProductInventorySearchResult = New Model.ProductInventorySearchResult
    ''' <summary>
    ''' Set only by the constructor that takes a SearchProductInventory. With any other constructor
    ''' it stays Nothing, and AddOrRemoveCheckedProductItem then throws.
    ''' </summary>
    Private m_SearchProductInventoryVM As SearchProductInventory
    ''' <summary>
    ''' Set only by the constructor that takes a ReturnProductItem, and otherwise stays Nothing.
    ''' </summary>
    Private m_ReturnProductItemVM As ReturnProductItem
    ''' <summary>
    ''' Selection is held in this wrapper, not in the model, so replacing the model does not clear
    ''' it.
    ''' </summary>
    Private m_IsSelected As Boolean

    Public Sub New()
    End Sub
    Public Sub New(ByVal ProductInventorySearchResultModel As Model.ProductInventorySearchResult)
        m_ProductInventorySearchResultModel = ProductInventorySearchResultModel
    End Sub
    Public Sub New(ByVal ProductInventorySearchResultModel As Model.ProductInventorySearchResult, ByVal SearchProductInventoryVM As SearchProductInventory)
        m_ProductInventorySearchResultModel = ProductInventorySearchResultModel
        m_SearchProductInventoryVM = SearchProductInventoryVM
    End Sub
    Public Sub New(ByVal ProductInventorySearchResultModel As Model.ProductInventorySearchResult, ByVal ReturnProductItemVM As ReturnProductItem)
        m_ProductInventorySearchResultModel = ProductInventorySearchResultModel
        m_ReturnProductItemVM = ReturnProductItemVM
    End Sub
    Public ReadOnly Property ID As Integer
        Get
            Return m_ProductInventorySearchResultModel.ID
        End Get
    End Property
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            ' The field is set and bindings are notified before publishing, so subscribers read
            ' the new state. The event is published even when the value is unchanged.
            m_IsSelected = value
            Me.RaisePropertyChanged("IsSelected")

            Dim data As PISearchResultSelectionEventData = New PISearchResultSelectionEventData
            data.ProductID = Me.ProductID
            data.WarehouseID = Me.WarehouseID
            data.IsSelected = value

            EventAggregatorservice.EventService.GetEvent(Of PISearchResultSelectionChanged).Publish(data)
        End Set
    End Property
    ''' <summary>
    ''' Changes the selection and refreshes bindings without publishing
    ''' PISearchResultSelectionChanged, so code inside the assembly can sync a row's state without
    ''' raising a new event.
    ''' </summary>
    Protected Friend Sub SetSelected(ByVal selected As Boolean)
        m_IsSelected = selected
        Me.RaisePropertyChanged("IsSelected")
    End Sub
    Public Property ProductProductTypeIsSerialized() As Boolean
        Get
            Return m_ProductInventorySearchResultModel.ProductProductTypeIsSerialized
        End Get
        Set(value As Boolean)
            m_ProductInventorySearchResultModel.ProductProductTypeIsSerialized = value
        End Set
    End Property
    Public Property ProductProductTypeName() As String
        Get
            Return m_ProductInventorySearchResultModel.ProductProductTypeName
        End Get
        Set(value As String)
            m_ProductInventorySearchResultModel.ProductProductTypeName = value
        End Set
    End Property
    Public Property ProductName() As String
        Get
            Return m_ProductInventorySearchResultModel.ProductName
        End Get
        Set(value As String)
            m_ProductInventorySearchResultModel.ProductName = value
        End Set
    End Property
    Public Property ProductManufacturerModel() As String
        Get
            Return m_ProductInventorySearchResultModel.ProductManufacturerModel
        End Get
        Set(value As String)
            m_ProductInventorySearchResultModel.ProductManufacturerModel = value
        End Set
    End Property
    Public Property WarehouseID As Integer
        Get
            Return m_ProductInventorySearchResultModel.WarehouseID
        End Get
        Set(value As Integer)
            m_ProductInventorySearchResultModel.WarehouseID = value
        End Set
    End Property
    Public Property QuantityOnHand As Integer
        Get
            Return m_ProductInventorySearchResultModel.QuantityOnHand
        End Get
        Set(value As Integer)
            m_ProductInventorySearchResultModel.QuantityOnHand = value
        End Set
    End Property
    Public Property QuantityOnOrder As Integer
        Get
            Return m_ProductInventorySearchResultModel.QuantityOnOrder
        End Get
        Set(value As Integer)
            m_ProductInventorySearchResultModel.QuantityOnOrder = value
        End Set
    End Property
    Public Property ReorderPoint As Integer
        Get
            Return m_ProductInventorySearchResultModel.ReorderPoint
        End Get
        Set(value As Integer)
            m_ProductInventorySearchResultModel.ReorderPoint = value
        End Set
    End Property
    Public Property QuantityReserved As Integer
        Get
            Return m_ProductInventorySearchResultModel.QuantityReserved
        End Get
        Set(value As Integer)
            m_ProductInventorySearchResultModel.QuantityReserved = value
        End Set
    End Property
    Public Property ProductID As Integer
        Get
            Return m_ProductInventorySearchResultModel.ProductID
        End Get
        Set(value As Integer)
            m_ProductInventorySearchResultModel.ProductID = value
        End Set
    End Property
    Public ReadOnly Property LocationName As String
        Get
            Return m_ProductInventorySearchResultModel.LocationName
        End Get
    End Property
    Public Property Items As List(Of ProductInventoryItemSearchResult)
        Get
            ' A missing model, a missing list and an empty list all return Nothing instead of an
            ' empty list.
            If m_ProductInventorySearchResultModel IsNot Nothing AndAlso _
                m_ProductInventorySearchResultModel.ItemSearchResults IsNot Nothing AndAlso _
                m_ProductInventorySearchResultModel.ItemSearchResults.Count > 0 Then
                ' Creates new wrappers on every read, each given Me as its parent, so state kept
                ' only in an earlier wrapper is not carried into the next read.
                Return m_ProductInventorySearchResultModel.ItemSearchResults.ConvertAll(Of ProductInventoryItemSearchResult)(Function(x) New ProductInventoryItemSearchResult(x, Me))
            Else
                Return Nothing
            End If

        End Get
        Set(value As List(Of ProductInventoryItemSearchResult))
            ' Stores the model behind each wrapper, so the new list shares item models with the
            ' wrappers passed in. Assigning Nothing throws.
            m_ProductInventorySearchResultModel.ItemSearchResults = value.ToList.ConvertAll(Of Model.ProductInventoryItemSearchResult)(Function(x) x.ProductInventoryItemSearchResultModel)
            Me.RaisePropertyChanged("Items")
        End Set
    End Property
    Public Property ProductInventorySearchResultModel As Model.ProductInventorySearchResult
        Get
            Return m_ProductInventorySearchResultModel
        End Get
        Set(value As Model.ProductInventorySearchResult)
            ' Swaps the model without raising any property notification, so bound values stay
            ' stale until something else refreshes them.
            m_ProductInventorySearchResultModel = value
        End Set
    End Property
    Public Sub AddOrRemoveCheckedProductItem(ByVal ProductInventoryItemSearchResult As ProductInventoryItemSearchResult, ByVal IsChecked As Boolean)
        m_SearchProductInventoryVM.AddOrRemoveSelectedProductItem(ProductInventoryItemSearchResult, IsChecked)
    End Sub
    Public ReadOnly Property IsSerialized As String
        Get
            ' For example, True gives "Yes", and False gives "No".
            Return If(ProductProductTypeIsSerialized = True, "Yes", "No")
        End Get
    End Property
    Public Sub GetItems(ByVal SelectedSearchInventoryStatusID As Integer?)
        ' The status ID, including Nothing, goes to the model unchanged. Raising "Items"
        ' afterwards makes bindings read again and build new wrappers over the refreshed list.
        m_ProductInventorySearchResultModel.GetItems(SelectedSearchInventoryStatusID)
        Me.RaisePropertyChanged("Items")
    End Sub

End Class
