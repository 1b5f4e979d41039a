' View model for one food subcategory on the approved food products maintenance screen. The
' constructor loads that subcategory, its foods, purchase sizes, category lists and distribution
' rules. Most properties read and write the loaded FoodSubcategory directly, but Description,
' CanRoundUp, CanProrate and MaximumQuantityPerFI are kept in fields until OnSave copies them
' back. Purchase sizes and authorization timeframes are edited in popup view models whose
' OKCommand is handled here to save and then reload the affected list. Every editing setter sets
' PageIsDirty; saving validates, writes foods and then the subcategory, clears those flags and
' publishes navigation through the event aggregator.
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input

Public Class MaintainApprovedFoodProductsVM
    Inherits ViewModelBase

    ''' <summary>
    ''' These four values are kept in the view model rather than on the model. UpdateFoodSubcategory
    ''' copies Description, CanRoundUp and CanProrate back just before SaveFoodSubcategory.
    ''' </summary>
    Private m_Description As String
    Private m_CanRoundUp As Boolean
    Private m_CanProrate As Boolean
    Private m_AuditDetailsVM As AuditDetails

    ''' <summary>
    ''' Kept apart from the model. On save it is written to the linked MaximumQuantityPerFI lookup,
    ''' with Nothing stored as 0.
    ''' </summary>
    Private m_MaximumQuantityPerFI As Nullable(Of Decimal)

    ''' <summary>
    ''' The maintenance copy of the subcategory being edited. Most properties below read and write
    ''' it directly, so the changes are already on the model before save.
    ''' </summary>
    Private m_FoodSubcategory As FoodSubcategory
    ''' <summary>
    ''' Used only to call UpdateFoodDetails with the foods gathered from FoodResults.
    ''' </summary>
    Private m_Food As Food
    ''' <summary>
    ''' Backs SelectedFoodCategory, the category picked for the optional subcategory list. It is not
    ''' the subcategory's own category, which the FoodCategory property reads from the model.
    ''' </summary>
    Private m_FoodCategory As FoodCategory
    ''' <summary>
    ''' One shared instance loads purchase sizes, and every add through the popup reuses it.
    ''' </summary>
    Private m_FoodPurchaseSize As FoodPurchaseSize
    Private m_UnitOfMeasure As Lookup.UnitOfMeasure
    Private m_AlternateSubcategory As FoodSubcategory
    Private m_ChooseOptionalSubcategory As FoodSubcategory
    Private m_FoodResults As New ObservableCollection(Of FoodResultHelper)
    Private m_PurchaseSizeResults As ObservableCollection(Of FoodPurchaseSize)
    Private m_PurchaseSize As FoodPurchaseSize
    Private m_FoodSubcategoryDescription As List(Of FoodSubcategory)
    Private m_FoodSubcategoryDescriptionItem As List(Of FoodSubcategory)
    Private m_FoodCategoryDescription As List(Of FoodCategory)
    Private m_IsCustomContentOpen As Boolean
    Private m_FoodSubcategoryModel As FoodSubcategory
    Private m_FoodPurchaseSizeControlVM As FoodPurchaseSizeControlVM
    Private m_FoodAuthorizationTimeframeVM As FoodAuthorizationTimeframe

    ''' <summary>
    ''' IsDeleteButtonEnable is reset from the purchase size count each time GetPurchaseSizeDetails
    ''' runs.
    ''' </summary>
    Private m_IsDeleteButtonEnable As Boolean = True

    ''' <summary>
    ''' The distribution rule with ID 3, captured once in Initilize. The
    ''' ExcludeFromFamilyAggregation setter removes and re-adds this same instance, so Contains and
    ''' Remove on FoodDistributionRules find it.
    ''' </summary>
    Private m_QuantityOnSpecificFIDistributionRule As Tormevo.Model.Lookup.FoodDistributionRule
    Private m_FoodDistributionRules As ObservableCollection(Of Tormevo.Model.Lookup.FoodDistributionRule)

    ''' <summary>
    ''' Builds the editor from the selected row.
    ''' </summary>
    Public Sub New(ByVal SelectedItem As FoodSubcategory)
        HelpLink = Help.Maintain_Approved_Food_Products
        ' Only the ID of the passed item is used; the full record is reloaded through the
        ' maintenance-only loader.
        m_FoodSubcategory = FoodSubcategory.GetFoodSubcategoryMaintenanceONLY(SelectedItem.ID)

        m_Food = New Food
        m_FoodPurchaseSize = New FoodPurchaseSize

        Dim alternateCategoryID As Nullable(Of Integer) = SelectedItem.AlternateSubcategory
        m_FoodCategory = Nothing

        ' Initilize reads m_FoodSubcategory, so that object must be loaded before this call.
        Initilize()
        InitializeAuditDetails()
    End Sub

    ''' <summary>
    ''' The order of steps matters here. FoodCategoryDescription must be set before m_FoodCategory
    ''' is preselected, and the ID 3 rule must be captured before the ExcludeFromFamilyAggregation
    ''' setter runs.
    ''' </summary>
    Private Sub Initilize()
        m_Description = m_FoodSubcategory.Description
        m_CanRoundUp = m_FoodSubcategory.CanRoundUp
        m_CanProrate = m_FoodSubcategory.CanProrate
        ' Assigned through the property, so the setter's validation of MaximumQuantityPerFI runs
        ' when the screen loads.
        Me.MaximumQuantityPerFI = m_FoodSubcategory.MaximumQuantityPerFI
        InitializeFoodRawData()
        GetFoodSubcategoryDescription()
        ' Setting FoodCategoryDescription fills the optional subcategory list. m_FoodCategory is
        ' still Nothing at this point, so the list is built from the subcategory's own category.
        GetFoodCategoryDescription()
        ' When an optional subcategory is already stored, its category is written straight to the
        ' field. This preselects it without going through the SelectedFoodCategory setter, which
        ' would mark the page dirty and reload the list.
        If ChooseOptionalSubcategory IsNot Nothing Then
            m_FoodCategory = ChooseOptionalSubcategory.FoodCategory
        End If
        GetPurchaseSizeDetails()
        ' First throws InvalidOperationException if the configured rules have no entry with ID 3.
        ' The first read of FoodDistributionRules also fills that lazy collection here.
        m_QuantityOnSpecificFIDistributionRule = FoodDistributionRules.Where(Function(_Item) _Item.ID = 3).First()

        ' Assigning the loaded value back through the setter makes the rule list match it. When
        ' the flag is True, the ID 3 rule is removed from the choices at load time.
        Me.ExcludeFromFamilyAggregation = Me.ExcludeFromFamilyAggregation

    End Sub

    ''' <summary>
    ''' Copies the model's created and modified stamps into a separate AuditDetails object for
    ''' display. The copy is made once and is not refreshed after a save.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        m_AuditDetailsVM = New AuditDetails
        m_AuditDetailsVM.CreatedDate = m_FoodSubcategory.CreatedDate
        m_AuditDetailsVM.CreatedByUser = m_FoodSubcategory.CreatedBy
        m_AuditDetailsVM.LastModifiedDate = m_FoodSubcategory.LastModifiedDate
        m_AuditDetailsVM.LastModifiedByUser = m_FoodSubcategory.LastModifiedBy
    End Sub

#Region "Properties"

    Public Property AuditDetailsVM As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    ''' <summary>
    ''' The page counts as dirty if the base flag is set or any FoodResultHelper row reports its own
    ''' PageIsDirty. The setter touches only the base flag, so OnSave clears the rows separately.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            Dim _Result = MyBase.PageIsDirty
            If _Result = False Then
                ' Checked only when the base flag is False, and the loop stops at the first dirty
                ' row.
                For Each _Item As FoodResultHelper In Me.FoodResults
                    If _Item.PageIsDirty = True Then
                        _Result = True
                        Exit For
                    End If
                Next
            End If
            Return _Result
        End Get
        Set(value As Boolean)
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' True for every case except a rule with ID 2. A missing rule also yields True.
    ''' </summary>
    Public ReadOnly Property RotateSelected As Boolean
        Get
            Return Not (
                Me.FoodDistributionRule IsNot Nothing _
                AndAlso Me.FoodDistributionRule.ID = 2
            )
        End Get
    End Property


    Public ReadOnly Property FoodSubcategoryModel As FoodSubcategory
        Get
            Return m_FoodSubcategoryModel
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return Me.FoodSubcategoryModel.ID
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the model's own category. SelectedFoodCategory is separate and drives only
    ''' the optional subcategory list.
    ''' </summary>
    Public Property FoodCategory As FoodCategory
        Get
            Return m_FoodSubcategory.FoodCategory
        End Get
        Set(value As FoodCategory)
            m_FoodSubcategory.FoodCategory = value
        End Set
    End Property

    Public Property SubcategoryCode As String
        Get
            Return m_FoodSubcategory.SubcategoryCode
        End Get
        Set(value As String)
            m_FoodSubcategory.SubcategoryCode = value
        End Set
    End Property

    ''' <summary>
    ''' The setter clears old errors and then validates on every change. Because of that,
    ''' ConditionsToValidate can skip Description once it has been validated.
    ''' </summary>
    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
            PageIsDirty = True
            ClearValidationErrors("Description")
            Validate("Description")
            RaisePropertyChanged("Description")
        End Set
    End Property

    ''' <summary>
    ''' Raising MinimumProratedQuantity makes bound views read it again. When prorating has just
    ''' been turned off, that getter resets the stored quantity to 0.
    ''' </summary>
    Public Property CanProrate As Boolean
        Get
            Return m_CanProrate
        End Get
        Set(value As Boolean)
            m_CanProrate = value
            RaisePropertyChanged("CanProrate")
            RaisePropertyChanged("MinimumProratedQuantity")
            ClearValidationErrors("MinimumProratedQuantity")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Reading this property while CanProrate is False also writes 0 into the model. For example,
    ''' untick prorate with 2.5 stored, and the next read saves 0 instead of 2.5.
    ''' </summary>
    Public Property MinimumProratedQuantity As Decimal
        Get
            If m_CanProrate = False Then
                m_FoodSubcategory.MinimumProratedQuantity = 0
                Return m_FoodSubcategory.MinimumProratedQuantity
            Else
                Return m_FoodSubcategory.MinimumProratedQuantity
            End If
        End Get
        Set(value As Decimal)
            ' Validation runs only while prorating is on. The error summary is hidden again once
            ' the value is valid.
            m_FoodSubcategory.MinimumProratedQuantity = value
            RaisePropertyChanged("MinimumProratedQuantity")
            If Me.CanProrate Then
                Validate("MinimumProratedQuantity")
                If IsValid Then
                    ClearValidationErrors("MinimumProratedQuantity")
                    IsValidationErrorSummaryVisible = False
                End If
            Else
            End If
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Turning the flag on or off clears any rate error and asks views to read MilkSubstitutionRate
    ''' again, which zeros it when the flag is off.
    ''' </summary>
    Public Property CanSubstituteForMilk As Boolean
        Get
            Return m_FoodSubcategory.CanSubstituteForMilk
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.CanSubstituteForMilk = value
            RaisePropertyChanged("CanSubstituteForMilk")
            RaisePropertyChanged("MilkSubstitutionRate")
            ClearValidationErrors("MilkSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Like MinimumProratedQuantity, this getter writes 0 into the model whenever milk substitution
    ''' is off.
    ''' </summary>
    Public Property MilkSubstitutionRate As Decimal
        Get
            If Not m_FoodSubcategory.CanSubstituteForMilk Then
                m_FoodSubcategory.MilkSubstitutionRate = 0
            End If
            Return m_FoodSubcategory.MilkSubstitutionRate
        End Get
        Set(value As Decimal)
            m_FoodSubcategory.MilkSubstitutionRate = value
            ' The rate is validated only while substitution is enabled, so an off rate never shows
            ' the digit limit error.
            If Me.CanSubstituteForMilk Then
                Validate("MilkSubstitutionRate")
                If IsValid Then
                    ClearValidationErrors("MilkSubstitutionRate")
                    IsValidationErrorSummaryVisible = False
                End If
            End If
            RaisePropertyChanged("MilkSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the milk flag, applied to the egg rate.
    ''' </summary>
    Public Property CanSubstituteForEgg As Boolean
        Get
            Return m_FoodSubcategory.CanSubstituteForEgg
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.CanSubstituteForEgg = value
            RaisePropertyChanged("CanSubstituteForEgg")
            RaisePropertyChanged("EggSubstitutionRate")
            ClearValidationErrors("EggSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property


    Public Property EggSubstitutionRate As Decimal
        Get
            ' Forces the stored egg rate to 0 whenever egg substitution is off.
            If Not m_FoodSubcategory.CanSubstituteForEgg Then
                m_FoodSubcategory.EggSubstitutionRate = 0
            End If
            Return m_FoodSubcategory.EggSubstitutionRate
        End Get
        Set(value As Decimal)
            m_FoodSubcategory.EggSubstitutionRate = value
            If Me.CanSubstituteForEgg Then
                Validate("EggSubstitutionRate")
                If IsValid Then
                    ClearValidationErrors("EggSubstitutionRate")
                    IsValidationErrorSummaryVisible = False
                End If
            End If
            RaisePropertyChanged("EggSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property


    ''' <summary>
    ''' The juice flag and rate are stored in the model's CanSubstituteForCash and
    ''' CashSubstitutionRate members.
    ''' </summary>
    Public Property CanSubstituteForJuice As Boolean
        Get
            Return m_FoodSubcategory.CanSubstituteForCash
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.CanSubstituteForCash = value
            RaisePropertyChanged("CanSubstituteForJuice")
            RaisePropertyChanged("JuiceSubstitutionRate")
            ClearValidationErrors("JuiceSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property

    Public Property JuiceSubstitutionRate As Decimal
        Get
            ' Forces the stored cash rate to 0 whenever the flag is off.
            If Not m_FoodSubcategory.CanSubstituteForCash Then
                m_FoodSubcategory.CashSubstitutionRate = 0
            End If
            Return m_FoodSubcategory.CashSubstitutionRate
        End Get
        Set(value As Decimal)
            m_FoodSubcategory.CashSubstitutionRate = value
            If Me.CanSubstituteForJuice Then
                Validate("JuiceSubstitutionRate")
                If IsValid Then
                    ClearValidationErrors("JuiceSubstitutionRate")
                    IsValidationErrorSummaryVisible = False
                End If
            End If
            RaisePropertyChanged("JuiceSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the milk flag, applied to the baby food rate.
    ''' </summary>
    Public Property CanSubstituteForBabyFood As Boolean
        Get
            Return m_FoodSubcategory.CanSubstituteForBabyFood
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.CanSubstituteForBabyFood = value
            RaisePropertyChanged("CanSubstituteForBabyFood")
            RaisePropertyChanged("BabyFoodSubstitutionRate")
            ClearValidationErrors("BabyFoodSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property

    Public Property BabyFoodSubstitutionRate As Decimal
        Get
            ' Forces the stored baby food rate to 0 whenever baby food substitution is off.
            If Not m_FoodSubcategory.CanSubstituteForBabyFood Then
                m_FoodSubcategory.BabyFoodSubstitutionRate = 0
            End If
            Return m_FoodSubcategory.BabyFoodSubstitutionRate
        End Get
        Set(value As Decimal)
            m_FoodSubcategory.BabyFoodSubstitutionRate = value
            If Me.CanSubstituteForBabyFood Then
                Validate("BabyFoodSubstitutionRate")
                If IsValid Then
                    ClearValidationErrors("BabyFoodSubstitutionRate")
                    IsValidationErrorSummaryVisible = False
                End If
            End If
            RaisePropertyChanged("BabyFoodSubstitutionRate")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Only the local field changes here; the model gets the value during UpdateFoodSubcategory.
    ''' </summary>
    Public Property CanRoundUp As Boolean
        Get
            Return m_CanRoundUp
        End Get
        Set(value As Boolean)
            m_CanRoundUp = value
            RaisePropertyChanged("CanRoundUp")
            PageIsDirty = True
        End Set
    End Property

    Public Property IsExcessFrontLoaded As Boolean
        Get
            Return m_FoodSubcategory.IsExcessFrontLoaded
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.IsExcessFrontLoaded = value
            RaisePropertyChanged("IsExcessFrontLoaded")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Keeps the distribution rule choices in step with this flag. While the flag is set, the ID 3
    ''' rule is removed from FoodDistributionRules; clearing the flag restores it.
    ''' </summary>
    Public Property ExcludeFromFamilyAggregation As Boolean
        Get
            Return m_FoodSubcategory.ExcludeFromFamilyAggregation
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.ExcludeFromFamilyAggregation = value
            If value Then
                If FoodDistributionRules.Contains(Me.m_QuantityOnSpecificFIDistributionRule) Then
                    ' If the rule being removed is the current selection, the selection moves to
                    ' the first rule before removal. The combo box then never shows a rule that is
                    ' missing from its list.
                    If Me.FoodDistributionRule IsNot Nothing AndAlso Me.FoodDistributionRule.ID = Me.m_QuantityOnSpecificFIDistributionRule.ID Then
                        Me.FoodDistributionRule = Me.FoodDistributionRules(0)
                    End If
                    FoodDistributionRules.Remove(Me.m_QuantityOnSpecificFIDistributionRule)
                End If
            Else
                ' The Contains checks make repeated assignments of the same value harmless, with
                ' no duplicate adds and no failed removes.
                If Not FoodDistributionRules.Contains(Me.m_QuantityOnSpecificFIDistributionRule) Then
                    FoodDistributionRules.Add(Me.m_QuantityOnSpecificFIDistributionRule)
                    ' Add puts the rule at the end. With three other rules left, it lands at index
                    ' 3, and Move(3, 2) places it at index 2.
                    FoodDistributionRules.Move(3, 2)
                End If
            End If
            RaisePropertyChanged("ExcludeFromFamilyAggregation")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Writes through to the model without raising a change notification.
    ''' </summary>
    Public Property ProrationType As ProrationType
        Get
            Return m_FoodSubcategory.ProrationType
        End Get
        Set(value As ProrationType)
            m_FoodSubcategory.ProrationType = value
            PageIsDirty = True
        End Set
    End Property

    Public Property UnitOfMeasure As Lookup.UnitOfMeasure
        Get
            ' Each read builds a new Lookup.UnitOfMeasure wrapper around the model's value, so the
            ' returned object is never the one last assigned.
            m_UnitOfMeasure = New Lookup.UnitOfMeasure(m_FoodSubcategory.UnitOfMeasure)
            Return m_UnitOfMeasure
        End Get
        Set(value As Lookup.UnitOfMeasure)
            m_UnitOfMeasure = value

            ' Nothing clears the model's unit. Otherwise the wrapped UnitOfMeasureModel is stored.
            If value IsNot Nothing Then
                m_FoodSubcategory.UnitOfMeasure = value.UnitOfMeasureModel
            Else
                m_FoodSubcategory.UnitOfMeasure = Nothing
            End If
            PageIsDirty = True
        End Set
    End Property

    Public Property DisplayOrder As Nullable(Of Integer)
        Get
            Return m_FoodSubcategory.DisplayOrder
        End Get
        Set(value As Nullable(Of Integer))
            m_FoodSubcategory.DisplayOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Both this and AllowOrOption come from the model's IsFormula flag and are always opposite
    ''' values.
    ''' </summary>
    Public ReadOnly Property RequiresReconstitutedFluidOunces As Boolean
        Get
            Return m_FoodSubcategory.IsFormula
        End Get
    End Property

    Public ReadOnly Property AllowOrOption As Boolean
        Get
            Return Not m_FoodSubcategory.IsFormula
        End Get
    End Property

#Region "Alternate Subcategory"

    ''' <summary>
    ''' Clearing CanAlter also clears the alternate subcategory, so the model keeps no alternate for
    ''' a subcategory that may not alter.
    ''' </summary>
    Public Overridable Property CanAlter As Boolean
        Get
            Return m_FoodSubcategory.CanAlter
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.CanAlter = value
            If Not value Then
                Me.AlternateSubcategory = Nothing
                RaisePropertyChanged("AlternateSubcategory")
            End If
            RaisePropertyChanged("CanAlter")
            PageIsDirty = True
        End Set
    End Property


    Public Overridable ReadOnly Property IsFormula As Boolean
        Get
            Return m_FoodSubcategory.IsFormula
        End Get
    End Property

    Public Overridable Property AlternateSubcategory As FoodSubcategory
        Get

            ' Each read reloads the alternate from its stored ID through
            ' FoodSubcategory.GetFoodSubcategory. The field is only a cache of the last lookup.
            If m_FoodSubcategory.AlternateSubcategory.HasValue Then
                m_AlternateSubcategory = FoodSubcategory.GetFoodSubcategory(m_FoodSubcategory.AlternateSubcategory.Value)
            Else
                m_AlternateSubcategory = Nothing
            End If
            Return m_AlternateSubcategory
        End Get
        Set(value As FoodSubcategory)
            m_AlternateSubcategory = value
            ' A cleared selection is stored as 0, not Nothing. This goes with the HasValue check
            ' in the getter.
            m_FoodSubcategory.AlternateSubcategory = If(value Is Nothing, 0, value.ID)
            RaisePropertyChanged("AlternateSubcategory")
            ClearValidationErrors("AlternateSubcategory")
            PageIsDirty = True
        End Set
    End Property


#End Region

#Region "Choose Optional Subcategory"


    ''' <summary>
    ''' Clearing CanChooseOptional also clears the optional subcategory, in the same way as
    ''' CanAlter.
    ''' </summary>
    Public Overridable Property CanChooseOptional As Boolean
        Get
            Return m_FoodSubcategory.CanChooseOptional
        End Get
        Set(value As Boolean)
            m_FoodSubcategory.CanChooseOptional = value
            If Not value Then
                Me.ChooseOptionalSubcategory = Nothing
                RaisePropertyChanged("ChooseOptionalSubcategory")
            End If
            RaisePropertyChanged("CanChooseOptional")
            PageIsDirty = True
        End Set
    End Property


    ''' <summary>
    ''' Like AlternateSubcategory, this reloads from the stored ID on each read, and a cleared value
    ''' is stored as 0.
    ''' </summary>
    Public Overridable Property ChooseOptionalSubcategory As FoodSubcategory
        Get
            If m_FoodSubcategory.ChooseOptionalSubcategory.HasValue Then
                m_ChooseOptionalSubcategory = FoodSubcategory.GetFoodSubcategory(m_FoodSubcategory.ChooseOptionalSubcategory.Value)
            Else
                m_ChooseOptionalSubcategory = Nothing
            End If
            Return m_ChooseOptionalSubcategory
        End Get
        Set(value As FoodSubcategory)
            m_ChooseOptionalSubcategory = value
            m_FoodSubcategory.ChooseOptionalSubcategory = If(value Is Nothing, 0, value.ID)
            RaisePropertyChanged("ChooseOptionalSubcategory")
            ClearValidationErrors("ChooseOptionalSubcategory")
            PageIsDirty = True
        End Set
    End Property


#End Region


#Region "Audit Information"
    Public Property CreatedDate As Date
        Get
            Return m_FoodSubcategory.CreatedDate
        End Get
        Set(value As Date)
            m_FoodSubcategory.CreatedDate = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Gets the FoodDistributionRules value
    ''' </summary>
    Public ReadOnly Property FoodDistributionRules As ObservableCollection(Of Tormevo.Model.Lookup.FoodDistributionRule)
        Get
            ' Loaded once from Configuration.Current into a new ObservableCollection. Later
            ' removals and additions affect only this screen's copy.
            If m_FoodDistributionRules Is Nothing Then
                Dim _FoodDistributionRules As IList(Of Tormevo.Model.Lookup.FoodDistributionRule) = Tormevo.Model.Configuration.Current.FoodDistributionRules
                m_FoodDistributionRules = New ObservableCollection(Of Tormevo.Model.Lookup.FoodDistributionRule)(_FoodDistributionRules)
            End If
            Return m_FoodDistributionRules
        End Get
    End Property

    Public Property FoodDistributionRule As Tormevo.Model.Lookup.FoodDistributionRule
        Get
            Return m_FoodSubcategory.FoodDistributionRule
        End Get
        Set(value As Tormevo.Model.Lookup.FoodDistributionRule)
            ' A Nothing selection is ignored, which keeps the model's current rule. A change also
            ' refreshes the header, unit visibility, quantity enabled state and RotateSelected
            ' values that depend on it.
            If value IsNot Nothing Then
                m_FoodSubcategory.FoodDistributionRule = value
                PageIsDirty = True
                RaisePropertyChanged("FoodDistributionRule",
                                     "FoodDistributionQuantityHeader",
                                     "FoodDistributionUnitVisible",
                                     "FoodDistributionQuantityEnabled",
                                     "RotateSelected")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every change clears and validates the value and sets PageIsDirty. The value is saved only
    ''' through UpdateFoodSubcategory.
    ''' </summary>
    Public Property MaximumQuantityPerFI As Nullable(Of Decimal)
        Get
            Return m_MaximumQuantityPerFI
        End Get
        Set(value As Nullable(Of Decimal))
            m_MaximumQuantityPerFI = value
            PageIsDirty = True
            ClearValidationErrors("MaximumQuantityPerFI")
            Validate("MaximumQuantityPerFI")
            RaisePropertyChanged("MaximumQuantityPerFI")
        End Set
    End Property

    Public ReadOnly Property FoodDistributionQuantityHeader As String
        Get
            ' The column header depends on the rule ID. ID 3 gives "Check Number", and any other
            ' rule or no rule gives "Max Quantity Per Check".
            If m_FoodSubcategory.FoodDistributionRule IsNot Nothing _
                    AndAlso m_FoodSubcategory.FoodDistributionRule.ID = 3 _
            Then
                Return "Check Number"
            End If
            Return "Max Quantity Per Check"
        End Get
    End Property

    ''' <summary>
    ''' The unit is hidden only for the rule with ID 3, which matches the header switch above.
    ''' </summary>
    Public ReadOnly Property FoodDistributionUnitVisible As Boolean
        Get
            Return m_FoodSubcategory.FoodDistributionRule Is Nothing OrElse
                m_FoodSubcategory.FoodDistributionRule.ID <> 3
        End Get
    End Property

    ''' <summary>
    ''' The quantity can be entered only after a distribution rule is chosen.
    ''' </summary>
    Public ReadOnly Property FoodDistributionQuantityEnabled As Boolean
        Get
            Return m_FoodSubcategory.FoodDistributionRule IsNot Nothing
        End Get
    End Property

    Public Property FoodAuthorizationTimeframeVM As FoodAuthorizationTimeframe
        Get
            Return m_FoodAuthorizationTimeframeVM
        End Get
        Set(ByVal value As FoodAuthorizationTimeframe)
            m_FoodAuthorizationTimeframeVM = value
            RaisePropertyChanged("FoodAuthorizationTimeframeVM")
        End Set
    End Property

    Public Property FoodPurchaseSizeControlVM As FoodPurchaseSizeControlVM
        Get
            Return m_FoodPurchaseSizeControlVM
        End Get
        Set(ByVal value As FoodPurchaseSizeControlVM)
            m_FoodPurchaseSizeControlVM = value
            RaisePropertyChanged("FoodPurchaseSizeControlVM")
        End Set
    End Property


    ''' <summary>
    ''' Each FoodResultHelper wraps one food and tracks its own dirty flag, and the PageIsDirty
    ''' getter reads that flag.
    ''' </summary>
    Public Property FoodResults As ObservableCollection(Of FoodResultHelper)
        Get
            Return m_FoodResults
        End Get
        Set(value As ObservableCollection(Of FoodResultHelper))
            m_FoodResults = value
            RaisePropertyChanged("FoodResults")
        End Set
    End Property

    Public Property FoodSubcategoryDescription As List(Of FoodSubcategory)
        Get
            Return m_FoodSubcategoryDescription
        End Get
        Set(ByVal value As List(Of FoodSubcategory))
            m_FoodSubcategoryDescription = value
        End Set
    End Property

    Public Property FoodSubcategoryDescriptionByFoodCategory As List(Of FoodSubcategory)
        Get
            Return m_FoodSubcategoryDescriptionItem
        End Get
        Set(ByVal value As List(Of FoodSubcategory))
            m_FoodSubcategoryDescriptionItem = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning the category list also rebuilds FoodSubcategoryDescriptionByFoodCategory, so the
    ''' two lists stay in step.
    ''' </summary>
    Public Property FoodCategoryDescription As List(Of FoodCategory)
        Get
            Return m_FoodCategoryDescription
        End Get
        Set(ByVal value As List(Of FoodCategory))
            m_FoodCategoryDescription = value
            GetFoodSubcategoryDescriptionForSelectedCategory()
        End Set
    End Property

    Public ReadOnly Property ChooseOptionalCategoryID As Integer
        Get
            Return ChooseOptionalSubcategory.FoodCategory.ID
        End Get
    End Property

    ''' <summary>
    ''' Changing the category sets PageIsDirty and reloads the subcategory choices for that
    ''' category.
    ''' </summary>
    Public Property SelectedFoodCategory As FoodCategory
        Get
            Return m_FoodCategory
        End Get
        Set(ByVal value As FoodCategory)
            m_FoodCategory = value
            PageIsDirty = True
            GetFoodSubcategoryDescriptionForSelectedCategory()
        End Set
    End Property
    Public Property PurchaseSizeResults As ObservableCollection(Of FoodPurchaseSize)
        Get
            Return m_PurchaseSizeResults
        End Get
        Set(ByVal value As ObservableCollection(Of FoodPurchaseSize))
            m_PurchaseSizeResults = value
            RaisePropertyChanged("PurchaseSizeResults")
        End Set
    End Property

    Private m_SelectedFoodPurchaseSize As FoodPurchaseSize
    ''' <summary>
    ''' The purchase size row picked in the grid. OnDelete checks that one is selected, and
    ''' OnDeleteConfirmation deletes it.
    ''' </summary>
    Public Property SelectedItem As FoodPurchaseSize
        Get
            Return m_SelectedFoodPurchaseSize
        End Get
        Set(value As FoodPurchaseSize)
            m_SelectedFoodPurchaseSize = value
            RaisePropertyChanged("SelectedItem")
            ' Clearing the error here removes the "select a row" message once the user picks a
            ' row.
            ClearValidationErrors("SelectedItem")
        End Set
    End Property

    Public Property IsDeleteButtonEnable As Boolean
        Get
            ' A read-only page always disables delete, whatever the stored flag says.
            Return m_IsDeleteButtonEnable AndAlso Not Me.PageIsReadOnly
        End Get
        Set(value As Boolean)
            m_IsDeleteButtonEnable = value
        End Set
    End Property

#Region "Authorizations"

    Private m_Authorizations As ObservableCollection(Of AuthorizationTimeframe)

    ''' <summary>
    ''' Loaded lazily the first time it is read. Setting m_Authorizations back to Nothing and
    ''' raising a change forces a fresh load from the data layer.
    ''' </summary>
    Public ReadOnly Property AuthorizationTimeframes As ObservableCollection(Of AuthorizationTimeframe)
        Get
            ' Neither the loaded collection nor m_FoodSubcategory can be Nothing here; otherwise
            ' the result is Nothing.
            If m_Authorizations Is Nothing And m_FoodSubcategory IsNot Nothing Then
                m_Authorizations = New ObservableCollection(Of AuthorizationTimeframe)
                Dim _Items As List(Of Model.FoodSubcategoryAuthorization) = Model.FoodSubcategoryAuthorization.GetAuthorizations(m_FoodSubcategory.FoodCategoryID, m_FoodSubcategory.ID)
                For Each _Item As Model.FoodSubcategoryAuthorization In _Items
                    Dim _FSAuthTimeframe As New AuthorizationTimeframe(_Item)
                    m_Authorizations.Add(_FSAuthTimeframe)
                Next
            End If
            Return m_Authorizations
        End Get
    End Property

    ''' <summary>
    ''' Reports whether any timeframe has a start date equal to TormevoDate.Today. It loops over
    ''' m_Authorizations, so AuthorizationTimeframes must have been read first; a Nothing collection
    ''' throws.
    ''' </summary>
    Private Function AuthorizationDefinedThatAlreadStartsToday() As Boolean

        For Each _At As AuthorizationTimeframe In m_Authorizations
            ' Dates are held as strings, so blank and unparsable values are skipped before CDate
            ' converts them.
            If _At.StartDate.Length > 0 And IsDate(_At.StartDate) Then
                If CDate(_At.StartDate) = TormevoDate.Today Then
                    Return True
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Returns the latest parseable end date, or Nothing if there is none. For example, end dates A
    ''' and B with A earlier than B give B, and blank entries are ignored.
    ''' </summary>
    Private Function MaximumDefinedEndDate() As Nullable(Of Date)

        Dim _Result As Nullable(Of Date) = Nothing

        For Each _At As AuthorizationTimeframe In m_Authorizations
            If _At.EndDate.Length > 0 And IsDate(_At.EndDate) Then
                ' The first valid date seeds the result, and each later date replaces it only if
                ' it is later.
                If (_Result.HasValue AndAlso _Result < CDate(_At.EndDate)) OrElse Not _Result.HasValue Then
                    _Result = CDate(_At.EndDate)
                End If
            End If
        Next

        Return _Result

    End Function

    ''' <summary>
    ''' True if any parseable start date falls after TormevoDate.Today. Like the other helpers, it
    ''' needs m_Authorizations to be loaded.
    ''' </summary>
    Private Function AnyFutureAuthorizations() As Boolean

        Dim _Result As Boolean = False

        For Each _At As AuthorizationTimeframe In m_Authorizations
            If _At.StartDate.Length > 0 And IsDate(_At.StartDate) Then
                If CDate(_At.StartDate) > TormevoDate.Today Then
                    _Result = True
                End If
            End If
        Next

        Return _Result

    End Function

    Private m_SelectedTimeframe As AuthorizationTimeframe
    ''' <summary>
    ''' The timeframe row picked in the grid. Edit and delete both validate that one is selected.
    ''' </summary>
    Public Property SelectedTimeframe As AuthorizationTimeframe
        Get
            Return m_SelectedTimeframe
        End Get
        Set(value As AuthorizationTimeframe)
            m_SelectedTimeframe = value
            RaisePropertyChanged("SelectedTimeframe")
        End Set
    End Property

#End Region

#End Region

#Region "Functions"
    ''' <summary>
    ''' Wraps each food of the subcategory in a FoodResultHelper and adds it to FoodResults. A
    ''' Nothing or empty result leaves the collection empty.
    ''' </summary>
    Private Sub InitializeFoodRawData()
        Try
            Dim _Foods As List(Of Food) = Food.GetFoodsBySubcategoryMaintenanceONLY(Me.m_FoodSubcategory.ID)
            If _Foods IsNot Nothing AndAlso _Foods.Count() <> 0 Then
                For Each _Food As Food In _Foods
                    Dim _FoodResult As New FoodResultHelper(_Food)
                    FoodResults.Add(_FoodResult)
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds PurchaseSizeResults from the data layer and enables delete only when at least one
    ''' purchase size exists. Each add or delete calls this again to refresh the grid.
    ''' </summary>
    Private Sub GetPurchaseSizeDetails()

        Try
            PurchaseSizeResults = New ObservableCollection(Of FoodPurchaseSize)(m_FoodPurchaseSize.GetPurchaseSizes(m_FoodSubcategory.ID))
            If PurchaseSizeResults.Count = 0 Then
                ' IsDeleteButtonEnable has no notification in its setter, so the change is raised
                ' here by hand.
                IsDeleteButtonEnable = False
                RaisePropertyChanged("IsDeleteButtonEnable")
            Else
                IsDeleteButtonEnable = True
                RaisePropertyChanged("IsDeleteButtonEnable")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub GetFoodSubcategoryDescription()
        ' Lists the other subcategories of this subcategory's own category. The subcategory itself
        ' is left out of the choices.
        FoodSubcategoryDescription = FoodSubcategory.GetFoodSubcategories(m_FoodSubcategory.FoodCategory.ID).Where(Function(x) x.ID <> m_FoodSubcategory.ID).ToList()
    End Sub

    ''' <summary>
    ''' Lists the subcategories of the selected category, or of the subcategory's own category when
    ''' none is selected. The current subcategory is always left out.
    ''' </summary>
    Private Sub GetFoodSubcategoryDescriptionForSelectedCategory()
        If SelectedFoodCategory IsNot Nothing Then
            FoodSubcategoryDescriptionByFoodCategory = FoodSubcategory.GetFoodSubcategories(SelectedFoodCategory.ID).Where(Function(x) x.ID <> m_FoodSubcategory.ID).ToList()
        Else
            FoodSubcategoryDescriptionByFoodCategory = FoodSubcategory.GetFoodSubcategories(m_FoodSubcategory.FoodCategory.ID).Where(Function(x) x.ID <> m_FoodSubcategory.ID).ToList()
        End If
        RaisePropertyChanged("FoodSubcategoryDescriptionByFoodCategory")
    End Sub

    ''' <summary>
    ''' Assigning through the property also rebuilds the category-filtered subcategory list.
    ''' </summary>
    Private Sub GetFoodCategoryDescription()
        FoodCategoryDescription = FoodCategory.GetAllFoodCategories()
    End Sub

    Private Sub UpdateFoodDetails()
        ' Sends every wrapped food to the data layer in one call, whether or not its row is dirty.
        m_Food.UpdateFoodDetails(FoodResults.Select(Function(o) o.Food).ToList)
    End Sub

    ''' <summary>
    ''' Copies the locally held fields onto the model and saves the subcategory first. After that it
    ''' updates the maximum quantity record linked to the subcategory's distribution rule.
    ''' </summary>
    Private Sub UpdateFoodSubcategory()
        m_FoodSubcategory.Description = Me.Description
        m_FoodSubcategory.CanRoundUp = Me.CanRoundUp
        m_FoodSubcategory.CanProrate = Me.CanProrate
        m_FoodSubcategory.SaveFoodSubcategory()
        ' Read from the model after SaveFoodSubcategory has run.
        Dim _FoodDistributionRuleMaxQtyPerFI As Model.FoodDistributionRuleMaximumQuantityPerFI = m_FoodSubcategory.FoodDistributionRuleMaximumQuantityPerFI
        If _FoodDistributionRuleMaxQtyPerFI IsNot Nothing Then ' Should not occure, but for protection
            Dim _LMaximumQuantityPerFI As Model.Lookup.MaximumQuantityPerFI = _FoodDistributionRuleMaxQtyPerFI.MaximumQuantityPerFI
            If _LMaximumQuantityPerFI IsNot Nothing Then
                ' An empty maximum quantity is saved as 0. For example, clearing the field and
                ' saving writes MaximumQuantity = 0.
                _LMaximumQuantityPerFI.MaximumQuantity =
                    If(Me.MaximumQuantityPerFI.HasValue, Me.MaximumQuantityPerFI.Value, 0)
                _LMaximumQuantityPerFI.SaveOrUpdate()
            End If
            ' Runs even when the inner MaximumQuantityPerFI lookup is Nothing, so the link record
            ' is always added or updated.
            _FoodDistributionRuleMaxQtyPerFI.AddOrUpdate()
        End If
    End Sub

    Private Sub DeleteFoodPurchase()
        m_FoodPurchaseSize.DeleteFoodPurchaseSize()
        RaisePropertyChanged("PurchaseSizeResults")
    End Sub

#End Region

#Region "Commands"

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            ' A new RelayCommand is returned on each read. It has no can-execute check, unlike the
            ' other commands.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Runs the full validation pass, then saves foods and the subcategory, resets dirty state and
    ''' returns to the search page. Nothing is saved if any validation error remains.
    ''' </summary>
    Private Sub OnSave(NavigateTo As Object)

        ' Clearing every error first means errors left over from earlier property edits do not
        ' block the save.
        ClearAllValidationErrors()
        ConditionsToValidate()

        If IsValid Then
            IsValidationErrorSummaryVisible = False
        End If

        If IsValid Then

            ' Foods are saved before the subcategory. If the subcategory save throws, the food
            ' changes are already written.
            UpdateFoodDetails()
            UpdateFoodSubcategory()

            PostStatusMessage(StringTable.Food.DistributionRules.InformationalMessages.UpdateSuccessful)
            ' Clears the base flag and then every row's flag. The combined PageIsDirty getter
            ' would otherwise still report the page as dirty.
            MyBase.PageIsDirty = False
            For Each _Items As FoodResultHelper In FoodResults
                _Items.PageIsDirty = False
            Next
            ' Navigation is published only after a successful save. On validation failure the user
            ' stays on the page with the errors shown.
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("SearchApprovedFoodItems")

        End If

    End Sub

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Cancel is enabled only when SecurityManager grants update access for this screen's
            ' code. It leaves without saving.
            Return New RelayCommand(AddressOf OnCancel, Function() SecurityManager.HasUpdateAccess(40024, True))
        End Get
    End Property

    Private Sub OnCancel(NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish("SearchApprovedFoodItems")
    End Sub

#End Region

#Region "Authorizations"

    Public ReadOnly Property AuthorizationPopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAuthorizationPopup, Function() SecurityManager.HasAccess(40024, True))
        End Get
    End Property

    ''' <summary>
    ''' Opens a popup for adding a timeframe. It passes the formula flag, the subcategory ID and the
    ''' three facts about existing timeframes, so the popup can check the new entry against them.
    ''' </summary>
    Private Sub OnAuthorizationPopup(ByVal param As Object)
        Me.MessageBoxVM = New MessageBoxVM
        ' The helper functions read m_Authorizations, so the timeframe list must already be loaded
        ' before this popup opens.
        Me.FoodAuthorizationTimeframeVM = New FoodAuthorizationTimeframe(m_FoodSubcategory.IsFormula, m_FoodSubcategory.ID, AuthorizationDefinedThatAlreadStartsToday(), MaximumDefinedEndDate(), AnyFutureAuthorizations()) With {.ShowPopup = True}
        Me.FoodAuthorizationTimeframeVM.MessageBoxVM = Me.MessageBoxVM
        ' The handler is attached to the new popup instance. Each popup created gets exactly one
        ' subscription to OnAuthorizationPopupSave.
        AddHandler Me.FoodAuthorizationTimeframeVM.OKCommand, AddressOf OnAuthorizationPopupSave
    End Sub

    ''' <summary>
    ''' Handles OK from both the add and edit popups. It builds an authorization from the popup's
    ''' values, saves it under the subcategory's category and reloads the timeframe list.
    ''' </summary>
    Private Sub OnAuthorizationPopupSave()
        Dim _Auth As New Model.FoodSubcategoryAuthorization
        _Auth.ID = m_FoodAuthorizationTimeframeVM.AuthorizationID
        _Auth.StartDate = m_FoodAuthorizationTimeframeVM.AuthorizationStartDate
        _Auth.EndDate = m_FoodAuthorizationTimeframeVM.AuthorizationEndDate
        ' A zero RFO value leaves ReconstitutedFluidOunces at its default rather than storing 0.
        If m_FoodAuthorizationTimeframeVM.RFO <> 0 Then
            _Auth.ReconstitutedFluidOunces = m_FoodAuthorizationTimeframeVM.RFO
        End If
        _Auth.FoodSubcategoryID = m_FoodSubcategory.ID
        ' SaveAuthorization returns the stored ID, which replaces the ID taken from the popup.
        _Auth.ID = Model.FoodSubcategoryAuthorization.SaveAuthorization(_Auth, m_FoodSubcategory.FoodCategoryID)
        PostStatusMessage("Authorization Timeframe has saved successfully.")

        ' Dropping the cache makes the next read of AuthorizationTimeframes load from the data
        ' layer again, so the saved change shows up.
        m_Authorizations = Nothing
        RaisePropertyChanged("AuthorizationTimeframes")
    End Sub

    Public ReadOnly Property AuthorizationTimeframeEditCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAuthorizationTimeframeEdit, Function() SecurityManager.HasUpdateAccess(40024, True))
        End Get
    End Property

    ''' <summary>
    ''' Opens the same popup pre-filled with the selected timeframe. Unlike the add path, it passes
    ''' no "already starts today" flag.
    ''' </summary>
    Private Sub OnAuthorizationTimeframeEdit(ByVal param As Object)

        ' An error is shown when no timeframe row is selected, and the popup is not opened.
        Validate("SelectedTimeframe")
        If IsValid Then IsValidationErrorSummaryVisible = False

        If IsValid Then
            Me.MessageBoxVM = New MessageBoxVM
            Me.FoodAuthorizationTimeframeVM = New FoodAuthorizationTimeframe(m_FoodSubcategory.IsFormula, SelectedTimeframe, MaximumDefinedEndDate(), AnyFutureAuthorizations()) With {.ShowPopup = True}
            Me.FoodAuthorizationTimeframeVM.MessageBoxVM = Me.MessageBoxVM
            AddHandler Me.FoodAuthorizationTimeframeVM.OKCommand, AddressOf OnAuthorizationPopupSave
        End If

    End Sub

    Public ReadOnly Property AuthorizationTimeframeDeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAuthorizationTimeframeDelete, Function() SecurityManager.HasAccess(40054, True))
        End Get
    End Property

    ''' <summary>
    ''' Asks for confirmation before deleting. The actual delete happens in
    ''' OnAuthorizationTimeframeDeleteConfirmation.
    ''' </summary>
    Private Sub OnAuthorizationTimeframeDelete(ByVal param As Object)

        Validate("SelectedTimeframe")
        If IsValid Then IsValidationErrorSummaryVisible = False

        If IsValid Then

            ShowMessageBox("Are you sure you wish to delete the selected Timeframe?", "Authorization Timeframe Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnAuthorizationTimeframeDeleteConfirmation, False)

        End If

    End Sub

    ''' <summary>
    ''' On Yes, deletes the selected timeframe in the data layer and removes it from the cached
    ''' list, without reloading the list.
    ''' </summary>
    Private Sub OnAuthorizationTimeframeDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        Select Case e.Result
            Case MessageBoxResult.Yes
                Model.FoodSubcategoryAuthorization.DeleteAuthorization(Me.SelectedTimeframe.AuthorizationID, m_FoodSubcategory.FoodCategoryID)
                ' Removing it from the cached list updates the grid at once. m_Authorizations must
                ' be loaded, which it is whenever a row could be selected.
                Me.m_Authorizations.Remove(SelectedTimeframe)
                PostStatusMessage("Authorization Timeframe has been deleted.")
                RaisePropertyChanged("AuthorizationTimeframes")
            Case MessageBoxResult.No
                ' Do nothing
        End Select

    End Sub

#End Region

#Region "Purchase Size"


    Public ReadOnly Property FoodPurchaseSizePopupCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnFoodPurchasePopup, Function() SecurityManager.HasAccess(40024, True))
        End Get
    End Property

    ''' <summary>
    ''' Opens the add purchase size popup with a shared MessageBoxVM and links its OKCommand to
    ''' OnPopupSave.
    ''' </summary>
    Private Sub OnFoodPurchasePopup(ByVal param As Object)
        Me.MessageBoxVM = New MessageBoxVM
        Me.FoodPurchaseSizeControlVM = New FoodPurchaseSizeControlVM With {.ShowPopup = True}
        Me.FoodPurchaseSizeControlVM.MessageBoxVM = Me.MessageBoxVM
        AddHandler Me.FoodPurchaseSizeControlVM.OKCommand, AddressOf OnPopupSave
    End Sub

    ''' <summary>
    ''' Copies the name and conversion factor from the popup onto the shared m_FoodPurchaseSize,
    ''' adds it under this subcategory and reloads the grid.
    ''' </summary>
    Private Sub OnPopupSave()
        m_FoodPurchaseSize.Name = m_FoodPurchaseSizeControlVM.Name
        ' CDec throws if the popup's ConversionFactor cannot be converted to Decimal.
        m_FoodPurchaseSize.ConversionFactor = CDec(m_FoodPurchaseSizeControlVM.ConversionFactor)
        m_FoodPurchaseSize.AddFoodPurchaseSize(m_FoodSubcategory.ID)
        GetPurchaseSizeDetails()
    End Sub

    Public ReadOnly Property FoodPurchaseSizeDeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, Function() SecurityManager.HasUpdateAccess(40024, True))
        End Get
    End Property

    ''' <summary>
    ''' Checks that a purchase size row is selected and then asks for confirmation. Deleting happens
    ''' in OnDeleteConfirmation.
    ''' </summary>
    Private Sub OnDelete(ByVal param As Object)

        Validate("SelectedItem")
        If IsValid Then IsValidationErrorSummaryVisible = False

        If IsValid Then

            ShowMessageBox(StringTable.Food.DistributionRules.PromptMessages.DeleteConfirmation, StringTable.Food.DistributionRules.InformationalMessages.DeleteDistributionRule, MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteConfirmation, False)

        End If

    End Sub

    ''' <summary>
    ''' On Yes, deletes the selected purchase size and reloads the grid, which also updates the
    ''' delete button's enabled state.
    ''' </summary>
    Private Sub OnDeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        Select Case e.Result
            Case MessageBoxResult.Yes
                Dim _FoodPurchaseSize As New FoodPurchaseSize
                ' The new instance created above is replaced at once, so the object deleted is
                ' SelectedItem itself.
                _FoodPurchaseSize = SelectedItem
                _FoodPurchaseSize.DeleteFoodPurchaseSize()
                PostStatusMessage(StringTable.Food.MaintainApprovedFoods.InformationalMessages.DeleteSuccess)
                GetPurchaseSizeDetails()
            Case MessageBoxResult.No
                ' Do nothing
        End Select

    End Sub


#End Region

#Region "StatusMessage"

    ''' <summary>
    ''' Sends an informational status message through the event aggregator instead of showing a
    ''' dialog.
    ''' </summary>
    Private Sub PostStatusMessage(msgTxt As String)
        Dim e = New Events.StatusMessageEventArgs(msgTxt, Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
        EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(e)
    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Validates only the fields that are active. Rates and quantities are checked only when their
    ''' flags are set, and the alternate subcategory only when CanAlter is set.
    ''' </summary>
    Private Sub ConditionsToValidate()
        If CanProrate Then
            Validate("MinimumProratedQuantity")
        End If
        If CanSubstituteForMilk Then
            Validate("MilkSubstitutionRate")
        End If
        If CanAlter Then
            Validate("AlternateSubcategory")
        End If
        If m_FoodSubcategory.IsFormula Then
            Validate("ReconstitutedFluidOunces")
        End If
        ' Description is validated here only if its setter never ran, since the setter already
        ' validates each edit.
        If Not HasBeenValidated("Description") Then
            Validate("Description")
        End If
    End Sub

    ''' <summary>
    ''' Checks one property by name and adds at most one error for it. Any error also turns on the
    ''' error summary. Names with no branch only clear existing errors.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ' Clearing first lets repeated calls for the same property replace errors instead of
        ' adding more.
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "SelectedItem") Then
            If SelectedItem Is Nothing Then
                AddValidationError(propertyName, StringTable.FoodSubCategory.SelectedItem, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If
        ElseIf String.Equals(propertyName, "SelectedTimeframe") Then
            If SelectedTimeframe Is Nothing Then
                AddValidationError(propertyName, "Make a selection in the grid by clicking in the row before hitting the delete button", MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If
        ElseIf String.Equals(propertyName, "MinimumProratedQuantity") Then
            ' Zero is rejected. Because the getter returns 0 whenever prorating is off, this check
            ' is only called while CanProrate is set.
            If MinimumProratedQuantity = 0 Then
                AddValidationError(propertyName, StringTable.FoodSubCategory.MinimumProratedQuantity, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("MinimumProratedQuantity")
            End If
        ElseIf String.Equals(propertyName, "MilkSubstitutionRate") Then
            ' Counts digits in the rate's text form. Decimal keeps its scale, so 1.50 becomes
            ' "1.50" and counts as two decimal places.
            Dim s As String = MilkSubstitutionRate.ToString()
            Dim i As Integer = s.IndexOf(".")

            ' If there is no dot, i is -1 and Substring(0) covers the whole string. For example,
            ' "5" then counts as one decimal place and one whole digit.
            Dim NumberOfDecimalPlaces As Integer = s.Substring(i + 1).Length()

            Dim NumberOfWholeNumber As Integer
            If i > 0 Then
                NumberOfWholeNumber = s.Substring(0, i).Length()
            Else
                NumberOfWholeNumber = s.Length()
            End If

            ' At most two whole digits and seven decimal places are allowed. For example, 12.5
            ' passes, while 123.4 fails on its three whole digits.
            If (NumberOfWholeNumber > 2 Or NumberOfDecimalPlaces > 7) Then
                AddValidationError(propertyName, StringTable.FoodSubCategory.MilkSubstitutionRate, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("MilkSubstitutionRate")
            End If

        ElseIf String.Equals(propertyName, "AlternateSubcategory") Then
            ' Only reached when CanAlter is set, and then an alternate subcategory must be chosen.
            If AlternateSubcategory Is Nothing Then
                AddValidationError(propertyName, StringTable.FoodSubCategory.AlternateSubcategory, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If
        ElseIf String.Equals(propertyName, "Description") Then
            ' Blank or whitespace-only descriptions are required errors. Longer ones are checked
            ' against the two printed line rule below.
            If String.IsNullOrWhiteSpace(Description) Then
                AddValidationError(propertyName, StringTable.FoodSubCategory.SubcategoryDescriptionRequired, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
                RaisePropertyChanged("Description")
            ElseIf Description.Length > 50 Then
                ' Finds the last space in the first 50 characters, which marks where the first
                ' printed line would wrap.
                Dim prevWordPos As Integer = Description.Substring(0, 50).LastIndexOf(" ")
                ' The rest after that space must be 50 characters or fewer. For example, a 60
                ' character description with a space at index 45 leaves 15 and passes, while one
                ' with no space gives -1, so 61 fails. The check is skipped when EBT is enabled.
                If (Description.Trim().Length() - prevWordPos) > 50 And Not SystemConfiguration.Current.IsEBTEnabled Then
                    AddValidationError(propertyName, "The Description will not fit on 2 printed check lines. Please decrease the description's length.", MessageType.Erratum)
                    IsValidationErrorSummaryVisible = True
                    RaisePropertyChanged("Description")
                End If


            End If
        End If
    End Sub

#End Region

End Class
