' Wraps the product type, item and product data models in view-model classes that a user interface
' can bind to. Nearly every property reads and writes straight through to one private model
' object, so the wrapper holds almost no state of its own and edits go directly into that model. A
' Product hands out fresh ProductType and ManufacturerVM wrappers around its model's nested
' objects on each read. Product also copies its model into another product, saves through the
' model, and turns the model's lookup and search results into lists of wrappers.
Imports Tormevo.Model


Public Class ProductType
    Inherits ViewModelBase
#Region "Declarations"
    ''' <summary>
    ''' The wrapped model starts as a new empty instance, so an object made with the parameterless
    ''' constructor can be filled in through its properties.
    ''' </summary>
    Private m_ProductTypeModel As New Model.ProductType
#End Region
#Region "Constructor"

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' This replaces the default model with the one given, so the wrapper and the caller share that
    ''' object. Passing Nothing leaves no model, and any later property access then throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal ProductTypeModel As Model.ProductType)

        m_ProductTypeModel = ProductTypeModel

    End Sub
#End Region
#Region "Object Properties"

    ''' <summary>
    ''' ID is read-only here, so it can change only on the model itself, for example when the model
    ''' gets it from storage.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return m_ProductTypeModel.ID
        End Get

    End Property

    ''' <summary>
    ''' ProductType DisplayOrder property.
    ''' </summary>
    ''' <value>Integer value.</value>
    ''' <returns>Integer value.</returns>
    Public Property DisplayOrder() As Integer
        Get
            Return m_ProductTypeModel.DisplayOrder
        End Get
        Set(ByVal value As Integer)
            m_ProductTypeModel.DisplayOrder = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType Name property.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <returns>String value.</returns>
    Public Property Name() As String
        Get
            Return (m_ProductTypeModel.Name)
        End Get
        Set(ByVal value As String)
            m_ProductTypeModel.Name = value
        End Set
    End Property


    ''' <summary>
    ''' ProductType TypeIdentifier property.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <returns>String value.</returns>
    Public Property TypeIdentifier() As String
        Get
            Return m_ProductTypeModel.TypeIdentifier
        End Get
        Set(ByVal value As String)
            m_ProductTypeModel.TypeIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType IsSerialized property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property IsSerialized() As Boolean
        Get
            Return m_ProductTypeModel.IsSerialized
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.IsSerialized = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType IsSystem property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property IsSystem() As Boolean
        Get
            Return m_ProductTypeModel.IsSystem
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.IsSystem = value
        End Set
    End Property
    ''' <summary>
    ''' ProductType CanExpire property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property CanExpire() As Boolean
        Get
            Return m_ProductTypeModel.CanExpire
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.CanExpire = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType IsMaintenanceRequired property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property IsMaintenanceRequired() As Boolean
        Get
            Return m_ProductTypeModel.IsMaintenanceRequired
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.IsMaintenanceRequired = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType IsReorderThresholdRequired property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property IsReorderThresholdRequired() As Boolean
        Get
            Return m_ProductTypeModel.IsReorderThresholdRequired
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.IsReorderThresholdRequired = value
        End Set
    End Property


    ''' <summary>
    ''' ProductType IsIssuetoWicParticipant property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property IsIssuetoWicParticipant() As Boolean
        Get
            Return m_ProductTypeModel.IsIssueToWicParticipant
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.IsIssueToWicParticipant = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType IsActive property.
    ''' </summary>
    ''' <value>Boolean value.</value>
    ''' <returns>Boolean value.</returns>
    Public Property IsActive() As Boolean
        Get
            Return m_ProductTypeModel.IsActive
        End Get
        Set(ByVal value As Boolean)
            m_ProductTypeModel.IsActive = value
        End Set
    End Property

    ''' <summary>
    ''' ProductType Notes property.
    ''' </summary>
    ''' <value>String value.</value>
    ''' <returns>String value.</returns>
    Public Property Notes() As String
        Get
            Return (m_ProductTypeModel.Notes)
        End Get
        Set(ByVal value As String)
            m_ProductTypeModel.Notes = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This returns the wrapped instance itself, not a copy. Product.ProductType's setter stores
    ''' this object into the product's model.
    ''' </summary>
    Public ReadOnly Property Model() As Model.ProductType

        Get
            Return m_ProductTypeModel
        End Get

    End Property
End Class

Public Class Item
    Inherits ViewModelBase

#Region "Declarations"
    Private m_ItemModel As New Model.Item
#End Region
#Region "Constructor"

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' As with ProductType, the given model is shared rather than copied, and passing Nothing makes
    ''' later property access fail.
    ''' </summary>
    Public Sub New(ByVal ItemModel As Model.Item)

        m_ItemModel = ItemModel

    End Sub
#End Region

#Region "Object Properties"

    ''' <summary>
    ''' Unlike ProductType and Product, Item lets callers set its ID through the wrapper.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ItemModel.ID
        End Get
        Set(ByVal value As Integer)
            m_ItemModel.ID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_ItemModel.Name
        End Get
        Set(ByVal value As String)
            m_ItemModel.Name = value
        End Set
    End Property

    Public Property ProductID() As Integer
        Get
            Return m_ItemModel.ProductID
        End Get
        Set(ByVal value As Integer)
            m_ItemModel.ProductID = value
        End Set
    End Property

    Public Property WICSerialNumber() As String
        Get
            Return m_ItemModel.WICSerialNumber
        End Get
        Set(ByVal value As String)
            m_ItemModel.WICSerialNumber = value
        End Set
    End Property

    Public Property ManufacturerSerialNumber() As String
        Get
            Return m_ItemModel.ManufacturerSerialNumber
        End Get
        Set(ByVal value As String)
            m_ItemModel.ManufacturerSerialNumber = value
        End Set
    End Property


    Public Property ManufacturerBatchInformation() As String
        Get
            Return m_ItemModel.ManufacturerBatchInformation
        End Get
        Set(ByVal value As String)
            m_ItemModel.ManufacturerBatchInformation = value
        End Set
    End Property

    ''' <summary>
    ''' The date is nullable, so Nothing means the item has no expiration date. It is passed through
    ''' unchanged in both directions.
    ''' </summary>
    Public Property ManufacturerExpirationDate() As Date?
        Get
            Return m_ItemModel.ManufacturerExpirationDate
        End Get
        Set(ByVal value As Date?)
            m_ItemModel.ManufacturerExpirationDate = value
        End Set
    End Property
#End Region
    Public ReadOnly Property Model() As Model.Item

        Get
            Return m_ItemModel
        End Get

    End Property
End Class


Public Class Product
    Inherits ViewModelBase

#Region "Declarations"
    ''' <summary>
    ''' The model starts empty for the parameterless constructor and is replaced when a model is
    ''' passed in.
    ''' </summary>
    Private m_ProductModel As New Model.Product
    ''' <summary>
    ''' The selection flag exists only in the view model. It is not part of the model, so Save and
    ''' CopyTo do not carry it.
    ''' </summary>
    Private m_IsProductSelected As Boolean
#End Region


#Region "Constructor"
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' The product and the caller now share one model, so edits made through either one are visible
    ''' through the other.
    ''' </summary>
    Public Sub New(ByVal ProductModel As Model.Product)

        m_ProductModel = ProductModel

    End Sub
#End Region

#Region "Object Properties"

    Public ReadOnly Property ID() As Integer
        Get
            Return m_ProductModel.ID
        End Get
    End Property

    Public Property Notes() As String
        Get
            Return m_ProductModel.Notes
        End Get
        Set(ByVal value As String)
            m_ProductModel.Notes = value
        End Set
    End Property


    Public Property MCHItemID() As String
        Get
            Return m_ProductModel.MCHItemID
        End Get
        Set(ByVal value As String)
            m_ProductModel.MCHItemID = value

        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return m_ProductModel.Active
        End Get
        Set(ByVal value As Boolean)
            m_ProductModel.Active = value

        End Set
    End Property

    Public Property ReorderPoint() As Integer
        Get
            Return m_ProductModel.ReorderPoint
        End Get
        Set(ByVal value As Integer)
            m_ProductModel.ReorderPoint = value

        End Set
    End Property

    Public Property LeadTime() As Integer
        Get
            Return m_ProductModel.LeadTime
        End Get
        Set(ByVal value As Integer)
            m_ProductModel.LeadTime = value

        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new wrapper around the model's current product type, so two reads give
    ''' different wrapper objects over the same model. For example, product.ProductType.Name = "x"
    ''' still changes m_ProductModel.ProductType.Name.
    ''' </summary>
    Public Property ProductType() As ProductType
        Get
            Return New ProductType(m_ProductModel.ProductType)
        End Get
        Set(ByVal value As ProductType)
            ' Only the wrapped model is stored, not the wrapper. A value of Nothing throws here
            ' because its Model is read.
            m_ProductModel.ProductType = value.Model
        End Set
    End Property

    ''' <summary>
    ''' In the code shown, setting this ID does not change the ProductType object, and setting
    ''' ProductType does not change this ID. Keeping the two in step is left to the caller or the
    ''' model.
    ''' </summary>
    Public Property ProductTypeID() As Integer
        Get
            Return m_ProductModel.ProductTypeID
        End Get
        Set(ByVal value As Integer)
            m_ProductModel.ProductTypeID = value

        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_ProductModel.Name
        End Get
        Set(ByVal value As String)
            m_ProductModel.Name = value

        End Set
    End Property


    ''' <summary>
    ''' The ID is nullable, so a product can have no manufacturer.
    ''' </summary>
    Public Property ManufacturerID() As Integer?
        Get
            Return m_ProductModel.ManufacturerID
        End Get
        Set(ByVal value As Integer?)
            m_ProductModel.ManufacturerID = value

        End Set
    End Property

    ''' <summary>
    ''' A new ManufacturerVM is built on every read around whatever the model holds at that moment,
    ''' so there is no setter to keep in sync.
    ''' </summary>
    Public ReadOnly Property Manufacturer() As ManufacturerVM
        Get
            Return New ManufacturerVM(m_ProductModel.Manufacturer)
        End Get

    End Property

    Public Property ManufacturerModel() As String
        Get
            Return m_ProductModel.ManufacturerModel
        End Get
        Set(ByVal value As String)
            m_ProductModel.ManufacturerModel = value

        End Set
    End Property


#End Region

    ''' <summary>
    ''' Hands out the shared model, which CopyTo uses as the target of its writes.
    ''' </summary>
    Public ReadOnly Property Model() As Model.Product

        Get
            Return m_ProductModel
        End Get

    End Property

    ''' <summary>
    ''' This setter raises the PropertyChanged notification, which none of the model-backed setters
    ''' in this code do.
    ''' </summary>
    Public Property IsProductSelected() As Boolean
        Get
            Return m_IsProductSelected
        End Get
        Set(value As Boolean)
            m_IsProductSelected = value
            RaisePropertyChanged("IsProductSelected")
        End Set
    End Property

    Public Property CAPWarehouseID As String
        Get
            Return m_ProductModel.CAPWarehouseID
        End Get
        Set(value As String)
            m_ProductModel.CAPWarehouseID = value
        End Set
    End Property

    ''' <summary>Copies every value of this product's model, the ID too, into the target's model.</summary>
    Public Sub CopyTo(Target As Product)
        ' Reflection walks every public property declared on or inherited by Model.Product, so
        ' properties added to the model later are copied without changes here.
        For Each p In GetType(Tormevo.Model.Product).GetProperties()
            ' Read-only properties are skipped because they cannot be set. Indexed properties are
            ' skipped because GetValue and SetValue would need index arguments. Values of
            ' reference types are assigned as the same reference, so nested objects end up shared
            ' by both models rather than cloned.
            If p.CanWrite AndAlso p.GetIndexParameters().Length = 0 Then p.SetValue(Target.Model, p.GetValue(m_ProductModel))
        Next
    End Sub

    ''' <summary>
    ''' Only the model is persisted. State held in the view model alone, such as IsProductSelected,
    ''' is not saved.
    ''' </summary>
    Public Sub Save()
        m_ProductModel.Save()
    End Sub

    Public Shared Function GetProduct(ProductID As Integer) As Product
        Dim found = Tormevo.Model.Product.GetProduct(ProductID)
        ' A missing product gives Nothing rather than a wrapper around Nothing, so callers should
        ' test the result before using it.
        Return If(found Is Nothing, Nothing, New Product(found))
    End Function

    Public Shared Function GetProducts(ProductTypeID As Integer) As List(Of Product)
        ' ToList fills the whole list at once, with one new wrapper for each model the lookup
        ' returns.
        Return Tormevo.Model.Product.GetProducts(ProductTypeID).Select(Function(p) New Product(p)).ToList()
    End Function

    ''' <summary>The products of the ID (when given), the name (when not empty) and the types (when given).</summary>
    Public Shared Function SearchProducts(ProductID As Integer?, Name As String, ProductTypeIDs As List(Of Integer)) As List(Of Product)
        ' The filters go to the model unchanged, and each match is wrapped in the same way as in
        ' GetProducts.
        Return Tormevo.Model.Product.SearchProducts(ProductID, Name, ProductTypeIDs).Select(Function(p) New Product(p)).ToList()
    End Function


End Class
