' Holds one redeemed-item row of a compliance buy, loaded from either a food-instrument-based
' detail or an EBT-redemption-based detail and converted back to either model through the widening
' CType operators. ReceiptQuantity and ItemCost are the stored values, with ItemCost a per-unit
' cost. AdjustedReceiptQuantity (quantity divided by ExchangeSize) and AdjustedItemCost (ItemCost
' times ReceiptQuantity) are two-decimal views derived from them. Writing either adjusted property
' goes through AdjustValues, which rebuilds the stored pair. Setters notify only on a real change,
' and the quantity and cost setters also refresh the row-validation properties so the error flags
' and messages shown for the adjusted values stay current.
Imports Tormevo.Model

Public Class ComplianceBuyRedeemedItemDetailVM
	Inherits ViewModelBase


#Region "Properties"

#Region "Included Properties"
	Private m_AlternateFundingSourceID As System.Nullable(Of Integer)
	Private m_CreatedByAppUserID As Integer
	Private m_CreatedDate As Date
	Private m_Description As String
	Private m_EBTRedemptionTransactionDetailID As System.Nullable(Of Integer)
	Private m_EBTRedemptionTransactionID As System.Nullable(Of Integer)
	''' <summary>
	''' Divisor between the stored receipt quantity and its adjusted form; a null ExchangeSize is
	''' read as 1 by every conversion below.
	''' </summary>
	Private m_ExchangeSize As System.Nullable(Of Decimal)
	Private m_FoodInstrumentDetailID As System.Nullable(Of Integer)
	Private m_FoodInstrumentID As System.Nullable(Of Integer)
	Private m_FoodSubcategory As FoodSubcategory
	Private m_FoodSubCategoryDescription As String
	Private m_FoodSubcategoryID As System.Nullable(Of Integer)
	Private m_ID As System.Nullable(Of Integer)
	Private m_IsOrOptionSelected As System.Nullable(Of Boolean)
	''' <summary>
	''' Per-unit cost; the row total is derived from this times the stored ReceiptQuantity.
	''' </summary>
	Private m_ItemCost As System.Nullable(Of Decimal)
	Private m_LastModifiedByAppUserID As Integer
	Private m_LastModifiedDate As Date
	Private m_PaidAmount As System.Nullable(Of Decimal)
	Private m_PaidQuantity As System.Nullable(Of Decimal)
	''' <summary>
	''' Stored quantity in base units, before division by ExchangeSize.
	''' </summary>
	Private m_ReceiptQuantity As System.Nullable(Of Decimal)
	Private m_UnitDescription As String
	Private m_UPCCode As String
	Private m_UPCID As System.Nullable(Of Integer)

	''' <summary>
	''' AlternateFundingSource ID for a Vendor in Agency.
	''' </summary>
	''' <value>The AlternateFundingSourceID value.</value>
	''' <returns>The AlternateFundingSourceID value.</returns>
	Public Property AlternateFundingSourceID() As System.Nullable(Of Integer)
		Get
			Return m_AlternateFundingSourceID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_AlternateFundingSourceID, value)) Then
				m_AlternateFundingSourceID = value
				ProcessPropertyChanged(False, "AlternateFundingSourceID")
			End If
		End Set
	End Property
	''' <summary>
	''' Stores the AppUserID of the User who created the record.
	''' </summary>
	''' <value>The CreatedByAppUserID value.</value>
	''' <returns>The CreatedByAppUserID value.</returns>
	Public Property CreatedByAppUserID() As Integer
		Get
			Return m_CreatedByAppUserID
		End Get
		Set(ByVal value As Integer)
			If (Not Object.Equals(m_CreatedByAppUserID, value)) Then
				m_CreatedByAppUserID = value
				ProcessPropertyChanged(False, "CreatedByAppUserID")
			End If
		End Set
	End Property
	''' <summary>
	''' Date record was created.
	''' </summary>
	''' <value>The CreatedDate value.</value>
	''' <returns>The CreatedDate value.</returns>
	Public Property CreatedDate() As Date
		Get
			Return m_CreatedDate
		End Get
		Set(ByVal value As Date)
			If (Not Object.Equals(m_CreatedDate, value)) Then
				m_CreatedDate = value
				ProcessPropertyChanged(False, "CreatedDate")
			End If
		End Set
	End Property
	''' <summary>
	''' Description of Receipt Detail
	''' </summary>
	''' <value>The Description value.</value>
	''' <returns>The Description value.</returns>
	Public Property Description() As String
		Get
			Return m_Description
		End Get
		Set(ByVal value As String)
			If (Not Object.Equals(m_Description, value)) Then
				m_Description = value
				ProcessPropertyChanged(False, "Description")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets the ID for a EBTRedemptionTransactionDetail
	''' </summary>
	''' <value>The EBTRedemptionTransactionDetailID value.</value>
	''' <returns>The EBTRedemptionTransactionDetailID value.</returns>
	Public Property EBTRedemptionTransactionDetailID() As System.Nullable(Of Integer)
		Get
			Return m_EBTRedemptionTransactionDetailID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_EBTRedemptionTransactionDetailID, value)) Then
				m_EBTRedemptionTransactionDetailID = value
				ProcessPropertyChanged(False, "EBTRedemptionTransactionDetailID")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets the ID for a EBTRedemptionTransaction
	''' </summary>
	''' <value>The EBTRedemptionTransactionID value.</value>
	''' <returns>The EBTRedemptionTransactionID value.</returns>
	Public Property EBTRedemptionTransactionID() As System.Nullable(Of Integer)
		Get
			Return m_EBTRedemptionTransactionID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_EBTRedemptionTransactionID, value)) Then
				m_EBTRedemptionTransactionID = value
				ProcessPropertyChanged(False, "EBTRedemptionTransactionID")
			End If
		End Set
	End Property

	''' <summary>
	''' Changing this does not itself raise AdjustedReceiptQuantity or AdjustedPaidQuantity
	''' notifications, which is why the loaders set it before ReceiptQuantity and PaidQuantity.
	''' </summary>
	Public Property ExchangeSize() As System.Nullable(Of Decimal)
		Get
			Return m_ExchangeSize
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			If (Not Object.Equals(m_ExchangeSize, value)) Then
				m_ExchangeSize = value
				ProcessPropertyChanged(False, "ExchangeSize")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets the ID for a FoodInstrumentDetail
	''' </summary>
	''' <value>The FoodInstrumentDetailID value.</value>
	''' <returns>The FoodInstrumentDetailID value.</returns>
	Public Property FoodInstrumentDetailID() As System.Nullable(Of Integer)
		Get
			Return m_FoodInstrumentDetailID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_FoodInstrumentDetailID, value)) Then
				m_FoodInstrumentDetailID = value
				ProcessPropertyChanged(False, "FoodInstrumentDetailID")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets the ID for a FoodInstrument
	''' </summary>
	''' <value>The FoodInstrumentID value.</value>
	''' <returns>The FoodInstrumentID value.</returns>
	Public Property FoodInstrumentID() As System.Nullable(Of Integer)
		Get
			Return m_FoodInstrumentID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_FoodInstrumentID, value)) Then
				m_FoodInstrumentID = value
				ProcessPropertyChanged(False, "FoodInstrumentID")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets a Foodsubcategory.
	''' </summary>
	''' <value>The FoodSubcategory value.</value>
	''' <returns>The FoodSubcategory value.</returns>
	Public Property FoodSubcategory() As FoodSubcategory
		Get
			Return m_FoodSubcategory
		End Get
		Set(ByVal value As FoodSubcategory)
			If (Not Object.Equals(m_FoodSubcategory, value)) Then
				m_FoodSubcategory = value
				ProcessPropertyChanged(False, "FoodSubcategory")
			End If
		End Set
	End Property
	''' <summary>
	''' Description of FoodSubCategory
	''' </summary>
	''' <value>The FoodSubCategoryDescription value.</value>
	''' <returns>string</returns>
	Public Property FoodSubCategoryDescription() As String
		Get
			Return m_FoodSubCategoryDescription
		End Get
		Set(ByVal value As String)
			If (Not Object.Equals(m_FoodSubCategoryDescription, value)) Then
				m_FoodSubCategoryDescription = value
				ProcessPropertyChanged(False, "FoodSubCategoryDescription")
			End If
		End Set
	End Property
	''' <summary>
	''' FoodSubcategory ID
	''' </summary>
	''' <value>The FoodSubcategoryID value.</value>
	''' <returns>The FoodSubcategoryID value.</returns>
	Public Property FoodSubcategoryID() As System.Nullable(Of Integer)
		Get
			Return m_FoodSubcategoryID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_FoodSubcategoryID, value)) Then
				m_FoodSubcategoryID = value
				ProcessPropertyChanged(False, "FoodSubcategoryID")
			End If
		End Set
	End Property
	''' <summary>
	''' Gets or sets the identifier.
	''' </summary>
	''' <value>The value for ID.</value>
	''' <returns>The value for ID.</returns>
	Public Property ID() As System.Nullable(Of Integer)
		Get
			Return m_ID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_ID, value)) Then
				m_ID = value
				ProcessPropertyChanged(False, "ID")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets a Boolean Is Or Option selected
	''' </summary>
	''' <value>The IsOrOptionSelected value.</value>
	''' <returns>The IsOrOptionSelected value.</returns>
	Public Property IsOrOptionSelected() As System.Nullable(Of Boolean)
		Get
			Return m_IsOrOptionSelected
		End Get
		Set(ByVal value As System.Nullable(Of Boolean))
			If (Not Object.Equals(m_IsOrOptionSelected, value)) Then
				m_IsOrOptionSelected = value
				ProcessPropertyChanged(False, "IsOrOptionSelected")
			End If
		End Set
	End Property
	''' <summary>
	''' Cost per Receipt Quantity
	''' </summary>
	''' <value>The ItemCost value.</value>
	''' <returns>The ItemCost value.</returns>
	Public Property ItemCost() As System.Nullable(Of Decimal)
		Get
			If Me.m_ItemCost.HasValue Then
				' Rounds to 14 decimals on read, so callers and the model mappings never see more
				' digits than that, whatever the division in ConvertToItemCost produced.
				Return Math.Round(m_ItemCost.Value, 14)
			Else
				Return m_ItemCost
			End If
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			If (Not Object.Equals(m_ItemCost, value)) Then
				m_ItemCost = value

				ProcessPropertyChanged(False, "ItemCost")
				' AdjustedItemCost has no field of its own; it is recomputed from ItemCost, so its
				' binding must be told to reread.
				ProcessPropertyChanged("AdjustedItemCost")

				' Cost is one of the values validated through its adjusted form, so its error
				' flags and messages must be reread too.
				RaiseRowValidationPropertiesChanged()
			End If
		End Set
	End Property
	''' <summary>
	''' Total cost (ItemCost multiplied by ReceiptQuantity)
	''' </summary>
	''' <value>The AdjustedItemCost value.</value>
	''' <returns>The AdjustedItemCost value.</returns>
	Public Property AdjustedItemCost() As System.Nullable(Of Decimal)
		Get
			' Null when either ItemCost or ReceiptQuantity is null; see ConvertFromItemCost for
			' the rounding.
			Return ConvertFromItemCost(ItemCost)
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			' Compares against the derived total, so assigning the total already shown does
			' nothing and leaves the stored pair untouched.
			If Not Object.Equals(value, AdjustedItemCost) Then
				' The current adjusted quantity is passed back in, so ReceiptQuantity is rebuilt
				' from it and ItemCost becomes the new total divided by that quantity. For
				' example, total 12.50 with ReceiptQuantity 10 gives ItemCost 1.25.
				AdjustValues(AdjustedReceiptQuantity, value)
			End If
		End Set
	End Property
	''' <summary>
	''' Stores the AppUserID of the User who was the last to modify the record.
	''' </summary>
	''' <value>The LastModifiedByAppUserID value.</value>
	''' <returns>The LastModifiedByAppUserID value.</returns>
	Public Property LastModifiedByAppUserID() As Integer
		Get
			Return m_LastModifiedByAppUserID
		End Get
		Set(ByVal value As Integer)
			If (Not Object.Equals(m_LastModifiedByAppUserID, value)) Then
				m_LastModifiedByAppUserID = value
				ProcessPropertyChanged(False, "LastModifiedByAppUserID")
			End If
		End Set
	End Property
	''' <summary>
	''' Date of last update to record
	''' </summary>
	''' <value>The LastModifiedDate value.</value>
	''' <returns>The LastModifiedDate value.</returns>
	Public Property LastModifiedDate() As Date
		Get
			Return m_LastModifiedDate
		End Get
		Set(ByVal value As Date)
			If (Not Object.Equals(m_LastModifiedDate, value)) Then
				m_LastModifiedDate = value
				ProcessPropertyChanged(False, "LastModifiedDate")
			End If
		End Set
	End Property
	''' <summary>
	''' Sets or gets A paid amount for the receipt quantity
	''' </summary>
	''' <value>The PaidAmount value.</value>
	''' <returns>The PaidAmount value.</returns>
	Public Property PaidAmount() As System.Nullable(Of Decimal)
		Get
			Return m_PaidAmount
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			If (Not Object.Equals(m_PaidAmount, value)) Then
				m_PaidAmount = value
				ProcessPropertyChanged(False, "PaidAmount")
			End If
		End Set
	End Property
	''' <summary>
	''' Maximum quantity from eBT Ledger
	''' </summary>
	''' <value>The PaidQuantity value.</value>
	''' <returns>The PaidQuantity value.</returns>
	Public Property PaidQuantity() As System.Nullable(Of Decimal)
		Get
			Return m_PaidQuantity
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			If (Not Object.Equals(m_PaidQuantity, value)) Then
				m_PaidQuantity = value
				' AdjustedPaidQuantity is derived from PaidQuantity, so both names are raised
				' together.
				ProcessPropertyChanged(False, "PaidQuantity", "AdjustedPaidQuantity")
			End If
		End Set
	End Property

	Public ReadOnly Property AdjustedPaidQuantity As System.Nullable(Of Decimal)
		Get
			' PaidQuantity shown in the same adjusted units as the receipt quantity, e.g. 8 with
			' ExchangeSize 4 gives 2.00.
			Return ConvertFromReceiptQuantity(PaidQuantity)
		End Get
	End Property
	''' <summary>
	''' Total value receipted
	''' </summary>
	''' <value>The ReceiptQuantity value.</value>
	''' <returns>The ReceiptQuantity value.</returns>
	Public Property ReceiptQuantity() As System.Nullable(Of Decimal)
		Get
			If Me.m_ReceiptQuantity.HasValue Then
				' Same 14-decimal read rounding as ItemCost.
				Return Math.Round(m_ReceiptQuantity.Value, 14)
			Else
				Return m_ReceiptQuantity
			End If
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			' Compares with the rounded getter, not the raw field, so the check matches what
			' callers read.
			If (Not Object.Equals(value, ReceiptQuantity)) Then
				m_ReceiptQuantity = value

				' ItemCost is raised here as well, though its value does not change, because a
				' quantity change is what AdjustValues pairs with a cost change.
				ProcessPropertyChanged(False, "ReceiptQuantity", "ItemCost")
				' Both adjusted values depend on ReceiptQuantity: the quantity through the
				' division and the total cost through the multiplication.
				ProcessPropertyChanged(True, "AdjustedReceiptQuantity", "AdjustedItemCost")

				RaiseRowValidationPropertiesChanged()
			End If
		End Set
	End Property
	''' <summary>
	''' Readjuste Receipt Quantity with Exchange size (receipt Quantity divided by Exchange size )
	''' </summary>
	''' <value>The ReceiptQuantity value.</value>
	''' <returns>The ReceiptQuantity value.</returns>
	Public Property AdjustedReceiptQuantity() As System.Nullable(Of Decimal)
		Get
			' For example, ReceiptQuantity 12 with ExchangeSize 4 gives 3.00; with ExchangeSize
			' null or 1 it gives 12.00.
			Return ConvertFromReceiptQuantity(ReceiptQuantity)
		End Get
		Set(ByVal value As System.Nullable(Of Decimal))
			If Not Object.Equals(value, AdjustedReceiptQuantity) Then
				' AdjustedItemCost is evaluated before AdjustValues runs, so the old total cost is
				' kept and spread over the new quantity. For example, total 12.50 and a new
				' adjusted quantity of 5 with ExchangeSize 1 give ReceiptQuantity 5 and ItemCost
				' 2.50.
				AdjustValues(value, AdjustedItemCost)
			End If
		End Set
	End Property
	''' <summary>
	''' Gets or sets the Description of the unit.
	''' </summary>
	''' <value>The value for UnitDescription.</value>
	''' <returns>The value for UnitDescription.</returns>
	Public Property UnitDescription() As String
		Get
			Return m_UnitDescription
		End Get
		Set(ByVal value As String)
			If (Not Object.Equals(m_UnitDescription, value)) Then
				m_UnitDescription = value
				ProcessPropertyChanged(False, "UnitDescription")
			End If
		End Set
	End Property
	''' <summary>
	''' UPC code
	''' </summary>
	''' <value>The UPCCode value.</value>
	''' <returns>The UPCCode value.</returns>
	Public Property UPCCode() As String
		Get
			Return m_UPCCode
		End Get
		Set(ByVal value As String)
			If (Not Object.Equals(m_UPCCode, value)) Then
				m_UPCCode = value
				ProcessPropertyChanged(False, "UPCCode")
			End If
		End Set
	End Property
	''' <summary>
	''' UPCID
	''' </summary>
	''' <value>The UPCID value.</value>
	''' <returns>The UPCID value.</returns>
	Public Property UPCID() As System.Nullable(Of Integer)
		Get
			Return m_UPCID
		End Get
		Set(ByVal value As System.Nullable(Of Integer))
			If (Not Object.Equals(m_UPCID, value)) Then
				m_UPCID = value
				ProcessPropertyChanged(False, "UPCID")
			End If
		End Set
	End Property

#End Region

#Region "Excluded Properties"
	''' <summary>
	''' ConvertFromReceiptQuantity
	''' </summary>
	Private Function ConvertFromReceiptQuantity(ByVal Value As Decimal?) As Decimal?

		' A null ExchangeSize counts as 1. A zero ExchangeSize skips the division and returns the
		' value unrounded rather than dividing by zero.
		If Value.HasValue AndAlso ExchangeSize.GetValueOrDefault(1) <> 0 Then
			' Math.Round on a Decimal with a digit count uses banker's rounding, so a midpoint
			' such as 2.125 becomes 2.12.
			Return Math.Round(Value.Value / ExchangeSize.GetValueOrDefault(1), 2)
		Else
			Return Value
		End If
	End Function
	''' <summary>
	''' ConvertToReceiptQuantity
	''' </summary>
	Private Function ConvertToReceiptQuantity(ByVal Value As Decimal?) As Decimal?
		If Value.HasValue Then
			' Rounds the entered adjusted quantity to two decimals before scaling, so at most two
			' decimals of the entered value reach the stored quantity, e.g. 2.5 with ExchangeSize
			' 4 stores 10.0.
			Value = Math.Round(Value.Value, 2)
			' A null ExchangeSize multiplies by 1; a zero ExchangeSize yields a stored quantity of
			' 0.
			Return Value.GetValueOrDefault(0) * ExchangeSize.GetValueOrDefault(1)
		Else
			Return Value
		End If
	End Function
	''' <summary>
	''' ConvertFromItemCost with the same ReceiptQuantity
	''' </summary>
	Private Function ConvertFromItemCost(ByVal Value As Decimal?) As Decimal?

		If Value.HasValue AndAlso ReceiptQuantity.HasValue Then
			' Two-decimal total, e.g. ItemCost 1.25 times ReceiptQuantity 10 gives 12.50.
			Return Math.Round(Value.Value * ReceiptQuantity.Value, 2)
		Else

			Return Nothing
		End If
	End Function
	''' <summary>
	''' ConvertToItemCost
	''' </summary>
	Private Function ConvertToItemCost(ByVal Value As Decimal?) As Decimal?
		' Reads the current ReceiptQuantity, which is why AdjustValues must set the quantity
		' before the cost.
		If Value.HasValue AndAlso ReceiptQuantity.HasValue Then
			Value = Math.Round(Value.Value, 2)
			If ReceiptQuantity.Value <> 0 Then
				Return Value.Value / ReceiptQuantity.Value
			Else
				' A zero quantity makes the per-unit cost 0 instead of dividing by zero.
				Return 0
			End If
		Else
			' Without a total or a quantity there is no per-unit cost, so ItemCost becomes null.
			Return Nothing
		End If
	End Function

#End Region

#End Region

	''' <summary>
	''' Leaves every value at its default, with nullable members null, until properties are
	''' assigned.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(model As Tormevo.Model.ComplianceBuyFoodInstrumentDetail)
		CopyValuesFrom(model)
	End Sub

	Public Sub New(model As Tormevo.Model.ComplianceBuyEBTRedemptionTransactionDetail)
		CopyValuesFrom(model)
	End Sub


#Region "Model Mappings"
	''' <summary>
	''' Order matters: ReceiptQuantity must be stored first because ConvertToItemCost divides the
	''' total by it. Each assignment raises its own notifications and validation refresh.
	''' </summary>
	Private Sub AdjustValues(ByVal TotalQuantity As Decimal?, ByVal TotalCost As Decimal?)
		ReceiptQuantity = ConvertToReceiptQuantity(TotalQuantity)
		ItemCost = ConvertToItemCost(TotalCost)
	End Sub

	''' <summary>
	''' The nested FoodInstrumentDetail is copied first, and the UnitDescription set below then
	''' replaces the one taken from the subcategory. ExchangeSize is assigned before the quantities
	''' so their setters already see the new divisor.
	''' </summary>
	Private Sub CopyValuesFrom(model As Tormevo.Model.ComplianceBuyFoodInstrumentDetail)

		If (model Is Nothing) Then
			Return
		End If

		Me.CopyValuesFrom(model.FoodInstrumentDetail)

		UnitDescription = model.UnitOfMeasure
		ExchangeSize = model.ConversionFactor
		PaidQuantity = model.MaximumQuantity
		' ReceiptQuantity goes in before ItemCost, matching the order AdjustValues uses.
		ReceiptQuantity = CType(model.ReceiptQuantity, Decimal?)
		ItemCost = model.ItemCost
	End Sub

	''' <summary>
	''' Writes only the identity, audit and stored per-unit fields; the adjusted values are not
	''' written, since the model takes the stored ReceiptQuantity and ItemCost.
	''' </summary>
	Private Sub CopyValuesTo(ByVal model As Tormevo.Model.ComplianceBuyFoodInstrumentDetail)
		If (model Is Nothing) Then
			Return
		End If

		' Null IDs and amounts are written as 0, so a new row reaches the model with ID 0.
		model.ID = ID.GetValueOrDefault(0)
		model.CreatedByAppUserID = Me.CreatedByAppUserID
		model.CreatedDate = Me.CreatedDate

		model.FoodInstrumentDetailID = FoodInstrumentDetailID.GetValueOrDefault(0)

		model.ReceiptQuantity = Me.ReceiptQuantity.GetValueOrDefault(0)
		model.ItemCost = Me.ItemCost.GetValueOrDefault(0)


	End Sub

	''' <summary>
	''' The subcategory, its description, the row Description and the unit are taken only when the
	''' nested FoodSubcategory object is present; otherwise they keep their previous values. The IDs
	''' and the or-option flag are always copied.
	''' </summary>
	Private Sub CopyValuesFrom(model As Tormevo.Model.FoodInstrumentDetail)
		If (model Is Nothing) Then
			Return
		End If
		Me.AlternateFundingSourceID = model.AlternateFundingSourceID

		Me.FoodInstrumentDetailID = model.ID
		Me.FoodInstrumentID = model.FoodInstrumentID
		Me.FoodSubcategoryID = model.FoodSubcategoryID
		If (model.FoodSubcategory IsNot Nothing) Then
			Me.FoodSubcategory = model.FoodSubcategory
			Me.FoodSubCategoryDescription = model.FoodSubCategoryDescription
			' Reads back the FoodSubCategoryDescription just assigned, so the row description
			' matches the subcategory text.
			Me.Description = FoodSubCategoryDescription
			Me.UnitDescription = model.FoodSubcategory.GetUnitOfMeasureByCategoryCode

		End If
		Me.IsOrOptionSelected = model.IsOrOptionSelected

	End Sub
	''' <summary>
	''' The nested copy sets ExchangeSize to 1, and here it is cleared to Nothing. Both read as a
	''' divisor of 1, so the adjusted quantity is just the receipt quantity rounded to two decimals.
	''' </summary>
	Private Sub CopyValuesFrom(model As Tormevo.Model.ComplianceBuyEBTRedemptionTransactionDetail)

		If (model Is Nothing) Then
			Return
		End If
		Me.CopyValuesFrom(model.EBTRedemptionTransactionDetail)

		ExchangeSize = Nothing
		ReceiptQuantity = CType(model.ReceiptQuantity, Decimal?)
		ItemCost = model.ItemCost
	End Sub

	''' <summary>
	''' Same mapping rules as the food-instrument overload: null IDs and amounts become 0, and the
	''' adjusted values are not written.
	''' </summary>
	Private Sub CopyValuesTo(ByVal model As Tormevo.Model.ComplianceBuyEBTRedemptionTransactionDetail)
		If (model Is Nothing) Then
			Return
		End If

		model.ID = ID.GetValueOrDefault(0)
		model.CreatedByAppUserID = Me.CreatedByAppUserID
		model.CreatedDate = Me.CreatedDate

		model.EBTRedemptionTransactionDetailID = Me.EBTRedemptionTransactionDetailID.GetValueOrDefault(0)

		model.ReceiptQuantity = Me.ReceiptQuantity.GetValueOrDefault(0)
		model.ItemCost = Me.ItemCost.GetValueOrDefault(0)
	End Sub

	''' <summary>
	''' ExchangeSize is fixed at 1 before PaidQuantity is set, so AdjustedPaidQuantity equals
	''' PaidQuantity rounded to two decimals.
	''' </summary>
	Private Sub CopyValuesFrom(model As Tormevo.Model.EBTRedemptionTransactionDetail)
		If (model Is Nothing) Then
			Return
		End If

		Me.EBTRedemptionTransactionDetailID = model.ID
		Me.EBTRedemptionTransactionID = model.EBTRedemptionTransactionID

		ExchangeSize = 1
		PaidAmount = model.PaidAmount
		PaidQuantity = model.PaidQuantity

		Me.FoodSubcategoryID = model.BenefitFoodSubcategoryID
		' The unit comes from the benefit subcategory when that object is present and from
		' BenefitUnitDescription otherwise, so UnitDescription is always assigned.
		If (model.BenefitFoodSubcategory IsNot Nothing) Then
			Me.FoodSubcategory = model.BenefitFoodSubcategory
			Me.FoodSubCategoryDescription = model.BenefitFoodSubcategory.Description
			Me.UnitDescription = model.BenefitFoodSubcategory.GetUnitOfMeasureByCategoryCode
		Else
			UnitDescription = model.BenefitUnitDescription
		End If

		' The row Description here is the UPC description, not the subcategory text used by the
		' food-instrument path.
		Me.Description = model.UPCDescription
		Me.UPCCode = model.UPCCode
		Me.UPCID = model.UPCID

	End Sub

	''' <summary>
	''' A null view model still yields a new, default model rather than Nothing, so callers always
	''' receive an object.
	''' </summary>
	Public Shared Widening Operator CType(ByVal model As ComplianceBuyRedeemedItemDetailVM) As Tormevo.Model.ComplianceBuyFoodInstrumentDetail

		Dim outModel As New Tormevo.Model.ComplianceBuyFoodInstrumentDetail

		If (model IsNot Nothing) Then model.CopyValuesTo(outModel)

		Return outModel
	End Operator

	''' <summary>
	''' Same null handling as the other conversion: the result is a new model, left at its defaults
	''' when the source is null.
	''' </summary>
	Public Shared Widening Operator CType(ByVal model As ComplianceBuyRedeemedItemDetailVM) As Tormevo.Model.ComplianceBuyEBTRedemptionTransactionDetail

		Dim outModel As New Tormevo.Model.ComplianceBuyEBTRedemptionTransactionDetail

		If (model IsNot Nothing) Then model.CopyValuesTo(outModel)

		Return outModel

	End Operator


#End Region

	''' <summary>
	''' Announces changes to the flag and message pairs for both adjusted values before the base
	''' refresh runs. The quantity and cost setters call this after every change.
	''' </summary>
	Public Overrides Sub RaiseRowValidationPropertiesChanged()
		RaisePropertyChanged("HasAdjustedReceiptQuantityErrors", "AdjustedReceiptQuantityErrors")
		RaisePropertyChanged("HasAdjustedItemCostErrors", "AdjustedItemCostErrors")

		MyBase.RaiseRowValidationPropertiesChanged()
	End Sub


#Region "Validation"

	''' <summary>
	''' Validation is keyed on the adjusted property names, the values the user edits, not on the
	''' stored ReceiptQuantity and ItemCost.
	''' </summary>
	Public ReadOnly Property HasAdjustedReceiptQuantityErrors() As Boolean
		Get
			Return HasError("AdjustedReceiptQuantity")
		End Get
	End Property

	Public ReadOnly Property AdjustedReceiptQuantityErrors As String
		Get
			Return GetPropertyValidationMessages("AdjustedReceiptQuantity")
		End Get
	End Property

	Public ReadOnly Property HasAdjustedItemCostErrors As Boolean
		Get
			Return HasError("AdjustedItemCost")
		End Get
	End Property


	''' <summary>
	''' Message text for the adjusted cost, under the same name that HasAdjustedItemCostErrors
	''' checks.
	''' </summary>
	Public ReadOnly Property AdjustedItemCostErrors As String
		Get
			Return GetPropertyValidationMessages("AdjustedItemCost")
		End Get
	End Property
#End Region


End Class
