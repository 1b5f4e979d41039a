Imports Tormevo.Model

''' <summary>
''' Wraps one InventoryAuditDetail line of an inventory audit. Derived figures such as totals, net
''' and over-redemption come from the model. Each input setter raises the names of every derived
''' property that reads it.
''' </summary>
Public Class InventoryAuditDetailVM
  Inherits AuditedViewModelBase(Of InventoryAuditDetail)

#Region "Contructors"

  Public Sub New(InventoryAuditDetail As InventoryAuditDetail,
                 InventoryAudit As InventoryAuditVM)
    MyBase.New(InventoryAuditDetail)
    ParentVM = InventoryAudit
    ' The invoices are wrapped once, here, with this row as their parent. ToList makes a
    ' separate list, so invoices added to Base.InventoryAuditInvoices later are not in it.
    m_InventoryAuditInvoices = (From iai In Base.InventoryAuditInvoices
                                Select New InventoryAuditInvoiceVM(iai, Me)).ToList
  End Sub
#End Region

#Region "Properties from Inventory Audit Detail that map to the database"

  ''' <summary>
  ''' The ID of the InventoryAudit that contains this InventoryAuditDetailVM.
  ''' </summary>
  Public Property InventoryAuditID As Integer
    Get
      Return Base.InventoryAuditID
    End Get
    Set(value As Integer)
      If Not Equals(Base.InventoryAuditID, value) Then
        Base.InventoryAuditID = value
        ProcessPropertyChanged(False, "InventoryAuditID")
      End If
    End Set
  End Property

  ''' <summary>
  ''' If a food was selected for this row, this is the ID of the food subcategory selected.
  ''' </summary>
  Public Property FoodSubCategoryID As Integer
    Get
      Return Base.FoodSubCategoryID
    End Get
    Set(value As Integer)
      If Not Equals(Base.FoodSubCategoryID, value) Then
        Base.FoodSubCategoryID = value
        ' The cached subcategory is dropped so the FoodSubCategory getter reloads it for the new
        ' ID.
        Base.FoodSubcategory = Nothing
        ProcessPropertyChanged("FoodSubCategoryID", "FoodSubCategory")
      End If
    End Set
  End Property

  ''' <summary>
  ''' If an item was purchased, this is the price.
  ''' </summary>
  Public Property Price1 As Decimal
    Get
      Return Base.Price1
    End Get
    Set(value As Decimal)
      If Not Equals(Base.Price1, value) Then
        Base.Price1 = value
        ProcessPropertyChanged("Price1",
                               "TotalPrice1",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The amount of whole items on the shelf.
  ''' </summary>
  Public Property ShelfQuantity1 As Decimal
    Get
      Return Base.ShelfQuantity1
    End Get
    Set(value As Decimal)
      If Not Equals(Base.ShelfQuantity1, value) Then
        Base.ShelfQuantity1 = value
        ' Every derived property that reads this quantity is raised here. A new dependent
        ' property must be added to this list, or the view keeps showing its old value.
        ProcessPropertyChanged("ShelfQuantity1",
                               "TotalQuantity1",
                               "TotalPrice1",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The amount of whole items in storage.
  ''' </summary>
  Public Property StorageQuantity1 As Decimal
    Get
      Return Base.StorageQuantity1
    End Get
    Set(value As Decimal)
      If Not Equals(Base.StorageQuantity1, value) Then
        Base.StorageQuantity1 = value
        ' This mirrors the ShelfQuantity1 list because both feed TotalQuantity1.
        ProcessPropertyChanged("StorageQuantity1",
                               "TotalQuantity1",
                               "TotalPrice1",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' For the first purchased item, the sum of the Shelf Quantity and Storage Quantity.
  ''' </summary>
  Public ReadOnly Property TotalQuantity1 As Decimal
    Get
      Return Base.TotalQuantity1()
    End Get
  End Property

  ''' <summary>
  ''' For the first purchased item, the Total Quantity multiplied by the Price.
  ''' </summary>
  Public ReadOnly Property TotalPrice1 As Decimal
    Get
      Return Base.TotalPrice1()
    End Get
  End Property

  ''' <summary>
  ''' For the Food Instrument Count, the amount of FI's that were not redeemed for food at the time of the audit.
  ''' </summary>
  Public Property UnRedeemedFICount1 As Decimal?
    Get
      Return Base.UnRedeemedFICount1
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.UnRedeemedFICount1, value) Then
        Base.UnRedeemedFICount1 = value
        ProcessPropertyChanged("UnRedeemedFICount1")
      End If
    End Set
  End Property

  ''' <summary>
  ''' For the second purchased item, the price.
  ''' </summary>
  Public Property Price2 As Decimal?
    Get
      Return Base.Price2
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.Price2, value) Then
        Base.Price2 = value
        ProcessPropertyChanged("Price2",
                               "TotalPrice2",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' For the second purchased item, the amount of whole items on the shelf.
  ''' </summary>
  Public Property ShelfQuantity2 As Decimal?
    Get
      Return Base.ShelfQuantity2
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.ShelfQuantity2, value) Then
        Base.ShelfQuantity2 = value
        ' For the second item, a Nothing quantity is allowed, while TotalQuantity2 and
        ' TotalPrice2 are still non-nullable Decimals.
        ProcessPropertyChanged("ShelfQuantity2",
                               "TotalQuantity2",
                               "TotalPrice2",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' For the second purchased item, the amount of whole items in storage.
  ''' </summary>
  Public Property StorageQuantity2 As Decimal?
    Get
      Return Base.StorageQuantity2
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.StorageQuantity2, value) Then
        Base.StorageQuantity2 = value
        ProcessPropertyChanged("StorageQuantity2",
                               "TotalQuantity2",
                               "TotalPrice2",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' For the second purchased item, the sum of the Shelf Quantity and Storage Quantity.
  ''' </summary>
  Public ReadOnly Property TotalQuantity2 As Decimal
    Get
      Return Base.TotalQuantity2()
    End Get
  End Property

  ''' <summary>
  ''' For the second purchased item, the Total Quantity multiplied by the Price.
  ''' </summary>
  Public ReadOnly Property TotalPrice2 As Decimal
    Get
      Return Base.TotalPrice2()
    End Get
  End Property

  ''' <summary>
  ''' For the Food Instrument Count, the amount of FI's that were not redeemed for food at
  ''' the time of the audit.
  ''' </summary>
  Public Property UnRedeemedFICount2 As Decimal?
    Get
      Return Base.UnRedeemedFICount2
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.UnRedeemedFICount2, value) Then
        Base.UnRedeemedFICount2 = value
        ProcessPropertyChanged("UnRedeemedFICount2")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The total amount of items on invoices.
  ''' </summary>
  Public Property InvoiceQuantity As Decimal?
    Get
      Return Base.InvoiceQuantity
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.InvoiceQuantity, value) Then
        Base.InvoiceQuantity = value
        ProcessPropertyChanged("InvoiceQuantity")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The amount a FI is worth for this food item.
  ''' </summary>
  Public Property PriceFactor As Decimal?
    Get
      Return Base.PriceFactor
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.PriceFactor, value) Then
        Base.PriceFactor = value
        ' PriceFactor feeds every price-based figure, so all of them are raised, including both
        ' TotalPrice values.
        ProcessPropertyChanged("PriceFactor",
                               "TotalPrice1",
                               "TotalPrice2",
                               "InvoicedPrice",
                               "RedeemedPrice",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' An FK to the UPC table.
  ''' </summary>
  Public Property UPCID As Integer?
    Get
      Return Base.UPCID
    End Get
    Set(value As Integer?)
      If Not Equals(Base.UPCID, value) Then
        Base.UPCID = value
        ' The cached UPC is cleared so the UPC getter looks it up again for the new ID.
        Base.UPC = Nothing
        ProcessPropertyChanged("UPCID", "UPC")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The total amount of invoiced items from all invoices.
  ''' </summary>
  Public Property InvoicedTotal As Decimal?
    Get
      Return Base.InvoicedTotal
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.InvoicedTotal, value) Then
        Base.InvoicedTotal = value
        ' A change to the invoiced total moves the net figures and may flip IsOverRedeemed.
        ProcessPropertyChanged("InvoicedTotal",
                               "InvoicedPrice",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The InvoicedTotal multiplied by the PriceFactor.
  ''' </summary>
  Public ReadOnly Property InvoicedPrice As Decimal
    Get
      Return Base.InvoicedPrice()
    End Get
  End Property

  ''' <summary>
  ''' The total amount of redeemed items.
  ''' </summary>
  Public Property RedeemedTotal As Decimal?
    Get
      Return Base.RedeemedTotal
    End Get
    Set(value As Decimal?)
      If Not Equals(Base.RedeemedTotal, value) Then
        Base.RedeemedTotal = value
        ' A change to the redeemed total moves the net figures and may flip IsOverRedeemed.
        ProcessPropertyChanged("RedeemedTotal",
                               "RedeemedPrice",
                               "NetAmount",
                               "NetPrice",
                               "IsOverRedeemed",
                               "OverRedeemedAmount",
                               "OverRedeemedPrice")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The RedeemedTotal multiplied by the PriceFactor.
  ''' </summary>
  Public ReadOnly Property RedeemedPrice() As Decimal
    Get
      Return Base.RedeemedPrice()
    End Get
  End Property

  ''' <summary>
  ''' The NetPrice divided by the PriceFactor.
  ''' </summary>
  Public ReadOnly Property NetAmount() As Decimal?
    Get
      Return Base.NetAmount()
    End Get
  End Property

  ''' <summary>
  ''' The InvoicedPrice minus the RedeemedPrice.
  ''' </summary>
  Public ReadOnly Property NetPrice() As Decimal
    Get
      Return Base.NetPrice()
    End Get
  End Property

  ''' <summary>
  ''' Whether NetPrice is negative.
  ''' </summary>
  Public ReadOnly Property IsOverRedeemed() As Boolean
    Get
      Return Base.IsOverRedeemed()
    End Get
  End Property

  ''' <summary>
  ''' The absolute value of NetAmount when NetAmount is negative.
  ''' </summary>
  Public ReadOnly Property OverRedeemedAmount() As Decimal
    Get
      Return Base.OverRedeemedAmount()
    End Get
  End Property

  ''' <summary>
  ''' The absolute value of NetPrice when NetPrice is negative.
  ''' </summary>
  Public ReadOnly Property OverRedeemedPrice() As Decimal
    Get
      Return Base.OverRedeemedPrice()
    End Get
  End Property

  Public ReadOnly Property OverRedeemedToolTip() As String
    Get
      ' Returns an empty string rather than Nothing when there is no over-redemption.
      If IsOverRedeemed Then
        Return "Over redemption occurred!"
      Else
        Return String.Empty
      End If
    End Get
  End Property

#End Region

#Region "Additional Constructor Properties"

  ''' <summary>
  ''' Gets the view model for the InventoryAudit that contains this InventoryAuditDetail.
  ''' </summary>
  ''' <value>The InventoryAuditVM.</value>
  Public ReadOnly Property InventoryAudit As InventoryAuditVM
    Get
      ' The constructor always sets ParentVM to the InventoryAuditVM passed in.
      Return DirectCast(ParentVM, InventoryAuditVM)
    End Get
  End Property

  ''' <summary>
  ''' Gets the description of the UPC or, failing that, of the FoodSubcategory.
  ''' </summary>
  ''' <value>The description.</value>
  Public ReadOnly Property Description As String
    Get
      ' The UPC takes precedence over the subcategory. When neither is set, the result is
      ' Nothing.
      If UPC IsNot Nothing Then
        Return UPC.UPCAndDescription
      ElseIf FoodSubCategory IsNot Nothing Then
        Return FoodSubCategory.Description
      End If
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Gets the FoodSubcategory associated with the item.
  ''' </summary>
  ''' <value>The FoodSubcategory.</value>
  Public ReadOnly Property FoodSubCategory As FoodSubcategory
    Get
      ' Loads lazily when the ID is positive. The loaded value stays cached on the model until
      ' the FoodSubCategoryID setter clears it. An ID of 0 or less means no subcategory.
      If Base.FoodSubcategory Is Nothing AndAlso FoodSubCategoryID > 0 Then
        Base.FoodSubcategory = FoodSubcategory.GetFoodSubcategory(FoodSubCategoryID)
      End If
      Return Base.FoodSubcategory
    End Get
  End Property

  ''' <summary>
  ''' Gets the UPC associated with the item.
  ''' </summary>
  ''' <value>The UPC.</value>
  Public ReadOnly Property UPC As UPC
    Get
      ' GetValueOrDefault treats a Nothing UPCID as 0, so no lookup is made.
      If Base.UPC Is Nothing AndAlso UPCID.GetValueOrDefault > 0 Then
        Base.UPC = UPC.GetUpc(UPCID)
      End If
      Return Base.UPC
    End Get
  End Property

  ''' <summary>
  ''' Gets the invoices associated with the item.
  ''' </summary>
  ''' <value>The list containing invoices.</value>
  Public Property InventoryAuditInvoices As List(Of InventoryAuditInvoiceVM)
    Get
      ' Never returns Nothing; an empty list is created on first read if none was set.
      If m_InventoryAuditInvoices Is Nothing Then
        m_InventoryAuditInvoices = New List(Of InventoryAuditInvoiceVM)
      End If
      Return m_InventoryAuditInvoices
    End Get
    Set(value As List(Of InventoryAuditInvoiceVM))
      ' This is a reference comparison: assigning a different list with the same contents still
      ' raises.
      If m_InventoryAuditInvoices IsNot value Then
        m_InventoryAuditInvoices = value
        ProcessPropertyChanged(False, "InventoryAuditInvoices")
      End If
    End Set
  End Property
  Private m_InventoryAuditInvoices As List(Of InventoryAuditInvoiceVM)
#End Region

End Class
