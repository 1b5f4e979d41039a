''' <summary>
''' Wraps one product inventory item search row for binding, passing almost every property straight
''' through to a Model.ProductInventoryItemSearchResult. Depending on the constructor used, an
''' instance is attached either to a parent ProductInventorySearchResult or to a ReturnProductItem,
''' and its two checkbox setters report the item back to that owner. The base class gets its own
''' search result model, produced from the same item. Editing QuantityToModify publishes an
''' aggregator event, and the product record is fetched lazily on first use.
''' </summary>
Public Class ProductInventoryItemSearchResult
    Inherits ProductInventorySearchResult

    ''' <summary>
    ''' Leaves both owners unset and keeps the empty model from the field initializer, so neither
    ''' checkbox setter can be used until Parent or ReturnProductItem is assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal ProductInventoryItemSearchResultModel As Model.ProductInventoryItemSearchResult, ByVal Parent As ProductInventorySearchResult)
        Me.Parent = Parent
        m_ProductInventoryItemSearchResultModel = ProductInventoryItemSearchResultModel
        ' Gives the base class a search result model produced from the item model, so the base
        ' properties describe the same row.
        Me.ProductInventorySearchResultModel = ProductInventoryItemSearchResultModel.CreateProductInventorySearchResultFromMe
    End Sub

    ''' <summary>
    ''' Sets ReturnProductItem instead of Parent, so IsIssuedProductItemChecked works on instances
    ''' built here, while IsProductItemChecked needs Parent to be set separately.
    ''' </summary>
    Public Sub New(ByVal ProductInventoryItemSearchResultModel As Model.ProductInventoryItemSearchResult, ByVal ReturnProductItem As ReturnProductItem)
        Me.ReturnProductItem = ReturnProductItem
        m_ProductInventoryItemSearchResultModel = ProductInventoryItemSearchResultModel
        Me.ProductInventorySearchResultModel = ProductInventoryItemSearchResultModel.CreateProductInventorySearchResultFromMe
    End Sub

#Region "Private Member Variables"
    Private m_ProductInventoryItemSearchResultModel As New Model.ProductInventoryItemSearchResult
    Private m_QuantityToModify As Nullable(Of Integer)
    Private m_IsInEditRange As Boolean
    Private m_IsIssuedProductItemChecked As Boolean
    Private m_Parent As ProductInventorySearchResult
    Private m_RetrunProductItem As ReturnProductItem
#End Region

#Region "Properties"
    ''' <summary>
    ''' The quantity is held only in this object, not in the wrapped model.
    ''' </summary>
    Public Property QuantityToModify() As Nullable(Of Integer)
        Get
            Return Me.m_QuantityToModify
        End Get
        Set(ByVal value As Nullable(Of Integer))
            Me.m_QuantityToModify = value
            ' Published on every assignment, even when the value is unchanged, and before the
            ' PropertyChanged notification for this property.
            EventAggregatorservice.EventService.GetEvent(Of PIItemSearchResultQuantityModifiedEvent).Publish(True)
            RaisePropertyChanged("QuantityToModify")
        End Set
    End Property

    Public Property IsInEditRange() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            m_IsInEditRange = value
        End Set
    End Property

    ''' <summary>
    ''' Apart from QuantityToModify and the two checkbox properties, this is the only property here
    ''' that raises PropertyChanged. The others update silently, so bound controls do not refresh
    ''' when code changes them.
    ''' </summary>
    Public Property WarehouseItemInventoryStatus_ID() As String
        Get
            Return m_ProductInventoryItemSearchResultModel.WarehouseItemInventoryStatus_ID
        End Get
        Set(ByVal value As String)
            m_ProductInventoryItemSearchResultModel.WarehouseItemInventoryStatus_ID = value
            RaisePropertyChanged("WarehouseItemInventoryStatus_ID")
        End Set
    End Property

    Public Property ItemID() As Integer
        Get
            Return m_ProductInventoryItemSearchResultModel.ItemID
        End Get
        Set(ByVal value As Integer)
            m_ProductInventoryItemSearchResultModel.ItemID = value
        End Set
    End Property

    Public Property ItemName() As String
        Get
            Return m_ProductInventoryItemSearchResultModel.ItemName
        End Get
        Set(ByVal value As String)
            m_ProductInventoryItemSearchResultModel.ItemName = value
        End Set
    End Property

    Public Property WICSerialNumber() As String
        Get
            Return m_ProductInventoryItemSearchResultModel.WICSerialNumber
        End Get
        Set(ByVal value As String)
            m_ProductInventoryItemSearchResultModel.WICSerialNumber = value
        End Set
    End Property

    Public Property ManufacturerSerialNumber() As String
        Get
            Return m_ProductInventoryItemSearchResultModel.ManufacturerSerialNumber
        End Get
        Set(ByVal Value As String)
            m_ProductInventoryItemSearchResultModel.ManufacturerSerialNumber = Value
        End Set
    End Property

    Public Property ManufacturerExpirationDate() As Nullable(Of Date)
        Get
            Return m_ProductInventoryItemSearchResultModel.ManufacturerExpirationDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            m_ProductInventoryItemSearchResultModel.ManufacturerExpirationDate = value
        End Set
    End Property

    Public Property InventoryStatusID() As Integer
        Get
            Return m_ProductInventoryItemSearchResultModel.InventoryStatusID
        End Get
        Set(ByVal value As Integer)
            m_ProductInventoryItemSearchResultModel.InventoryStatusID = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the name comes from the model, and no notification is raised for it when
    ''' InventoryStatusID is set.
    ''' </summary>
    Public ReadOnly Property InventoryStatusName() As String
        Get
            Return m_ProductInventoryItemSearchResultModel.InventoryStatusName
        End Get
    End Property

    Public Property InventoryStatusDate() As Date
        Get
            Return m_ProductInventoryItemSearchResultModel.InventoryStatusDate
        End Get
        Set(ByVal value As Date)
            m_ProductInventoryItemSearchResultModel.InventoryStatusDate = value
        End Set
    End Property

    Public Property InventoryStatusQuantity() As Integer
        Get
            Return m_ProductInventoryItemSearchResultModel.InventoryStatusQuantity
        End Get
        Set(ByVal value As Integer)
            m_ProductInventoryItemSearchResultModel.InventoryStatusQuantity = value
        End Set
    End Property

    Public ReadOnly Property ProductInventoryItemSearchResultModel As Model.ProductInventoryItemSearchResult
        Get
            Return Me.m_ProductInventoryItemSearchResultModel
        End Get
    End Property

    Public Property IsProductItemChecked As Boolean
        Get
            Return Me.m_ProductInventoryItemSearchResultModel.IsProductItemChecked
        End Get
        Set(ByVal value As Boolean)
            ' The model is written first, and the value passed to the parent is read back from it,
            ' so the parent sees the state just stored. IsSelected is also announced so that
            ' bindings on that name re-read.
            m_ProductInventoryItemSearchResultModel.IsProductItemChecked = value
            Parent.AddOrRemoveCheckedProductItem(Me, IsProductItemChecked)
            RaisePropertyChanged("IsProductItemChecked")
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    Public Property IsIssuedProductItemChecked() As Boolean
        Get
            Return Me.m_IsIssuedProductItemChecked
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsIssuedProductItemChecked = value
            ' Needs ReturnProductItem, which only the second constructor sets; unlike
            ' IsProductItemChecked, this state is kept in this object rather than in the model.
            Me.ReturnProductItem.AddOrRemoveCheckedProductItem(Me)
            RaisePropertyChanged("IsIssuedProductItemChecked")
        End Set

    End Property

    Public Property ProductIssuanceID() As Nullable(Of Integer)
        Get
            Return Me.m_ProductInventoryItemSearchResultModel.ProductIssuanceID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            Me.m_ProductInventoryItemSearchResultModel.ProductIssuanceID = value
        End Set
    End Property

    Public Property ItemQuantityIssued() As Integer
        Get
            Return Me.m_ProductInventoryItemSearchResultModel.ItemQuantityIssued
        End Get
        Set(ByVal value As Integer)
            Me.m_ProductInventoryItemSearchResultModel.ItemQuantityIssued = value
        End Set
    End Property

    Public Property ExpectedReturnDate() As Nullable(Of Date)
        Get
            Return Me.m_ProductInventoryItemSearchResultModel.ExpectedReturnDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me.m_ProductInventoryItemSearchResultModel.ExpectedReturnDate = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the first constructor; IsProductItemChecked calls into it, so it must not be Nothing
    ''' when that setter runs.
    ''' </summary>
    Public Property Parent As ProductInventorySearchResult
        Get
            Return Me.m_Parent
        End Get
        Set(ByVal value As ProductInventorySearchResult)
            Me.m_Parent = value
        End Set
    End Property

    Public Property ReturnProductItem As ReturnProductItem
        Get
            Return Me.m_RetrunProductItem
        End Get
        Set(ByVal value As ReturnProductItem)
            Me.m_RetrunProductItem = value
        End Set
    End Property

    Private m_ProductModel As Model.Product
    Public ReadOnly Property ProductModel As Model.Product
        Get
            ' The product is loaded on first read and cached. A ProductID of 0 or below skips the
            ' lookup and returns Nothing, and a lookup that yields Nothing is tried again on the
            ' next read.
            If m_ProductModel Is Nothing AndAlso Me.m_ProductInventoryItemSearchResultModel.ProductID > 0 Then
                m_ProductModel = Model.Product.GetProduct(Me.m_ProductInventoryItemSearchResultModel.ProductID)
            End If
            Return m_ProductModel
        End Get
    End Property
#End Region


End Class
