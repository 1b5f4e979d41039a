' Wraps one product inventory model record so views can bind to it. Every property reads from or
' writes to the wrapped model, so edits land in the same object that the Model property returns.
' The Product and Warehouse setters raise change notifications; the ID and quantity setters write
' without raising one.
Imports Tormevo.Model

Public Class ProductInventory
    Inherits ViewModelBase

    ''' <summary>
    ''' Starts with a new empty model, so the parameterless constructor still gives an object whose
    ''' properties can be read.
    ''' </summary>
    Private m_ProductInventoryModel As Model.ProductInventory = New Model.ProductInventory

#Region "Constructors"


    Public Sub New()
    End Sub

    Public Sub New(ByVal ProductInventoryModel As Model.ProductInventory)
        ' Keeps the caller's reference, so this wrapper and the caller share one model; passing
        ' Nothing makes every later property access throw.
        m_ProductInventoryModel = ProductInventoryModel
    End Sub

#End Region
    Public ReadOnly Property ID As Integer
        Get
            Return m_ProductInventoryModel.ID
        End Get
    End Property
    Public Property Product As Product
        Get
            ' Builds a new Product wrapper on each read, so two reads return different objects
            ' over the same underlying model.
            Return New Product(m_ProductInventoryModel.Product)
        End Get
        Set(value As Product)
            ' Stores only the model inside the given Product; assigning Nothing throws.
            m_ProductInventoryModel.Product = value.Model
            Me.RaisePropertyChanged("Product")
        End Set
    End Property
    Public Property WarehouseID As Integer
        Get
            Return m_ProductInventoryModel.WarehouseID
        End Get
        Set(value As Integer)
            m_ProductInventoryModel.WarehouseID = value
        End Set
    End Property
    Public Property Warehouse As Model.Warehouse
        Get
            Return m_ProductInventoryModel.Warehouse
        End Get
        Set(value As Model.Warehouse)
            m_ProductInventoryModel.Warehouse = value
            Me.RaisePropertyChanged("Warehouse")
        End Set
    End Property
    Public Property QuantityOnHand As Integer
        Get
            Return m_ProductInventoryModel.QuantityOnHand
        End Get
        Set(value As Integer)
            m_ProductInventoryModel.QuantityOnHand = value
        End Set
    End Property
    Public Property QuantityReserved As Integer
        Get
            Return m_ProductInventoryModel.QuantityReserved
        End Get
        Set(value As Integer)
            m_ProductInventoryModel.QuantityReserved = value
        End Set
    End Property
    Public Property ProductID As Integer
        Get
            Return m_ProductInventoryModel.ProductID
        End Get
        Set(value As Integer)
            m_ProductInventoryModel.ProductID = value
        End Set
    End Property
    ''' <summary>
    ''' Hands out the wrapped instance itself, so changes made through it raise no property
    ''' notifications here.
    ''' </summary>
    Public ReadOnly Property Model As Tormevo.Model.ProductInventory
        Get
            Return m_ProductInventoryModel
        End Get
    End Property
End Class
