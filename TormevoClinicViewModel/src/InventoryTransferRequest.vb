' Wraps a Tormevo.Model.InventoryTransferRequest so that views can bind to its values; every
' property reads from or writes straight to that one model instance, and this class keeps no
' values of its own. A caller either builds an empty wrapper, which starts with a fresh model, or
' wraps an existing model. After editing through the properties, the caller gets the same instance
' back through Model to save it. None of the setters calls anything inherited from ViewModelBase,
' so changing a value here sends no change notification.
Imports Tormevo.Model

Public Class InventoryTransferRequest
    Inherits ViewModelBase

    ''' <summary>
    ''' Starts as a new model so the parameterless constructor yields a usable wrapper whose getters
    ''' do not fail. The second constructor replaces this instance.
    ''' </summary>
    Dim m_InventoryTransferRequestModel As New Tormevo.Model.InventoryTransferRequest

    Sub New()

    End Sub

    ''' <summary>
    ''' Keeps the caller's reference rather than a copy, so edits made through this wrapper show up
    ''' in the caller's object and the reverse. If Nothing is passed, the field is Nothing and every
    ''' property access throws a NullReferenceException.
    ''' </summary>
    Sub New(InventoryTransferRequestModel As Tormevo.Model.InventoryTransferRequest)
        m_InventoryTransferRequestModel = InventoryTransferRequestModel
    End Sub

    ''' <summary>
    ''' Has no setter, so the wrapper never changes the key. The value is whatever the model holds,
    ''' and a freshly constructed model gives its default.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return m_InventoryTransferRequestModel.ID
        End Get
    End Property

    ''' <summary>
    ''' Nullable, unlike ToWarehouseID, so a request may have no source warehouse while it must
    ''' always carry a destination.
    ''' </summary>
    Public Property FromWarehouseID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.FromWarehouseID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.FromWarehouseID = value
        End Set
    End Property

    Public Property ToWarehouseID As Integer
        Get
            Return m_InventoryTransferRequestModel.ToWarehouseID
        End Get
        Set(value As Integer)
            m_InventoryTransferRequestModel.ToWarehouseID = value
        End Set
    End Property

    Public Property RequestAppUserID As Integer
        Get
            Return m_InventoryTransferRequestModel.RequestAppUserID
        End Get
        Set(value As Integer)
            m_InventoryTransferRequestModel.RequestAppUserID = value
        End Set
    End Property

    Public Property RequestDate As Date
        Get
            Return m_InventoryTransferRequestModel.RequestDate
        End Get
        Set(value As Date)
            m_InventoryTransferRequestModel.RequestDate = value
        End Set
    End Property

    Public Property ApprovalAppUserID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.ApprovalAppUserID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.ApprovalAppUserID = value
        End Set
    End Property

    Public Property ApprovalDate As System.Nullable(Of Date)
        Get
            Return m_InventoryTransferRequestModel.ApprovalDate
        End Get
        Set(value As System.Nullable(Of Date))
            m_InventoryTransferRequestModel.ApprovalDate = value
        End Set
    End Property

    Public Property CommentThreadID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.CommentThreadID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.CommentThreadID = value
        End Set
    End Property

    Public Property FamilyID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.FamilyID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.FamilyID = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only and passed through from the model. Setting FamilyID here does nothing to this
    ''' value itself, so any change to it depends on the model.
    ''' </summary>
    Public ReadOnly Property FamilyName As String
        Get
            Return m_InventoryTransferRequestModel.FamilyName
        End Get
    End Property

    Public Property ctInventoryTransferRequestStatusID As Integer
        Get
            Return m_InventoryTransferRequestModel.ctInventoryTransferRequestStatusID
        End Get
        Set(value As Integer)
            m_InventoryTransferRequestModel.ctInventoryTransferRequestStatusID = value
        End Set
    End Property

    Public Property SingleOrMultipleProduct As String
        Get
            Return m_InventoryTransferRequestModel.SingleOrMultipleProduct
        End Get
        Set(value As String)
            m_InventoryTransferRequestModel.SingleOrMultipleProduct = value
        End Set
    End Property

    Public Property ProductTypeID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.ProductTypeID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.ProductTypeID = value
        End Set
    End Property

    Public Property ParentInventoryTransferRequestID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.ParentInventoryTransferRequestID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.ParentInventoryTransferRequestID = value
        End Set
    End Property

    ''' <summary>
    ''' The name is prefixed differently from the model member it reads,
    ''' InventoryTransferRequestStatusName. No setter exists, so the status changes only through
    ''' ctInventoryTransferRequestStatusID.
    ''' </summary>
    Public ReadOnly Property ctInventoryTransferRequestStatusName As String
        Get
            Return m_InventoryTransferRequestModel.InventoryTransferRequestStatusName
        End Get
    End Property

    Public Property ctInventoryTransferRequestSubmitToTypeID As System.Nullable(Of Integer)
        Get
            Return m_InventoryTransferRequestModel.ctInventoryTransferRequestSubmitToTypeID
        End Get
        Set(value As System.Nullable(Of Integer))
            m_InventoryTransferRequestModel.ctInventoryTransferRequestSubmitToTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped instance itself, not a copy, so it reflects every edit made through the
    ''' setters above.
    ''' </summary>
    Public ReadOnly Property Model As Tormevo.Model.InventoryTransferRequest
        Get
            Return m_InventoryTransferRequestModel
        End Get
    End Property

End Class
