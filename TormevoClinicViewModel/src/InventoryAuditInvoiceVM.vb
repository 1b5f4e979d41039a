' Wraps one inventory audit invoice row for editing under its parent InventoryAuditDetailVM. The
' parent supplies the price factor and description, and through its own InventoryAuditVM the lists
' of formula and grocery suppliers. Most properties read and write the model directly and raise
' change events only when the value differs. The supplier members keep one rule: at most one
' supplier is set, either formula or grocery. Every supplier setter therefore ends in SetSupplier,
' which clears the other kind, copies the chosen name into WholeSalerName and raises all five
' related properties together. Comments live in a thread view model created on first use.
Imports Tormevo.Model

Public Class InventoryAuditInvoiceVM
  Inherits AuditedViewModelBase(Of Model.InventoryAuditInvoice)

#Region "Constructors"

  Public Sub New(InventoryAuditInvoice As Model.InventoryAuditInvoice,
                 InventoryAuditDetail As InventoryAuditDetailVM)
    MyBase.New(InventoryAuditInvoice)
    ParentVM = InventoryAuditDetail
    ' The parent detail's ID is copied into the model at construction, so the invoice refers to
    ' the detail it was created under.
    Base.InventoryAuditDetailID = InventoryAuditDetail.ID
  End Sub
#End Region

#Region "Properties from Inventory Audit Invoice that map to the database"

  ''' <summary>
  ''' The ID of the Inventory Audit Detail this invoice belongs to.
  ''' </summary>
  Public Property InventoryAuditDetailID As Integer
    Get
      Return Base.InventoryAuditDetailID
    End Get
    Set(value As Integer)
      If Not Equals(Base.InventoryAuditDetailID, value) Then
        Base.InventoryAuditDetailID = value
        ProcessPropertyChanged(False, "InventoryAuditDetailID")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The date this invoice was received.
  ''' </summary>
  Public Property DateReceived As Date?
    Get
      ' Date.MinValue in the model is read as no date, and the setter writes Nothing back as
      ' Date.MinValue, so the two map one to one.
      If Base.DateReceived = Date.MinValue Then
        Return Nothing
      Else
        Return Base.DateReceived
      End If
    End Get
    Set(value As Date?)
      If Not Equals(Base.DateReceived, value) Then
        If value Is Nothing Then
          Base.DateReceived = Date.MinValue
        Else
          Base.DateReceived = value.Value
        End If
        ProcessPropertyChanged(False, "DateReceived")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The number items were received on this invoice.
  ''' </summary>
  Public Property QuantityReceived As Decimal
    Get
      Return Base.QuantityReceived
    End Get
    Set(value As Decimal)
      If Not Equals(Base.QuantityReceived, value) Then
        Base.QuantityReceived = value
        ' InvoicedValue is computed from QuantityReceived, so it is raised as well.
        ProcessPropertyChanged(False, "QuantityReceived", "InvoicedValue")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The name of the wholesaler this invoice is from.
  ''' </summary>
  Public ReadOnly Property WholeSalerName As String
    Get
      ' The stored name is refreshed from whichever supplier resolves, with the formula supplier
      ' checked first. The model is written only when its name differs. For example, with no
      ' formula ID and grocery ID 4 resolving to a supplier, that supplier's name is stored. When
      ' neither resolves, the stored name is returned unchanged.
      If FormulaSupplierID.GetValueOrDefault > 0 AndAlso
         FormulaSupplier IsNot Nothing AndAlso
         Not Equals(Base.WholeSalerName, FormulaSupplier.Name) Then
        Base.WholeSalerName = FormulaSupplier.Name
      ElseIf GrocerySupplierID.GetValueOrDefault > 0 AndAlso
             GrocerySupplier IsNot Nothing AndAlso
             Not Equals(Base.WholeSalerName, GrocerySupplier.Name) Then
        Base.WholeSalerName = GrocerySupplier.Name
      End If
      Return Base.WholeSalerName
    End Get
  End Property

  ''' <summary>
  ''' The ID of the CommentThread table.
  ''' </summary>
  Public Property CommentThreadID As Integer?
    Get
      Return Base.CommentThreadID
    End Get
    Set(value As Integer?)
      If Not Equals(Base.CommentThreadID, value) Then
        Base.CommentThreadID = value
        ProcessPropertyChanged(False, "CommentThreadID")
      End If
    End Set
  End Property

  ''' <summary>
  ''' An FK to the FormulaSupplier table, if the supplier is a Formula Supplier.
  ''' </summary>
  Public Property FormulaSupplierID As Integer?
    Get
      Return Base.FormulaSupplierID
    End Get
    Set(value As Integer?)
      If Not Equals(Base.FormulaSupplierID, value) Then
        ' Clearing the formula ID keeps the current grocery supplier, while setting one passes
        ' Nothing for grocery so that grocery is cleared.
        If value Is Nothing Then
          SetSupplierByID(value, GrocerySupplierID)
        Else
          SetSupplierByID(value, Nothing)
        End If

      End If
    End Set
  End Property

  ''' <summary>
  ''' An FK to the GrocerySupplier table, if the supplier is a Grocery.
  ''' </summary>
  Public Property GrocerySupplierID As Integer?
    Get
      Return Base.GrocerySupplierID
    End Get
    Set(value As Integer?)
      If Not Equals(Base.GrocerySupplierID, value) Then
        ' This mirrors FormulaSupplierID: clearing keeps the formula supplier, and setting a
        ' grocery ID clears it.
        If value Is Nothing Then
          SetSupplierByID(FormulaSupplierID, value)
        Else
          SetSupplierByID(Nothing, value)
        End If
      End If
    End Set
  End Property


#End Region

#Region "Additional constructor properties"

  ''' <summary>
  ''' Gets the view model for the InventoryAuditDetail that contains this invoice.
  ''' </summary>
  ''' <value>The InventoryAuditDetail.</value>
  Public ReadOnly Property InventoryAuditDetail As InventoryAuditDetailVM
    Get
      Return DirectCast(ParentVM, InventoryAuditDetailVM)
    End Get
  End Property

  ''' <summary>
  ''' Gets the view model for the InventoryAudit that contains this invoice.
  ''' </summary>
  ''' <value>The InventoryAudit.</value>
  Private ReadOnly Property InventoryAudit As InventoryAuditVM
    Get
      ' This gives Nothing when the invoice has no parent detail.
      If InventoryAuditDetail Is Nothing Then Return Nothing
      Return InventoryAuditDetail.InventoryAudit
    End Get
  End Property

  ''' <summary>
  ''' If there is no parent Detail, returns zero, otherwise returns the parent PriceFactor.
  ''' </summary>
  Public ReadOnly Property PriceFactor As Decimal?
    Get
      If (InventoryAuditDetail Is Nothing) Then
        ' A detached invoice gets 0 rather than Nothing, so InvoicedValue also comes out as 0.
        Return 0D
      End If
      Return InventoryAuditDetail.PriceFactor
    End Get
  End Property

  ''' <summary>
  ''' PriceFactor multiplied by the QuantityReceived.
  ''' </summary>
  Public ReadOnly Property InvoicedValue As Decimal
    Get
      ' A missing factor counts as 0. For example, a factor of 2.50 with 12 received gives 30.00.
      Return PriceFactor.GetValueOrDefault * QuantityReceived
    End Get
  End Property

  Private m_FormulaSupplier As Model.FormulaSupplier
  ''' <summary>
  ''' The FormulaSupplier.
  ''' </summary>
  ''' <value>A FormulaSupplier.</value>
  Public Property FormulaSupplier As Model.FormulaSupplier
    Get
      ' EnsureModel is given the cached supplier, the current ID and the audit's supplier list.
      ' Its result replaces the cache on every read, so the cache follows later ID changes.
      m_FormulaSupplier = ModelBase.EnsureModel(m_FormulaSupplier, FormulaSupplierID, InventoryAudit.FormulaSuppliers)
      Return m_FormulaSupplier
    End Get
    Set(value As Model.FormulaSupplier)
      If m_FormulaSupplier IsNot value Then
        If value Is Nothing Then
          ' Clearing the formula supplier keeps any grocery supplier, while assigning one clears
          ' the grocery supplier through SetSupplier.
          SetSupplier(value, GrocerySupplier)
        Else
          SetSupplier(value, Nothing)
        End If

      End If
    End Set
  End Property

  Private m_GrocerySupplier As Model.GrocerySupplier
  ''' <summary>
  ''' The GrocerySupplier.
  ''' </summary>
  ''' <value>A GrocerySupplier.</value>
  Public Property GrocerySupplier As Model.GrocerySupplier
    Get
      m_GrocerySupplier = ModelBase.EnsureModel(m_GrocerySupplier, GrocerySupplierID, InventoryAudit.GrocerySuppliers)
      Return m_GrocerySupplier
    End Get
    Set(value As Model.GrocerySupplier)
      If m_GrocerySupplier IsNot value Then
        If value Is Nothing Then
          ' This mirrors the formula setter: clearing keeps the formula supplier, and assigning a
          ' grocery supplier clears it.
          SetSupplier(FormulaSupplier, value)
        Else
          SetSupplier(Nothing, value)
        End If
      End If
    End Set
  End Property

  Private m_ThreadedCommentsVM As ThreadedComments
  ''' <summary>
  ''' The comments created when flagging some data an error.
  ''' </summary>
  ''' <value>The comments.</value>
  Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
    Get
      ' The thread is opened by its existing ID when CommentThreadID has a value, otherwise a new
      ' empty thread is used. Either way the view model is cached and its handlers are attached
      ' once.
      If m_ThreadedCommentsVM Is Nothing Then
        If CommentThreadID.HasValue Then
          m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = CommentThreadID.Value})
        Else
          m_ThreadedCommentsVM = New ThreadedComments(New CommentThread)
        End If
        AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
        AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
      End If

      Return m_ThreadedCommentsVM

    End Get
  End Property

  Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
    PageIsDirty = True
  End Sub
  ''' <summary>
  ''' Gets the Description associated with the item.
  ''' </summary>
  ''' <value>The Description.</value>
  Public ReadOnly Property Description As String
    Get
      If InventoryAuditDetail Is Nothing Then Return String.Empty
      Return InventoryAuditDetail.Description
    End Get
  End Property
#End Region

  Public Sub SetSupplierByID(newFormulaSupplierID As Integer?, newGrocerySupplierID As Integer?)
    ' Each ID is resolved against the audit's supplier lists with no cached model passed in. If
    ' both IDs resolve, SetSupplier keeps the formula supplier.
    Dim _FormulaSupplier = ModelBase.EnsureModel(Of Model.FormulaSupplier)(Nothing, newFormulaSupplierID, InventoryAudit.FormulaSuppliers)
    Dim _GrocerySupplier = ModelBase.EnsureModel(Of Model.GrocerySupplier)(Nothing, newGrocerySupplierID, InventoryAudit.GrocerySuppliers)
    SetSupplier(_FormulaSupplier, _GrocerySupplier)
  End Sub

  Public Sub SetSupplier(newFormulaSupplier As Model.FormulaSupplier, newGrocerySupplier As Model.GrocerySupplier)
    ' The formula supplier wins when both are passed: SetSupplier(f, g) stores f's name and ID and
    ' clears the grocery fields. Passing Nothing for both clears the name and both suppliers.
    If newFormulaSupplier IsNot Nothing Then
      Base.WholeSalerName = newFormulaSupplier.Name
      ' The stored ID is taken from the supplier model through EnsureModelID, not from any ID the
      ' caller holds.
      Base.FormulaSupplierID = ModelBase.EnsureModelID(Of Model.FormulaSupplier)(newFormulaSupplier)
      m_FormulaSupplier = newFormulaSupplier

      Base.GrocerySupplierID = Nothing
      m_GrocerySupplier = Nothing
    ElseIf newGrocerySupplier IsNot Nothing Then
      Base.WholeSalerName = newGrocerySupplier.Name
      Base.FormulaSupplierID = Nothing
      m_FormulaSupplier = Nothing

      Base.GrocerySupplierID = ModelBase.EnsureModelID(Of Model.GrocerySupplier)(newGrocerySupplier)
      m_GrocerySupplier = newGrocerySupplier
    Else
      Base.WholeSalerName = Nothing
      Base.FormulaSupplierID = Nothing
      m_FormulaSupplier = Nothing

      Base.GrocerySupplierID = Nothing
      m_GrocerySupplier = Nothing
    End If
    ' All five properties are raised after every branch, since any branch can change both IDs,
    ' both suppliers and the name at once.
    ProcessPropertyChanged(False,
                           "FormulaSupplierID",
                           "FormulaSupplier",
                           "GrocerySupplierID",
                           "GrocerySupplier",
                           "WholeSalerName")
  End Sub
End Class
