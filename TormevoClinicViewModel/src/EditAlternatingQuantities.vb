' Lets a user pick a WIC category, age category and formula amount, look up the matching food
' classification, show its alternating food quantities as a grid of AltQtyFoodListVM rows, add or
' remove subcategory rows, and save the whole list back. Control runs from LoadDefinition through
' OnLoad, which StartAsynchronousTasks runs, to PopulateFoodItemsbyFoodClassification. That chain
' sets m_FoodClassification, which adding rows and saving both need. Each row's validation errors
' are merged into this model's own, so an invalid row blocks both adding and saving. PageIsDirty
' is cleared by a load or a save and set again by edits or by the row-level dirty event.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.Windows.Input
Imports Microsoft.Practices.Composite
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class EditAlternatingQuantities
    Inherits ViewModelBase


#Region "  Constructor  "

    Public Sub New()
        MyBase.New()
        ' Row view models can raise AltQtyFoodListSetPageDirtyEvent, and the handler runs on the
        ' UI thread because it changes a bound flag. Unload must remove this subscription with the
        ' same delegate.
        EventAggregatorservice.EventService.GetEvent(Of AltQtyFoodListSetPageDirtyEvent).Subscribe(AddressOf SetPageDirtyFlag, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)
        Me.ListenforErrorChanges = True
        Me.ClearAllValidationErrors()
        ' Runs after validation has been reset, so the food category list is filled and
        ' PageIsDirty set to True on an empty error state.
        Me.Initialize()
    End Sub
    Public Overrides Sub Unload()
        ' The subscription is removed before the base unload, so a closed page no longer reacts to
        ' row dirty events.
        EventAggregatorservice.EventService.GetEvent(Of AltQtyFoodListSetPageDirtyEvent).Unsubscribe(AddressOf SetPageDirtyFlag)
        MyBase.Unload()
    End Sub
#End Region

#Region "  Page Properties and Methods  "
    Private m_SelectedFoodCategory As FoodCategory
    Private m_FoodCategory As New ObservableCollection(Of FoodCategory)
    Private m_WICCategories As IList(Of Lookup.WicCategory)
    Private m_FoodAgeCategories As IList(Of Tormevo.Model.Lookup.FoodAgeCategory)
    Private m_FormulaGivenAmount As IList(Of Tormevo.Model.Lookup.FormulaGivenAmount)
    Private m_IsValidWICCategory As Boolean = False
    Private m_SelectedWICCategory As Lookup.WicCategory
    Private m_IsMotherOfMultiples As Boolean
    Private m_IsMotherOfMultiplesVisible As Boolean
    Private m_IsAgeCategoryVisible As Boolean
    Private m_SelectedFoodAgeCategory As Tormevo.Model.Lookup.FoodAgeCategory
    Private m_SelectedFormulaGivenAmount As Tormevo.Model.Lookup.FormulaGivenAmount
    Private m_FoodClassification As FoodClassification
    Private m_Quantity As Decimal
    Private m_IsResultGrid As Boolean
    ''' <summary>
    ''' Backs AlternateQuantityList, which holds one row per food subcategory of the loaded
    ''' classification. AddSubcat keeps subcategory IDs unique in it.
    ''' </summary>
    Private m_DefaultFoodPrescriptionList As New ThreadSafeObservableCollection(Of AltQtyFoodListVM)
    Public Property m_HelpLink As String
    Public Overrides Property HelpLink As String
        Get
            ' When no link has been set, falls back to the edit alternating food quantities help
            ' entry and keeps it for later reads.
            If String.IsNullOrEmpty(m_HelpLink) Then
                m_HelpLink = Help.Edit_Alternating_Food_Quantities
            End If
            Return m_HelpLink
        End Get
        Set(ByVal value As String)
            m_HelpLink = value
            RaisePropertyChanged("HelpLink")
        End Set
    End Property

    Public Property FoodCategory As ObservableCollection(Of FoodCategory)
        Get
            Return m_FoodCategory
        End Get
        Set(ByVal value As ObservableCollection(Of FoodCategory))
            m_FoodCategory = value
            RaisePropertyChanged("FoodCategory")
        End Set
    End Property
    Public ReadOnly Property WICCategories As IList(Of Lookup.WicCategory)
        Get
            If (m_WICCategories Is Nothing) Then
                ' Read once from ConfigurationVM and cached for the life of this view model.
                m_WICCategories = ConfigurationVM.WicCategories
            End If
            Return m_WICCategories
        End Get
    End Property
    Public ReadOnly Property FoodAgeCategories As IList(Of Tormevo.Model.Lookup.FoodAgeCategory)
        Get
            If (m_FoodAgeCategories Is Nothing) Then
                ' Drops age categories with an empty description and sorts the rest by LowValue.
                ' The entries the WIC setter picks automatically therefore never appear among the
                ' user's choices.
                m_FoodAgeCategories = Tormevo.Model.Lookup.FoodAgeCategory.GetFoodAgeCategories().Where(Function(_Age) _Age.Description <> String.Empty).OrderBy(Function(_Age) _Age.LowValue).Select(Function(_Age) _Age).ToList()
            End If
            Return m_FoodAgeCategories
        End Get
    End Property
    Public ReadOnly Property FormulaGivenAmount As IList(Of Tormevo.Model.Lookup.FormulaGivenAmount)
        Get
            ' Cached on first read. SelectedWICCategory searches this list to preselect the entry
            ' with ID 5.
            If (m_FormulaGivenAmount Is Nothing) Then m_FormulaGivenAmount = Tormevo.Model.Lookup.FormulaGivenAmount.GetAllFormulaGivenAmount()
            Return m_FormulaGivenAmount
        End Get
    End Property
    Public Property IsValidWICCategory As Boolean
        Get
            Return m_IsValidWICCategory
        End Get
        Set(ByVal value As Boolean)
            m_IsValidWICCategory = value
            RaisePropertyChanged("IsValidWICCategory")
        End Set
    End Property
    Public Property SelectedWICCategory As Lookup.WicCategory
        Get
            Return m_SelectedWICCategory
        End Get
        Set(ByVal value As Lookup.WicCategory)
            ' Picking a category drives the rest of the form. IDs 1, 2 and 4 mark it valid, ID 3
            ' preselects formula amount 5, and the age and multiples choices are shown or hidden.
            ' Example: choosing ID 2 sets IsValidWICCategory to True, clears the formula amount,
            ' shows the multiples option, hides the age list and selects an age category
            ' automatically.
            m_SelectedWICCategory = value
            IsValidWICCategory = If(m_SelectedWICCategory.ID = 2 Or m_SelectedWICCategory.ID = 4 Or m_SelectedWICCategory.ID = 1, True, False)
            If m_SelectedWICCategory.ID = 3 Then
                ' SingleOrDefault yields Nothing when no entry has ID 5 and throws when more than
                ' one does.
                SelectedFormulaGivenAmount = Me.FormulaGivenAmount.Where(Function(_Item) _Item.ID = 5).SingleOrDefault()
            Else
                SelectedFormulaGivenAmount = Nothing
            End If
            If m_SelectedWICCategory.ID = 1 Or m_SelectedWICCategory.ID = 2 Or m_SelectedWICCategory.ID = 3 Then
                If m_SelectedWICCategory.ID = 3 Then IsMotherOfMultiplesVisible = False Else IsMotherOfMultiplesVisible = True
                ' Multiples is reset to False on every category change, so an earlier choice never
                ' carries into the lookup in OnLoad.
                IsMotherOfMultiples = False
                IsAgeCategoryVisible = False
                ' Picks, from the configuration's age categories with an empty description, the
                ' one with the highest HighValue. The hidden age choice is then already filled
                ' when LoadAlternatingQuantityDefinition checks it.
                SelectedFoodAgeCategory = Configuration.Current.FoodAgeCategories.Where(Function(_Ages) _Ages.Description = String.Empty).OrderBy(Function(_Ages) _Ages.HighValue).Select(Function(_Ages) _Ages).LastOrDefault
            Else
                IsMotherOfMultiplesVisible = False
                IsMotherOfMultiples = False
                IsAgeCategoryVisible = True
                ' For every other ID the user must choose the age category, so the previous
                ' selection is cleared.
                SelectedFoodAgeCategory = Nothing
            End If
        End Set
    End Property
    Public Property IsMotherOfMultiples As Boolean
        Get
            Return m_IsMotherOfMultiples
        End Get
        Set(ByVal Value As Boolean)
            m_IsMotherOfMultiples = Value
            RaisePropertyChanged("IsMotherOfMultiples")
        End Set
    End Property
    Public Property IsAgeCategoryVisible As Boolean
        Get
            Return m_IsAgeCategoryVisible
        End Get
        Set(ByVal Value As Boolean)
            m_IsAgeCategoryVisible = Value
            RaisePropertyChanged("IsAgeCategoryVisible")
        End Set
    End Property
    Public Property IsMotherOfMultiplesVisible As Boolean
        Get
            Return m_IsMotherOfMultiplesVisible
        End Get
        Set(ByVal Value As Boolean)
            m_IsMotherOfMultiplesVisible = Value
            RaisePropertyChanged("IsMotherOfMultiplesVisible")
        End Set
    End Property
    Public Property SelectedFoodAgeCategory As Tormevo.Model.Lookup.FoodAgeCategory
        Get
            Return m_SelectedFoodAgeCategory
        End Get
        Set(ByVal value As Tormevo.Model.Lookup.FoodAgeCategory)
            m_SelectedFoodAgeCategory = value
            RaisePropertyChanged("SelectedFoodAgeCategory")
        End Set
    End Property
    Public Property SelectedFormulaGivenAmount As Tormevo.Model.Lookup.FormulaGivenAmount
        Get
            Return m_SelectedFormulaGivenAmount
        End Get
        Set(ByVal value As Tormevo.Model.Lookup.FormulaGivenAmount)
            m_SelectedFormulaGivenAmount = value
            RaisePropertyChanged("SelectedFormulaGivenAmount")
        End Set
    End Property
    Public Property AlternateQuantityList As ThreadSafeObservableCollection(Of AltQtyFoodListVM)
        Get
            Return m_DefaultFoodPrescriptionList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of AltQtyFoodListVM))
            ' Replacing the whole list runs validation for it before listeners are told of the
            ' change.
            m_DefaultFoodPrescriptionList = Value
            Me.Validate("AlternateQuantityList")
            RaisePropertyChanged("AlternateQuantityList")
        End Set
    End Property


    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            'Includes the validationerrors of fooditemVM
            Dim _errors = MyBase.ValidationErrors
            For Each _foodPrescription As AltQtyFoodListVM In AlternateQuantityList
                ' The concatenation is lazy, so the combined sequence is rebuilt each time it is
                ' enumerated and reflects the rows as they are at that moment.
                _errors = _errors.Concat(_foodPrescription.ValidationErrors)
            Next
            Return _errors
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            ' Access is checked on every read, not cached.
            Return SecurityManager.IsReadOnly(SecurityManager.SecureObject.AlternatingFoodQuantities, False)
        End Get
    End Property

    ''' <summary>
    ''' Reads as False whatever is assigned. The delete command's CanExecute depends on this value.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

            End Set
    End Property
#End Region
#Region "  Properties And Methods  "

    Private m_AddFoodItemHeader As String
    Public Property AddFoodItemHeader As String
        Get
            Return m_AddFoodItemHeader
        End Get
        Set(value As String)
            m_AddFoodItemHeader = value
            RaisePropertyChanged("AddFoodItemHeader")
        End Set
    End Property

    Private m_AddItemEnabled As Boolean
    Public Property AddItemEnabled As Boolean
        Get
            Return m_AddItemEnabled
        End Get
        Set(value As Boolean)
            m_AddItemEnabled = value
            RaisePropertyChanged("AddItemEnabled")
        End Set
    End Property

    Public Property SelectedFoodCategoryItem As FoodCategory
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategory)
            ' Setting a category reloads FoodSubcategoryList with the subcategories active now.
            ' Setting Nothing keeps the old list. This setter raises no change notification, which
            ' is why AddSubcat raises one itself after clearing it.
            m_SelectedFoodCategory = value
            If value IsNot Nothing Then
                Me.GetFoodSubcategoryDescriptionForSelectedCategory()
            End If
            ClearValidationErrors("SelectedFoodCategoryItem")
        End Set
    End Property


    Private m_SelectedFoodsubcategoryItem As FoodSubcategory
    Public Property SelectedFoodsubcategoryItem As FoodSubcategory
        Get
            Return m_SelectedFoodsubcategoryItem
        End Get
        Set(value As FoodSubcategory)
            m_SelectedFoodsubcategoryItem = value
            RaisePropertyChanged("SelectedFoodsubcategoryItem")
            ' Looks up the maximum for the new subcategory so that SelectedMonth2Quantity and the
            ' twice-the-maximum check use current figures.
            Me.PopulateSubcatQuantities()
        End Set
    End Property

    Private m_FoodSubcategoryList As List(Of FoodSubcategory)
    Public Property FoodSubcategoryList As List(Of FoodSubcategory)
        Get
            Return m_FoodSubcategoryList
        End Get
        Set(value As List(Of FoodSubcategory))
            m_FoodSubcategoryList = value
            RaisePropertyChanged("FoodSubcategoryList")
        End Set
    End Property


    Public Property Quantity As Decimal
        Get
            Return m_Quantity
        End Get
        Set(value As Decimal)
            m_Quantity = value
            ' Month 2 is derived from Quantity, so both property names are raised.
            RaisePropertyChanged("Quantity", "SelectedMonth2Quantity")
            Me.ClearValidationErrors("Quantity")
        End Set
    End Property

    Public ReadOnly Property SelectedMonth2Quantity As Decimal
        Get
            ' The two months together always add up to twice the maximum. Example: a maximum of 10
            ' and a first month of 12 give 10 + (10 − 12) = 8 for month 2. A first month of 20
            ' gives 0.
            Return m_SelectedMaximumQuantity + (m_SelectedMaximumQuantity - m_Quantity)
        End Get
    End Property

    Private m_SelectedMaximumQuantity As Decimal
    Public Property SelectedMaximumQuantity As Decimal
        Get
            Return m_SelectedMaximumQuantity
        End Get
        Set(value As Decimal)
            m_SelectedMaximumQuantity = value
            RaisePropertyChanged("SelectedMaximumQuantity", "SelectedMonth2Quantity")
        End Set
    End Property


#End Region


#Region "  Commands and methods "
    Public ReadOnly Property LoadDefinition As ICommand
        Get
            ' Each command getter builds a new RelayCommand on every read.
            Return New RelayCommand(AddressOf LoadAlternatingQuantityDefinition)
        End Get
    End Property
    ''' <summary>
    ''' Save Command for saving the food classification .
    ''' </summary>
    Public ReadOnly Property SaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Cancel Command for navigating back.
    ''' </summary>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Command for adding the subcategory and quantities to the grid.
    ''' </summary>
    Public ReadOnly Property AddSubcatCommand As ICommand
        Get
            ' Can run only when the user has update access to the alternate foods tab.
            Return New RelayCommand(AddressOf AddSubcat, Function(a) SecurityManager.HasUpdateAccess(SecurityManager.SecureObject.AlternateFoodsTab, True))
        End Get
    End Property


    ''' <summary>
    ''' Command for deleting the subcategory quantities from the grid.
    ''' </summary>
    Public ReadOnly Property DeleteSubcategoryCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteSubcategory, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Initializes the form and properties of the View/Edit Subcategories VM
    ''' </summary>
    Private Sub Initialize()

        ' Initialize properties of the ViewModel
        AddFoodItemHeader = "Add Food Item"

        ' Populate Food Category
        For Each item As FoodCategory In Tormevo.Model.FoodCategory.GetAllFoodCategories
            m_FoodCategory.Add(item)
        Next

        ' Set the PageIsDirty Flag to True
        PageIsDirty = True

    End Sub

    ''' <summary>
    ''' Needs SelectedFoodCategoryItem to be set. Its setter calls this method only for non-null
    ''' values.
    ''' </summary>
    Private Sub GetFoodSubcategoryDescriptionForSelectedCategory()
        ' Instantiate the FoodSubcategory 
        Dim _FoodSubcategoryList As List(Of FoodSubcategory) = FoodSubcategory.GetFoodSubcategoriesActiveNow(SelectedFoodCategoryItem.ID)

        Me.FoodSubcategoryList = _FoodSubcategoryList

    End Sub

    Private Sub ValidateAddSubcat()
        Me.ClearValidationErrors("Quantity")
        ' Together the two checks keep Quantity above 0 and no higher than twice
        ' SelectedMaximumQuantity, which keeps SelectedMonth2Quantity at zero or above. Example:
        ' with a maximum of 10, 0 and 21 are rejected and 20 is accepted.
        If Me.Quantity <= 0 Then
            Me.AddValidationError("Quantity", "1st Month Quantity cannot be less than or equal to 0.", MessageType.Erratum)
        End If
        If Me.Quantity > (Me.SelectedMaximumQuantity * 2) Then
            Me.AddValidationError("Quantity", "1st Month Quantity cannot be greater than twice as large as the Maximum Quantity.", MessageType.Erratum)
        End If
    End Sub

    Private Sub AddSubcat(ByVal Value As Object)
        ValidateAddSubcat()
        ' ValidationErrors includes every row's errors, so an existing invalid row also stops the
        ' add.
        If Me.ValidationErrors.Count > 0 Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        If SelectedFoodCategoryItem IsNot Nothing AndAlso SelectedFoodsubcategoryItem IsNot Nothing Then
            ' A subcategory may appear only once in the grid. The check compares against the rows
            ' already there, not against storage.
            Dim _FoodItemExist As Boolean = AlternateQuantityList.Where(Function(_Item) _Item.AltQtyFood.FoodSubcategoryID = SelectedFoodsubcategoryItem.ID).Any
            If _FoodItemExist Then
                ' the current food item id exists in the current table or the db , Post an informational message

                PostStatusMessage("The Food Subcategory is already defined for this Food Classification", Events.StatusMessageTypeEnum.Informational)
            Else
                ' Add the current item in to the data grid and add to the db as well.
                Dim _FoodAlternatequantity As New FoodAlternatingQuantity
                Dim _ItemToAdd As AltQtyFoodListVM
                With _FoodAlternatequantity
                    .ID = 0
                    ' The new row takes the loaded classification's ID and a zero ID of its own.
                    ' Its maximum is read again for this pair rather than taken from
                    ' SelectedMaximumQuantity.
                    .FoodClassificationID = m_FoodClassification.ID
                    .FoodSubcategoryID = SelectedFoodsubcategoryItem.ID
                    .MaximumQuantity = Food.GetMaximumFoodQuantityBySubCategory(m_FoodClassification.ID, SelectedFoodsubcategoryItem.ID)
                    .Month1Quantity = Quantity
                End With
                _ItemToAdd = New AltQtyFoodListVM(_FoodAlternatequantity)
                AlternateQuantityList.Add(_ItemToAdd)
                RaisePropertyChanged("AlternateQuantityList")
                ' The inputs are reset after the add. Going through the Quantity setter also
                ' clears its errors. SelectedMaximumQuantity keeps its last value, because
                ' PopulateSubcatQuantities skips a null subcategory.
                Me.Quantity = 0
                SelectedFoodCategoryItem = Nothing
                SelectedFoodsubcategoryItem = Nothing
                Me.PageIsDirty = True
                RaisePropertyChanged("SelectedFoodCategoryItem")
            End If
        Else
            ' Reached when either the category or the subcategory is missing.
            Me.PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.FoodCatandSubcatRequired, Events.StatusMessageTypeEnum.Informational)
            Return
        End If

    End Sub

    Private Sub PopulateSubcatQuantities()

        ' Both the subcategory and a loaded classification are needed. Otherwise
        ' SelectedMaximumQuantity keeps its previous value.
        If Not Me.SelectedFoodsubcategoryItem Is Nothing AndAlso m_FoodClassification IsNot Nothing Then
            Me.SelectedMaximumQuantity = Food.GetMaximumFoodQuantityBySubCategory(m_FoodClassification.ID, Me.SelectedFoodsubcategoryItem.ID)
        End If

    End Sub

    ''' <summary>
    ''' Receives the row as the command parameter. A Nothing parameter does nothing, and a parameter
    ''' of another type makes CType throw. Removing a row changes only the grid, and storage
    ''' reflects the removal on the next save.
    ''' </summary>
    Private Sub OnDeleteSubcategory(ByVal Value As Object)

        ' Cast the entry passed in to the view model for data access
        Dim _item As AltQtyFoodListVM = CType(Value, AltQtyFoodListVM)

        ' Check for a null value
        If _item Is Nothing Then Return

        ' Delete the entry
        AlternateQuantityList.Remove(_item)
        RaisePropertyChanged("AlternateQuantityList")
        PageIsDirty = True

    End Sub

    Private Sub OnSave(ByVal Value As Object)
        Me.ClearAllValidationErrors()
        ' The pre-save checks report a missing classification, so when IsValid is True,
        ' m_FoodClassification is set before its ID is read below.
        Me.CheckPreSaveValidation()
        If Me.IsValid Then
            IsValidationErrorSummaryVisible = False
            'save the quantities to the db
            Dim _fcID As Integer = Me.m_FoodClassification.ID
            Dim _faqs As New List(Of FoodAlternatingQuantity)
            For Each item As AltQtyFoodListVM In AlternateQuantityList

                ' Fresh entities are built from the rows and carry only the subcategory, the
                ' classification and both month quantities.
                Dim _faq As New FoodAlternatingQuantity
                _faq.FoodSubcategoryID = item.FoodSubcategory.ID
                _faq.FoodClassificationID = item.FoodClassificationID
                _faq.Month1Quantity = item.Month1Quantity
                _faq.Month2Quantity = item.Month2Quantity

                _faqs.Add(_faq)

            Next

            ' The whole grid is passed as one definition for the classification, so rows removed
            ' from the grid are absent from this list.
            FoodAlternatingQuantity.SaveAlternatingQuantityDefinition(_fcID, _faqs)

            Me.PostStatusMessage(StringTable.Food.FoodPrescription.InformationMessages.QuantitiesUpdated)
            'update the flag to false
            Me.PageIsDirty = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        For Each _foodPrescription As AltQtyFoodListVM In AlternateQuantityList
            ' Each row runs its own checks first, so its errors are already present when
            ' ValidationErrors merges them.
            _foodPrescription.CheckPreSaveValidation()
        Next
        Me.Validate("AlternateQuantityList")
        Me.Validate("SelectedWICCategory")
        ' Raising ValidationErrors makes bindings read the merged list again.
        RaisePropertyChanged("ValidationErrors")
    End Sub

    Private Sub Validate(ByVal propertyName As String)
        Select Case propertyName
            Case "SelectedWICCategory"
                ' The error is filed under SelectedWICCategory, because the classification comes
                ' from the WIC and related selections made before loading.
                If Me.m_FoodClassification Is Nothing Then
                    Me.AddValidationError(propertyName, "A selection of the Food Classification must be made before the Save operation can occur.", MessageType.Erratum)
                    Return
                End If
        End Select
    End Sub

    Private Sub OnCancel(ByVal Value As Object)
        ' Navigates back without saving and without checking PageIsDirty here.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub LoadAlternatingQuantityDefinition(ByVal _Object As Object)
        ' Clear all validations
        Me.ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False

        'The WIC Category and Age Category are mandatory fields for searching the food ,so proceed only after those values are not null
        If Me.SelectedWICCategory Is Nothing Or Me.SelectedFoodAgeCategory Is Nothing Then
            PostStatusMessage(StringTable.Food.FoodPrescription.ValidationErrorMessages.NoWicOrAgeCategorySelected)
            Exit Sub
        End If
        'Start Asynchronous Calls and Wire up the Completion Delegates
        Me.IsPageLoading = True
        ' OnLoad runs through StartAsynchronousTasks, and the command parameter is passed along to
        ' it.
        Me.StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnLoad, _Object))
    End Sub

    ''' <summary>
    ''' Chooses the lookup arguments by WIC ID. IDs 1 and 2 pass the fixed value 7, the chosen
    ''' formula amount and the multiples flag. ID 3 passes 7 and 1. ID 5 passes the chosen age
    ''' category and 1. Other IDs pass the chosen age category and formula amount. Example: ID 5
    ''' with age category 4 calls GetFoodClassification(5, 4, 1, False). Every path except a missing
    ''' formula amount goes on to fill the grid.
    ''' </summary>
    Private Sub OnLoad(ByVal NavigateTo As Object)
        If (Me.SelectedWICCategory.ID = 1) Then
            If (Me.SelectedFormulaGivenAmount IsNot Nothing) Then
                m_FoodClassification = FoodClassificationCalculation.GetFoodClassification(Me.SelectedWICCategory.ID, 7, Me.SelectedFormulaGivenAmount.ID, Me.IsMotherOfMultiples)
                PopulateFoodItemsbyFoodClassification()
            Else : IsPageLoading = False : PostStatusMessage(StringTable.Food.FoodPrescription.ValidationErrorMessages.NoFormulaGivenAmountSelected)
            End If
        ElseIf (Me.SelectedWICCategory.ID = 5) Then
            m_FoodClassification = FoodClassificationCalculation.GetFoodClassification(Me.SelectedWICCategory.ID, Me.SelectedFoodAgeCategory.ID, 1, False)
            PopulateFoodItemsbyFoodClassification()
        ElseIf (Me.SelectedWICCategory.ID = 3) Then
            m_FoodClassification = FoodClassificationCalculation.GetFoodClassification(Me.SelectedWICCategory.ID, 7, 1, False)
            PopulateFoodItemsbyFoodClassification()
        Else
            If (Me.SelectedFormulaGivenAmount IsNot Nothing) Then
                If Me.SelectedWICCategory.ID = 2 Then
                    m_FoodClassification = FoodClassificationCalculation.GetFoodClassification(Me.SelectedWICCategory.ID, 7, Me.SelectedFormulaGivenAmount.ID, Me.IsMotherOfMultiples)
                Else
                    m_FoodClassification = FoodClassificationCalculation.GetFoodClassification(Me.SelectedWICCategory.ID, Me.SelectedFoodAgeCategory.ID, Me.SelectedFormulaGivenAmount.ID, False)
                End If
                PopulateFoodItemsbyFoodClassification()
            Else
                ' Without a formula amount no lookup happens, so loading is ended here rather than
                ' in PopulateFoodItemsbyFoodClassification.
                IsPageLoading = False
                PostStatusMessage(StringTable.Food.FoodPrescription.ValidationErrorMessages.NoFormulaGivenAmountSelected)
            End If
        End If
    End Sub

    Private Sub PopulateFoodItemsbyFoodClassification()
        ' The grid is emptied first so rows from an earlier classification never mix with the new
        ' ones. A lookup that finds nothing leaves the grid empty.
        AlternateQuantityList.Clear()
        If m_FoodClassification IsNot Nothing Then
            Dim _FoodItems As List(Of FoodAlternatingQuantity) = FoodAlternatingQuantity.GetAlternatingQuantitiesByFoodClassificationID(m_FoodClassification.ID)
            If _FoodItems IsNot Nothing AndAlso _FoodItems.Count > 0 Then
                For Each _items In _FoodItems
                    Dim _ItemToAdd = New AltQtyFoodListVM(_items)
                    ' The classification ID is copied onto the row view model separately, and
                    ' OnSave reads it from there.
                    _ItemToAdd.FoodClassificationID = _items.FoodClassificationID
                    AlternateQuantityList.Add(_ItemToAdd)
                Next
            Else
                Me.PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage)
            End If

            Me.IsPageLoading = False
        Else
            Me.IsPageLoading = False
            Me.PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage)
        End If
        ' AddItemEnabled becomes True even when no classification or no rows were found.
        Me.AddItemEnabled = True
        'set the flag to false so that when loading the window , the flag is displayed as no changes
        Me.PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Handler for the row dirty event. Its payload is ignored.
    ''' </summary>
    Private Sub SetPageDirtyFlag(ByVal param As Object)
        Me.PageIsDirty = True
    End Sub

#End Region
End Class
