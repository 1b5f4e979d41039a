Imports Tormevo.Clinic.Common
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.Common.EnumUtils
Imports Tormevo.Model

''' <summary>
''' Add and edit screen for a UPC or PLU record. All edits go to m_Upc. m_UpcOrig holds the original
''' record in edit mode and is Nothing when adding.
''' </summary>
Public Class UpcAddEditVM : Inherits ViewModelBase


#Region "Private Member Variables"

    Private m_IsEditMode As Boolean
    Private m_UpcOrig As UPC
    Private m_Upc As UPC
    Private m_AllFoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
    Private m_SelectedFoodCategory As FoodCategoryVM
    Private m_SelectedFoodSubcategory As FoodSubcategoryForUpcVM
    Private m_SelectedManufacturer As ManufacturerVM
    Private m_SelectedUnitOfMeasure As UnitOfMeasure
    Private m_SelectedPackageType As PackageType
    Private m_FoodCategories As IList(Of FoodCategoryVM)
    Private m_FoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
    Private m_Manufacturers As IList(Of ManufacturerVM)
    Private m_ApprovalHistory As Framework.ThreadSafeObservableCollection(Of UpcAuthorizationVM)
    Private m_IsUPCLengthPackageType As Boolean
    Private m_IsSaveSuccess As Boolean
    Private m_UPCList As List(Of UPC)
    Private m_IsPackageUPCEnabled As Boolean
    Private m_IsPackageEnabled As Boolean
    Private m_IsPLUUPCEnabled As Boolean
    Private m_IsCatSubCatEnabled As Boolean
    Private m_PricingTiers As List(Of FoodSubcategoryPricingTierVM)
    Private m_SelectedPricingTier As FoodSubcategoryPricingTierVM

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Gets a value indicating whether the view model is being used to edit
    ''' an existing UPC record. <c>True</c> when editing, <c>False</c> when adding.
    ''' </summary>
    ''' <value><c>True</c> when editing an existing record.</value>
    Public Property IsEditMode As Boolean
        Get
            Return m_IsEditMode
        End Get
        Private Set
            m_IsEditMode = Value
            RaisePropertyChanged("IsEditMode")
        End Set
    End Property

    ''' <summary>
    ''' Returns the original record, not the working copy. It changes only when a save succeeds.
    ''' </summary>
    Public ReadOnly Property UpcModel As UPC
        Get
            Return m_UpcOrig
        End Get
    End Property

    Public Property FoodCategories As IList(Of FoodCategoryVM)
        Get
            Return m_FoodCategories
        End Get
        Set
            m_FoodCategories = Value
            RaisePropertyChanged("FoodCategories")
        End Set
    End Property

    Public Property FoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
        Get
            Return m_FoodSubcategories
        End Get
        Set(value As IList(Of FoodSubcategoryForUpcVM))
            m_FoodSubcategories = value
            RaisePropertyChanged("FoodSubcategories")
        End Set
    End Property

    Public Property Manufacturers As IList(Of ManufacturerVM)
        Get
            Return m_Manufacturers
        End Get
        Set
            m_Manufacturers = Value
            RaisePropertyChanged("Manufacturers")
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the UPC code.
    ''' </summary>
    ''' <value>UPC code of the food product.</value>
    Public Property UpcCode As String
        Get
            Return m_Upc.Code
        End Get
        Set(value As String)
            ' Trimming before storing makes whitespace-only input count as empty in validation.
            If value IsNot Nothing Then value = value.Trim()
            m_Upc.Code = value
            Validate("UpcCode")
            ' Package type visibility depends on the code length, so it is recomputed on every
            ' code change, and likewise on the UPC/PLU switch.
            SetPackageTypeVisiblity()
            RaisePropertyChanged("UpcCode")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the UPC description.
    ''' </summary>
    ''' <value>UPC description of the food product.</value>
    Public Property Description As String
        Get
            Return m_Upc.Description
        End Get
        Set(value As String)
            If value IsNot Nothing Then value = value.Trim()
            m_Upc.Description = value
            Validate("Description")
            RaisePropertyChanged("Description")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the UPC short description.
    ''' </summary>
    ''' <value>UPC short description of the food product.</value>
    Public Property ShortDescription As String
        Get
            Return m_Upc.ShortDescription
        End Get
        Set(value As String)
            If value IsNot Nothing Then value = value.Trim()
            m_Upc.ShortDescription = value
            Validate("ShortDescription")
            RaisePropertyChanged("ShortDescription")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the SelectedFoodCategory from UPC.
    ''' </summary>
    ''' <value>SelectedFoodCategory of the food product.</value>
    Public Property CategoryCode As String
    ''' <summary>
    ''' Gets or sets the SelectedFoodSubCategory from UPC.
    ''' </summary>
    ''' <value>SelectedFoodSubCategory of the food product.</value>
    Public Property SubcategoryCode As String

    Public Property SelectedFoodCategory As FoodCategoryVM
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategoryVM)
            ' The subcategory ID is captured before FoodSubcategories is replaced, so the same
            ' subcategory can be looked up again in the new list. Zero means nothing was selected.
            Dim savedSubcat As Integer

            If m_SelectedFoodSubcategory IsNot Nothing Then savedSubcat = m_SelectedFoodSubcategory.ID

            If value Is Nothing Then
                ' With no category, every subcategory is offered. CategoryCode keeps its last
                ' value.
                FoodSubcategories = m_AllFoodSubcategories
            Else
                CategoryCode = value.FoodCategoryModel.CategoryCode
                ' m_SelectedFoodCategory is still the previous category here, because it is
                ' assigned only at the end of the setter. The list is filtered only when the
                ' category actually changes. Moving that assignment above this test would stop the
                ' filtering.
                If m_SelectedFoodCategory Is Nothing OrElse value.ID <> m_SelectedFoodCategory.ID Then
                    FoodSubcategories = m_AllFoodSubcategories.Where(Function(fs) fs.FoodSubcategoryModel.FoodCategory.ID = value.ID).ToList()
                End If
            End If

            If savedSubcat > 0 Then
                ' Re-select the previously selected subcategory from the all subcategories list. This is important
                ' when first loading an existing UPC to edit.
                SelectedFoodSubcategory = m_FoodSubcategories.Where(Function(s) s.ID = savedSubcat).FirstOrDefault()
            End If

            m_SelectedFoodCategory = value
            RaisePropertyChanged("Category", "CategoryCode")
        End Set
    End Property

    Public Property SelectedFoodSubcategory As FoodSubcategoryForUpcVM
        Get
            Return m_SelectedFoodSubcategory
        End Get
        Set(value As FoodSubcategoryForUpcVM)
            m_SelectedFoodSubcategory = value

            If m_SelectedFoodSubcategory IsNot Nothing Then
                m_Upc.FoodSubcategory = m_SelectedFoodSubcategory.FoodSubcategoryModel
                SubcategoryCode = value.FoodSubcategoryModel.SubcategoryCode
                ' The tiers are reloaded from the data layer on every subcategory change. The
                ' field is overwritten here, and the list change notification goes out even when
                ' the subcategory has no tiers.
                m_PricingTiers = Tormevo.Model.FoodSubcategoryPricingTier.GetPricingTiersBySubcatID(m_SelectedFoodSubcategory.ID).Select(Function(x) New FoodSubcategoryPricingTierVM(x)).ToList()
                If m_PricingTiers.Any() Then
                    PricingTiers = m_PricingTiers.OrderBy(Function(x) x.DisplayOrder).ToList()
                Else
                    PricingTiers = m_PricingTiers
                End If
            Else
                m_Upc.FoodSubcategory = Nothing
            End If

            Validate("SelectedFoodSubcategory")
            RaisePropertyChanged("SelectedFoodSubcategory", "SubcategoryCode")
            PageIsDirty = True
        End Set
    End Property

    Public Property SelectedManufacturer As ManufacturerVM
        Get
            Return m_SelectedManufacturer
        End Get
        Set
            m_SelectedManufacturer = Value
            If m_SelectedManufacturer IsNot Nothing Then
                If m_SelectedManufacturer.ManufacturerModel IsNot Nothing Then
                    m_Upc.ManufacturerID = m_SelectedManufacturer.ManufacturerModel.ID
                End If
            Else
                m_Upc.ManufacturerID = Nothing
            End If

            RaisePropertyChanged("SelectedManufacturer")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating that the UPC is a UPC.
    ''' </summary>
    ''' <value><c>True</c> if the UPC is a UPC.</value>
    Public Property IsUPC As Boolean
        Get
            Return Not m_Upc.IsPLU
        End Get
        Set
            m_Upc.IsPLU = Not Value
            SetPackageTypeVisiblity()
            RaisePropertyChanged("IsUPC")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating that the UPC is a PLU.
    ''' </summary>
    ''' <value><c>True</c> if the UPC is a PLU.</value>
    Public Property IsPLU As Boolean
        Get
            Return m_Upc.IsPLU
        End Get
        Set
            m_Upc.IsPLU = Value
            SetPackageTypeVisiblity()
            RaisePropertyChanged("IsPLU")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the BenefitQuantity.
    ''' </summary>
    ''' <value>BenefitQuantity of the food product.</value>
    Public Property BenefitQuantity As String
        Get
            ' A Nullable with no value gives an empty string here. CheckPreSaveValidation relies
            ' on that to detect a missing quantity.
            Return m_Upc.BenefitQuantity.ToString()
        End Get
        Set(value As String)
            Dim iValue As Decimal
            ' Unparseable text stores Nothing rather than keeping the old number, so an invalid
            ' entry is treated as empty. TryParse uses the current culture.
            If Decimal.TryParse(value, iValue) Then
                m_Upc.BenefitQuantity = iValue
            Else
                m_Upc.BenefitQuantity = Nothing
            End If
            Validate("BenefitQuantity")
            RaisePropertyChanged("BenefitQuantity")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the PackageSize.
    ''' </summary>
    ''' <value>PackageSize of the food product.</value>
    Public Property PackageSize As String
        Get
            Return m_Upc.PackageSize.ToString()
        End Get
        Set(value As String)
            Dim iValue As Decimal
            If Decimal.TryParse(value, iValue) Then
                m_Upc.PackageSize = iValue
            Else
                m_Upc.PackageSize = Nothing
            End If
            Validate("PackageSize")
            RaisePropertyChanged("PackageSize")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Gets a list of available package types.
    ''' </summary>
    ''' <value>List of package types.</value>
    Public ReadOnly Property PackageTypes As IList(Of PackageType)
        Get
            Return ConfigurationVM.PackageTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets the PackageUnitOfMeasure.
    ''' </summary>
    ''' <value>PackageUnitOfMeasure of the food product.</value>
    Public Property UOM As String
    ''' <summary>
    ''' Gets or sets a value indicating whether the UPC is a standard 7 length UPC.
    ''' </summary>
    ''' <value><c>True</c> if the UPC is a standard 7 length UPC.</value>
    Public ReadOnly Property IsUPCLengthPackageType As Boolean
        Get
            Return m_IsUPCLengthPackageType
        End Get

    End Property
    ''' <summary>
    ''' Gets or Sets a value Indicating that the UPC field is enabled.
    ''' </summary>
    ''' <value><c>True</c>if the Upc field is enabled</value>
    Public Property IsPackageUPCEnabled As Boolean
        Get
            Return m_IsPackageUPCEnabled
        End Get
        Set(value As Boolean)
            m_IsPackageUPCEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets a value Indicating that the package field is enabled.
    ''' </summary>
    ''' <value><c>True</c>if the Package field is enabled</value>
    Public Property IsPackageEnabled As Boolean
        Get
            Return m_IsPackageEnabled
        End Get
        Set(value As Boolean)
            m_IsPackageEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets a value Indicating that the PLU is enabled.
    ''' </summary>
    ''' <value><c>True</c>if the PLU is Enabled.</value>
    Public Property IsPLUUPCEnabled As Boolean
        Get
            Return m_IsPLUUPCEnabled
        End Get
        Set(value As Boolean)
            m_IsPLUUPCEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets a value Indicating that the Category and Subcategory is enabled
    ''' </summary>
    ''' <value><c>True</c> if the Category and Subcategory is Enabled</value>
    Public Property IsCatSubCatEnabled As Boolean
        Get
            Return m_IsCatSubCatEnabled
        End Get
        Set(value As Boolean)
            m_IsCatSubCatEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the UPC PackageSize.
    ''' </summary>
    ''' <value>PackageSize of the food product.</value>
    Public Property SelectedPackageType As PackageType
        Get
            ' Built lazily from the stored package type when a positive ID is present. An assigned
            ' selection is never replaced.
            If m_SelectedPackageType Is Nothing Then
                If (m_Upc.lkPackageTypeID IsNot Nothing AndAlso m_Upc.lkPackageTypeID > 0) Then
                    m_SelectedPackageType = New PackageType(m_Upc.PackageType)
                End If
            End If
            Return m_SelectedPackageType
        End Get
        Set(value As PackageType)
            m_SelectedPackageType = value
            If m_SelectedPackageType IsNot Nothing Then
                m_Upc.lkPackageTypeID = m_SelectedPackageType.ID
            Else
                m_Upc.lkPackageTypeID = Nothing
            End If

            RaisePropertyChanged("SelectedPackageType")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the UPC Unit Of Measure.
    ''' </summary>
    ''' <value>UnitOfMeasure identify the UOM of the food product.</value>
    Public ReadOnly Property UnitOfMeasure As String
        Get
            Return m_Upc.UPCPackageUnitOfMeasure
        End Get
    End Property
    ''' <summary>
    ''' Get or Set the Unit Of Measure of the UPC
    ''' </summary>
    ''' <value>UnitOfMeasure.</value>
    Public Property SelectedUnitOfMeasure As UnitOfMeasure
        Get
            Return m_SelectedUnitOfMeasure
        End Get
        Set(value As UnitOfMeasure)
            m_SelectedUnitOfMeasure = value
            If m_SelectedUnitOfMeasure IsNot Nothing Then
                m_Upc.PackageUnitOfMeasure = m_SelectedUnitOfMeasure.UnitOfMeasureModel
            Else
                m_Upc.PackageUnitOfMeasure = Nothing
            End If
            RaisePropertyChanged("SelectedUnitOfMeasure")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the UPC is generic.
    ''' </summary>
    ''' <value><c>True</c> if the UPC is generic.</value>
    Public Property IsGeneric As Boolean
        Get
            Return m_Upc.IsGeneric
        End Get
        Set
            m_Upc.IsGeneric = Value
            RaisePropertyChanged("IsGeneric")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the UPC is a rebate item.
    ''' </summary>
    ''' <value><c>True</c> if the UPC is a rebate item.</value>
    Public Property IsRebateItem As Boolean
        Get
            Return m_Upc.IsRebateItem
        End Get
        Set
            m_Upc.IsRebateItem = Value
            RaisePropertyChanged("IsRebateItem")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the UPC can apply to the wildcard.
    ''' </summary>
    ''' <value><c>True</c> if the UPC can apply to the wildcard.</value>
    Public Property CanApplyToWildcard As Boolean
        Get
            Return m_Upc.CanApplyToWildcard
        End Get
        Set
            m_Upc.CanApplyToWildcard = Value
            RaisePropertyChanged("CanApplyToWildcard")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether the UPC can apply to Subcat1.
    ''' </summary>
    ''' <value><c>True</c> if the UPC can apply to Subcat1.</value>
    Public Property CanApplyToSubcat1 As Boolean
        Get
            Return m_Upc.CanApplyToSubcat1
        End Get
        Set
            m_Upc.CanApplyToSubcat1 = Value
            RaisePropertyChanged("CanApplyToSubcat1")
            PageIsDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Gets a list of all authorization history for this UPC.
    ''' </summary>
    ''' <value>List of upc authorizations .</value>
    Public Property ApprovalHistory As Framework.ThreadSafeObservableCollection(Of UpcAuthorizationVM)
        Get
            Return m_ApprovalHistory
        End Get
        Set(value As Framework.ThreadSafeObservableCollection(Of UpcAuthorizationVM))
            m_ApprovalHistory = value
            RaisePropertyChanged("ApprovalHistory", "ApprovalHistoryHasValue")
        End Set
    End Property

    Public ReadOnly Property ApprovalHistoryHasValue As Boolean
        Get
            Return True
        End Get
    End Property


    Public Property PricingTiers As List(Of FoodSubcategoryPricingTierVM)
        Get
            Return m_PricingTiers
        End Get
        Set(value As List(Of FoodSubcategoryPricingTierVM))
            m_PricingTiers = value
            RaisePropertyChanged("PricingTiers")
        End Set
    End Property

    Public Property SelectedPricingTier As FoodSubcategoryPricingTierVM
        Get
            Return m_SelectedPricingTier
        End Get
        Set
            m_SelectedPricingTier = Value
            ' The new tier ID is written before the comparison. UpdatePricingTier runs only when
            ' the loaded tier object no longer matches that ID.
            m_Upc.FoodSubcategoryPricingTierID = m_SelectedPricingTier.ID
            If m_Upc.FoodSubcategoryPricingTier IsNot Nothing AndAlso m_Upc.FoodSubcategoryPricingTier.ID <> m_Upc.FoodSubcategoryPricingTierID Then
                m_Upc.UpdatePricingTier()
            End If
            RaisePropertyChanged("SelectedPricingTier")
            PageIsDirty = True
        End Set
    End Property


#End Region


#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of the <see cref="UpcAddEditVM"/> class
    ''' for adding a new UPC record.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.Maintain_UPC
        'Initialize the new upc
        m_Upc = New UPC()
        IsEditMode = False
        PopulateLists()
    End Sub

    ''' <summary>
    ''' Creates a new instance of the <see cref="UpcAddEditVM"/> class
    ''' and edits an existing UPC record in the database.
    ''' </summary>
    ''' <param name="upcObj">The existing upc.</param>
    Public Sub New(upcObj As UPC)
        HelpLink = Help.Maintain_UPC
        If upcObj Is Nothing Then
            Throw New ArgumentNullException("upcObj")
        End If

        'Load screen in update mode
        m_UpcOrig = upcObj
        ' Edits go to a fresh copy, so the passed-in record changes only after a successful save.
        m_Upc = New UPC()
        'Set the mode to edit
        IsEditMode = True
        m_UpcOrig.CopyValuesTo(m_Upc)
        PopulateLists()
        ' Must follow PopulateLists, because the SelectedFoodCategory setter filters
        ' m_AllFoodSubcategories.
        InitializeProperties()
        SetPackageTypeVisiblity()

        IsPackageUPCEnabled = True
        IsPackageEnabled = True
        IsPLUUPCEnabled = True
        IsCatSubCatEnabled = True

    End Sub


    ''' <summary>
    ''' When isEditMode is False, SelectedUPC is only checked for Nothing and a blank record is
    ''' created.
    ''' </summary>
    Public Sub New(SelectedUPC As UpcVM, isEditMode As Boolean)

        HelpLink = Help.Maintain_UPC

        If SelectedUPC Is Nothing Then
            Throw New ArgumentNullException("SelectedUPC")
        End If

        Me.IsEditMode = isEditMode

        'Add New UPC
        If Not isEditMode Then
            m_Upc = New UPC()
            PopulateLists()
            IsPackageUPCEnabled = True
            IsPackageEnabled = True
            IsPLUUPCEnabled = True
            IsCatSubCatEnabled = True
        Else
            'Load screen in update mode
            m_UpcOrig = SelectedUPC.UpcModel
            m_Upc = New UPC()
            SelectedUPC.UpcModel.CopyValuesTo(m_Upc)
            PopulateLists()
            InitializeProperties()
            ' This runs after InitializeProperties so that its PageIsDirty = False clears the
            ' dirty flag set by every property setter during loading.
            OnPageLoaded(Nothing)
            SetPackageTypeVisiblity()

            'Set the Editable Flags
            IsPackageUPCEnabled = Not UPC.UPCExistsInPriceSurvey(m_Upc.ID)
            IsPackageEnabled = IsPackageUPCEnabled 'enabled on the same criteria
            Dim UPCInMID As Boolean = UPC.UPCExistsInMinimumInventoryDefinition(m_Upc.ID)
            If Not IsPackageUPCEnabled Then
                'see if it is a 7 digt UPC or not
                If Len(Trim(m_Upc.Code)) = 7 And m_Upc.IsPLU = False And m_Upc.lkPackageTypeID.IsEmpty Then
                    IsPackageEnabled = True
                End If
            End If
            ' Switching between UPC and PLU is blocked by either a price survey or a minimum
            ' inventory definition. Category and subcategory are blocked only by the latter.
            IsPLUUPCEnabled = IsPackageUPCEnabled And Not UPCInMID
            IsCatSubCatEnabled = Not UPCInMID

            If Not IsCatSubCatEnabled Then PostStatusMessage(StringTable.Upc.ValidationErrorMessages.UPCIsAssignedToMinimumInventoryDefinition, StatusMessageTypeEnum.Informational)

        End If


    End Sub

#End Region

#Region "ICommands"

    Public ReadOnly Property PageLoadedCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoaded)
        End Get
    End Property

    Public ReadOnly Property BeginAssessmentsCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf BeginAssessments, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Save)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

#End Region

#Region "Methods"

    Private Sub SetPackageTypeVisiblity()
        ' True only for a 7-character code that is a UPC, not a PLU. A Nothing code has length 0.
        m_IsUPCLengthPackageType = IIf(Len(m_Upc.Code) = 7 And IsUPC = True, True, False)
        RaisePropertyChanged("IsUPCLengthPackageType")
    End Sub

    Private Sub PopulateLists()
        'Populate the list collections
        'Food Categories
        Dim allFoodCategories = Tormevo.Model.FoodCategory.GetAllFoodCategories()
        Me.FoodCategories = allFoodCategories.Select(Function(fc) New FoodCategoryVM(fc)).ToList()
        'Food SubCategories
        m_AllFoodSubcategories = Tormevo.Model.FoodSubcategory.GetFoodSubcategories(0).Select(Function(fs) New FoodSubcategoryForUpcVM(fs)).ToList()
        Me.FoodSubcategories = m_AllFoodSubcategories
        'Manufacturers 
        Dim allFoodmanufacturers = UPC.GetAllFoodManufacturers()
        Me.Manufacturers = allFoodmanufacturers.Select(Function(m) New ManufacturerVM(m)).ToList()
    End Sub

    Private Sub InitializeProperties()
        ' Edit-only helper. It requires m_Upc.FoodSubcategory to be set. The category goes first
        ' so the subcategory list is filtered before the subcategory is chosen. The subcategory
        ' goes before the pricing tier so the tiers for it are loaded first.
        Me.SelectedFoodCategory = New FoodCategoryVM(m_Upc.FoodSubcategory.FoodCategory)
        Me.SelectedFoodSubcategory = New FoodSubcategoryForUpcVM(m_Upc.FoodSubcategory)
        Me.SelectedManufacturer = New ManufacturerVM(m_Upc.Manufacturer)
        Me.SelectedUnitOfMeasure = New UnitOfMeasure(m_Upc.PackageUnitOfMeasure)
        Me.SelectedPricingTier = New FoodSubcategoryPricingTierVM(m_Upc.FoodSubcategoryPricingTier)
    End Sub

    Private Sub OnPageLoaded(param As Object)
        ' An ID of zero or less means the record was never saved, so there is no history to load
        ' and ApprovalHistory is left as it was. History is shown newest first.
        If m_Upc.ID > 0 Then
            Dim approvals As IList(Of UpcAuthorization) = m_Upc.GetUpcAuthorizations()
            Me.ApprovalHistory = New Framework.ThreadSafeObservableCollection(Of UpcAuthorizationVM)(approvals.Select(Function(a) New UpcAuthorizationVM(a)).OrderByDescending(Function(x) x.CreatedDate).ToList())

        End If

        PageIsDirty = False
    End Sub


    Private Sub Save(param As Object)

        ' Only a clean edit skips the save. A new record is always validated, even when nothing
        ' was typed.
        If IsEditMode And Not PageIsDirty Then
            'No edit was done. Bypass validation and database update
            Exit Sub
        End If

        CheckPreSaveValidation()

        ' Drops the save error left by an earlier failed database attempt before IsValid is read.
        ClearValidationErrors("Saving")

        If IsValid Then

            IsValidationErrorSummaryVisible = False
            'If this is a PLU then set the information not available in the UPC view to null
            If m_Upc.IsPLU Then
                If m_Upc.IsGeneric Then
                    m_Upc.IsGeneric = False
                    RaisePropertyChanged("IsGeneric")
                End If

                If m_Upc.BenefitQuantity IsNot Nothing Then
                    m_Upc.BenefitQuantity = Nothing
                    RaisePropertyChanged("BenefitQuantity")
                End If

                If m_Upc.PackageSize IsNot Nothing Then
                    m_Upc.PackageSize = Nothing
                    RaisePropertyChanged("PackageSize")
                End If

                If m_Upc.PackageUnitOfMeasure IsNot Nothing Then
                    m_SelectedUnitOfMeasure = Nothing
                    m_Upc.PackageUnitOfMeasure = Nothing
                    RaisePropertyChanged("SelectedUnitOfMeasure")
                End If

            End If

            'Set the code lengths to the correct length
            m_Upc.CodeLength = m_Upc.Code.Length

            ' A package type is kept only for 7-character codes, matching IsUPCLengthPackageType.
            ' Any other length loses it.
            If m_Upc.CodeLength <> 7 Then
                m_Upc.lkPackageTypeID = Nothing
            End If


            Dim result As Boolean = m_Upc.AddOrUpdateUpc()


            If result = False Then
                AddValidationError("Saving", StringTable.Upc.ErrorMessages.UpcSaveError, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            Else

                PostStatusMessage(StringTable.Upc.InformationMessages.UpcSaveSuccess)

                ' Turn off the dirty flag
                PageIsDirty = False

                'Reset the original record to the modified values.
                If m_UpcOrig Is Nothing Then m_UpcOrig = New UPC()
                m_Upc.CopyValuesTo(m_UpcOrig)

                m_IsSaveSuccess = True
                ' From here on the record counts as existing, so further saves are skipped unless
                ' something changes.
                IsEditMode = True
                Exit Sub
            End If
        Else
            'Display a summary of validation errors.
            IsValidationErrorSummaryVisible = True
        End If
        ' Reached on either a validation failure or a database failure. Success leaves the method
        ' early above.
        m_IsSaveSuccess = False

    End Sub

    Private Sub Cancel(param As Object)

        ' Edits live only in the working copy, so leaving discards them without touching the
        ' original record.
        DoNavigate("UpcSearch", New UpcSearchVM())

    End Sub

    Private Sub BeginAssessments(param As Object)

        Save(Nothing)
        ' When Save skipped a clean record, m_IsSaveSuccess may be stale. PageIsDirty = False is
        ' what lets navigation proceed. A failed save leaves the page dirty and stays here.
        If m_IsSaveSuccess OrElse PageIsDirty = False Then
            DoNavigate("UpcNutritionalAssessment", New UpcNutritionalAssessmentVM(Me))
        End If

    End Sub

    ''' <summary>
    ''' This is a simple helper function that sets the data needed to navigate to the view specified
    ''' </summary>
    ''' <param name="destination">The tag of the destination view.</param>
    ''' <remarks></remarks>
    Private Sub DoNavigate(destination As String, vmObj As Object)
        With EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
            .Publish(New NavMgrNavigationPayload() With {.View = destination, .ViewModel = vmObj})
        End With
    End Sub

#End Region


    ''' <summary>
    ''' Validates the given field.
    ''' </summary>
    ''' <param name="propertyName">Name of the property to validate.</param>
    Private Sub Validate(propertyName As String)

        Dim nullValueErrorMessage As String = String.Empty
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "UpcCode") Then
            If String.IsNullOrEmpty(m_Upc.Code) Then
                AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.CodeRequired, MessageType.Erratum)
            Else
                'Set the length of the code
                m_IsUPCLengthPackageType = IIf(Len(m_Upc.Code) = 7, True, False)
                ' A Nothing m_UpcOrig means a new record. Any existing match is a duplicate, and a
                ' 5-character UPC is refused.
                If m_UpcOrig Is Nothing Then
                    If UPC.UPCPLUExist(m_Upc.Code) Then
                        AddValidationError(propertyName, StringTable.Upc.ErrorMessages.UPCExist, MessageType.Erratum)
                    Else
                        '==================================================
                        '5 digit system-generated UPCs 
                        '==================================================
                        If IsUPC = True And m_Upc.Code.Length = 5 Then
                            AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.SystemGeneratedUPCLength, MessageType.Erratum)
                        End If
                    End If

                ElseIf m_UpcOrig IsNot Nothing Then
                    ' The duplicate lookup runs only when the code changed, so the record's own
                    ' code is never reported as a duplicate of itself.
                    If Not String.Equals(m_UpcOrig.Code, m_Upc.Code) AndAlso UPC.UPCPLUExist(m_Upc.Code) Then
                        AddValidationError(propertyName, StringTable.Upc.ErrorMessages.UPCExist, MessageType.Erratum)
                    ElseIf IsUPC = True And Not String.Equals(m_UpcOrig.Code, m_Upc.Code) AndAlso (m_UpcOrig.CodeLength = 5 Or m_UpcOrig.CodeLength = 7) Then
                        '==========================================================================================
                        ' Locked Positions for 5 digit UPCs
                        '==========================================================================================
                        If m_Upc.Code.Length <> 7 Then
                            AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.SystemGeneratedUPCLength, MessageType.Erratum)
                        ElseIf Left(m_UpcOrig.Code, 5) <> Left(m_Upc.Code, 5) Then
                            AddValidationError(propertyName, String.Format(StringTable.Upc.ValidationErrorMessages.SystemGeneratedUPCLockedPositions, Left(m_UpcOrig.Code, 5)), MessageType.Erratum)
                        End If
                    End If
                End If
            End If
        ElseIf String.Equals(propertyName, "Description") Then
            If String.IsNullOrEmpty(m_Upc.Description) Then
                AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.DescriptionRequired, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "ShortDescription") Then
            If String.IsNullOrEmpty(m_Upc.ShortDescription) Then
                AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.ShortDescriptionRequired, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "SelectedFoodSubcategory") Then
            If SelectedFoodSubcategory Is Nothing Then
                AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.SubcategoryRequired, MessageType.Erratum)
            End If
        ElseIf String.Equals(propertyName, "BenefitQuantity") Then
            '==========================================================================================
            ' Does not apply to PLUs
            '=========================================================================================
            If m_Upc.BenefitQuantity.HasValue AndAlso Not m_Upc.IsPLU Then
                ' The valid range is above zero up to BenefitQuantityMaxValue. An empty value
                ' passes, and so does any value on a PLU, since Save clears it for PLUs.
                If m_Upc.BenefitQuantity <= 0 OrElse m_Upc.BenefitQuantity > UPC.BenefitQuantityMaxValue Then
                    AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.BenefitQuantityInvalid, MessageType.Erratum)
                End If
            End If
        ElseIf String.Equals(propertyName, "PackageSize") Then
            '==========================================================================================
            ' Does not apply to PLUs
            '=========================================================================================

            If m_Upc.PackageSize.HasValue AndAlso Not m_Upc.IsPLU Then
                ' The size must be a whole number from above zero up to the floored maximum. For
                ' example, if the maximum were 99.5, then 99 passes, 100 fails the range, and 12.5
                ' fails the integer rule.
                If m_Upc.PackageSize <= 0 OrElse m_Upc.PackageSize > Math.Floor(UPC.PackageSizeMaxValue) Then
                    AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.PackageSizeInvalid, MessageType.Erratum)
                ElseIf m_Upc.PackageSize <> Math.Truncate(m_Upc.PackageSize.Value) Then
                    AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.PackageSizeMustBeAnInteger, MessageType.Erratum)
                End If
            End If
        End If

    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        'IsValid will not catch if fields were never populated

        'Need to validate these values just in case they were not visited / populated by the user

        If Not HasBeenValidated("UpcCode") Then UpcCode = m_Upc.Code
        If Not HasBeenValidated("Description") Then Description = m_Upc.Description
        If Not HasBeenValidated("ShortDescription") Then ShortDescription = m_Upc.ShortDescription
        ' A subcategory that was never validated is revalidated only when it is missing. Setting
        ' it to Nothing raises the required-field error. A valid untouched selection is left
        ' alone.
        If Not HasBeenValidated("SelectedFoodSubcategory") Then
            If SelectedFoodSubcategory Is Nothing OrElse SelectedFoodSubcategory.FoodSubcategoryModel Is Nothing Then
                SelectedFoodSubcategory = Nothing
            End If
        End If
        ' Always revalidated, because IsPLU may have changed after these values were entered.
        Validate("BenefitQuantity")
        RaisePropertyChanged("BenefitQuantity")

        Validate("PackageSize")
        RaisePropertyChanged("PackageSize")

        ' The database duplicate check runs only once the field checks pass. The errors it adds
        ' are still seen by Save, which reads IsValid again afterwards.
        If IsValid Then
            'Checking whether the duplicate package type exists. 
            'Validation for MID exists stating only one package type can exist for a particular subcategory and benifit quantity
            'Checking the same condition to avoid duplicate(with the help of other fields) UPCs while saving
            If SelectedFoodSubcategory IsNot Nothing And Not String.IsNullOrEmpty(BenefitQuantity) And SelectedPackageType IsNot Nothing Then

                m_UPCList = DataServicesFactory.GetFoodDataService().GetUpcsBySubcategoryID(SelectedFoodSubcategory.ID, True)
                If m_UPCList IsNot Nothing AndAlso m_UPCList.Count > 0 Then
                    For Each UpcItem As UPC In m_UPCList
                        'if it is edit mode, other than this(currently being edited) package type may or may not exist,
                        'in case of add, not even this package type may exist
                        If String.Equals(UpcItem.Description, Trim(Description)) And ((IsEditMode AndAlso (m_UpcOrig IsNot Nothing AndAlso m_UpcOrig.ID <> UpcItem.ID)) Or Not IsEditMode) Then
                            ' The error is keyed to the field, not to "Saving", so it shows next
                            ' to that field. The change notification refreshes the field's error
                            ' display.
                            AddValidationError("Description", String.Format(StringTable.MinimumInventoryDefinition.ValidationErrorMessages.AssignedPackageTypes, "Description", Description), MessageType.Erratum)
                            RaisePropertyChanged("Description")
                        End If

                        If String.Equals(UpcItem.ShortDescription, Trim(ShortDescription)) And ((IsEditMode AndAlso (m_UpcOrig IsNot Nothing AndAlso m_UpcOrig.ID <> UpcItem.ID)) Or Not IsEditMode) Then
                            AddValidationError("ShortDescription", String.Format(StringTable.MinimumInventoryDefinition.ValidationErrorMessages.AssignedPackageTypes, "Short Description", ShortDescription), MessageType.Erratum)
                            RaisePropertyChanged("ShortDescription")
                        End If
                    Next
                End If
            End If
        End If

    End Sub

End Class
