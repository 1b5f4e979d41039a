' View model behind the food basket popup, editing a basket's header fields and its list of item
' rows. The constructor either starts a blank basket dated today or wraps the stored detail rows
' of an existing one. InitializeProperties then loads the category lists and attaches category
' objects to each row. The item editor (category, filtered subcategory, Quantity, Size, IsGeneric,
' RequiredRedemptionCount) either writes back into a selected row or adds or merges a new row.
' Save validates the header, copies the view models into fresh model objects, saves them, raises
' SaveButtonPressed and publishes a navigation event, while Cancel may prompt and then route to
' Save.
Imports Tormevo.Clinic.ViewModel.StringTable
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService

Public Class FoodBasketDetail
    Inherits ViewModelBase

#Region " Member variables "

    ''' <summary>
    ''' Backing field for FoodBasket, created on first read of that property; IsFoodCategoryLocked
    ''' reads this field directly, so it can still be Nothing there.
    ''' </summary>
    Private m_FoodBasket As FoodBasketVM

    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Starts as an empty list so bindings never see Nothing before GetCategories replaces it.
    ''' </summary>
    Private m_FoodCategories As List(Of FoodCategory) = New List(Of FoodCategory)
    ''' <summary>
    ''' Cleared in place and then replaced by GetSubcategoryBySelectedFoodCategory whenever the
    ''' selected category changes.
    ''' </summary>
    Private m_FoodSubcategories As List(Of Model.FoodSubcategory) = New List(Of Model.FoodSubcategory)

    Private m_SelectedFoodCategoryItem As FoodCategory
    Private m_SelectedFoodSubCategoryItem As Model.FoodSubcategory
    Private m_UnitofMeasure As String
    Private m_CategoryFocus As Boolean = False
    ''' <summary>
    ''' Every subcategory active now, loaded once; FoodSubcategories is always a filtered subset of
    ''' it.
    ''' </summary>
    Private m_AllFoodSubCategories As List(Of Model.FoodSubcategory)
    ''' <summary>
    ''' Quantity, Size and RequiredRedemptionCount keep the raw text the user typed; they are
    ''' converted with CDec, CInt or CShort only when an item is added or the basket is saved.
    ''' </summary>
    Private m_Quantity As String
    Private m_RequiredRedemptionCount As String
    Private m_Size As String
    Private m_IsGeneric As Boolean
    Private m_SelectedFoodBasketDetailItem As FoodBasketDetailVM

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The parameter is ByRef, but the constructor never assigns to it, so the caller's variable is
    ''' left unchanged.
    ''' </summary>
    Public Sub New(ByRef _SelectedFoodBasket As Tormevo.Model.FoodBasket)

        HelpLink = Help.Food_Basket_Details

        If _SelectedFoodBasket Is Nothing Then
            'This will be a new Food Basket.
            FoodBasket.FoodBasketModel = New Tormevo.Model.FoodBasket()
            ' A new basket starts today; the StartDate rule rejects past dates only while ID is 0,
            ' so this default passes.
            FoodBasket.StartDate = TormevoDate.Today

            FoodBasket.ToValidate = True
            FoodBasket.IsActive = True

        Else
            'FoodBasketModel Is an EXISTING FoodBasketModel.
            FoodBasket.FoodBasketModel = _SelectedFoodBasket

            ' For an existing basket each stored detail is wrapped in a FoodBasketDetailVM; their
            ' category and subcategory objects are filled in later by InitializeProperties.
            Dim _FoodBasketDetails As List(Of Tormevo.Model.FoodBasketDetail) = DataServicesFactory.GetVendorDataservice.GetAllFoodBasketDetailsByFoodBasket(_SelectedFoodBasket.ID)
            For Each _FoodBasketDetail As Tormevo.Model.FoodBasketDetail In _FoodBasketDetails
                Dim _FoodBasketDetailVM As New FoodBasketDetailVM()
                _FoodBasketDetailVM.FoodBasketDetailModel = _FoodBasketDetail
                FoodBasket.FoodBasketDetails.Add(_FoodBasketDetailVM)
            Next

            FoodBasket.ToValidate = False
            ' OrigStartDate keeps the stored start date before any edit.
            FoodBasket.OrigStartDate = _SelectedFoodBasket.StartDate
            ' A used basket makes IsFoodCategoryLocked return True for the whole edit session.
            FoodBasket.IsFoodBasketUsed = Tormevo.Model.FoodBasket.GetIsFoodBasketUsed(FoodBasket.ID)

        End If

        ' Must run after the detail rows are added, because it resolves the category objects for
        ' each row.
        InitializeProperties()

    End Sub

#End Region


#Region " Popup "

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
        End Set
    End Property

#End Region

#Region " Properties "

    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()

    ''' <summary>
    ''' The getter lazily creates an empty FoodBasketVM, which lets the constructor assign
    ''' FoodBasketModel without a prior set. The setter also raises IsFoodCategoryLocked, since that
    ''' property depends on the basket's IsFoodBasketUsed flag.
    ''' </summary>
    Public Property FoodBasket As FoodBasketVM
        Get
            If m_FoodBasket Is Nothing Then m_FoodBasket = New FoodBasketVM()
            Return m_FoodBasket
        End Get
        Set(ByVal value As FoodBasketVM)
            m_FoodBasket = value
            RaisePropertyChanged("FoodBasket", "IsFoodCategoryLocked")
        End Set
    End Property

    Public ReadOnly Property IsEBTEnabled As Boolean
        Get
            ' Decides whether Validate requires RequiredRedemptionCount.
            Return SystemConfiguration.Current.IsEBTEnabled
        End Get
    End Property

    ''' <summary>
    ''' Set to True after every clear, add and remove; the setter raises a change even when the
    ''' value is already True, and nothing here sets it back to False.
    ''' </summary>
    Public Property CategoryFocus As Boolean
        Get
            Return m_CategoryFocus
        End Get
        Set(ByVal value As Boolean)
            m_CategoryFocus = value
            RaisePropertyChanged("CategoryFocus")
        End Set
    End Property

#Region "Food Category/Subcategory Drop-downs"

    ''' <summary>
    ''' Raises no change notification; it is filled once by GetCategories.
    ''' </summary>
    Public Property AllFoodSubCategories() As List(Of Model.FoodSubcategory)
        Get
            Return m_AllFoodSubCategories
        End Get
        Set(ByVal value As List(Of Model.FoodSubcategory))
            m_AllFoodSubCategories = value
        End Set
    End Property

    Public Property FoodCategories() As List(Of FoodCategory)
        Get
            Return m_FoodCategories
        End Get
        Set(ByVal value As List(Of FoodCategory))
            m_FoodCategories = value
            RaisePropertyChanged("FoodCategories")
        End Set
    End Property

    ''' <summary>
    ''' A read-only page or a used basket always locks. Otherwise the lock applies only when the
    ''' selected category is cash value or formula. For example, an editable new basket with a
    ''' cash-value category selected gives True, and with no category selected gives False.
    ''' </summary>
    Public ReadOnly Property IsFoodCategoryLocked As Boolean
        Get
            If Not PageIsReadOnly AndAlso (m_FoodBasket Is Nothing OrElse Not m_FoodBasket.IsFoodBasketUsed) Then
                Return m_SelectedFoodCategoryItem IsNot Nothing AndAlso (m_SelectedFoodCategoryItem.IsCashValue OrElse m_SelectedFoodCategoryItem.IsFormula)
            Else
                Return True
            End If
        End Get
    End Property

    Public Property SelectedFoodCategoryItem() As FoodCategory
        Get
            Return m_SelectedFoodCategoryItem
        End Get
        Set(ByVal value As FoodCategory)
            ' Compares by reference, so choosing the same object again neither refilters
            ' subcategories nor resets Quantity and Size.
            If Not (m_SelectedFoodCategoryItem Is value) Then
                m_SelectedFoodCategoryItem = value
                ' Refilters the subcategory list before validation; the previously selected
                ' subcategory is not cleared here.
                GetSubcategoryBySelectedFoodCategory()
                If value IsNot Nothing Then
                    Validate("SelectedFoodCategoryItem")

                    ' Cash-value and formula categories force Quantity and Size to "1"; each
                    ' setter validates its new value.
                    If value.IsCashValue OrElse value.IsFormula Then
                        Quantity = "1"
                        Size = "1"
                    End If
                End If
                RaisePropertyChanged("FoodSubcategories", "IsFoodCategoryLocked")
            End If
        End Set
    End Property

    Public Property FoodSubcategories() As List(Of Model.FoodSubcategory)
        Get
            Return m_FoodSubcategories
        End Get
        Set(ByVal value As List(Of Model.FoodSubcategory))
            m_FoodSubcategories = value
            RaisePropertyChanged("FoodSubcategories")
        End Set
    End Property

    Public Property SelectedFoodSubCategoryItem() As Model.FoodSubcategory
        Get
            Return m_SelectedFoodSubCategoryItem
        End Get
        Set(ByVal value As Model.FoodSubcategory)
            ' No equality check is made. Validation runs only for a non-null value, so clearing
            ' the selection adds no error; the missing-subcategory error comes later from
            ' CheckPreSaveValidation.
            m_SelectedFoodSubCategoryItem = value
            If value IsNot Nothing Then
                Validate("SelectedFoodSubCategoryItem")
            End If
            RaisePropertyChanged("SelectedFoodSubCategoryItem", "UnitofMeasure")
        End Set
    End Property

    ''' <summary>
    ''' While a subcategory is selected, the getter recomputes the unit from it, overriding any
    ''' stored value. Otherwise it returns the last stored value, which category changes reset to
    ''' "".
    ''' </summary>
    Public Property UnitofMeasure() As String
        Get
            If m_SelectedFoodSubCategoryItem IsNot Nothing Then
                m_UnitofMeasure = m_SelectedFoodSubCategoryItem.GetUnitOfMeasureByCategoryCode
            End If
            Return m_UnitofMeasure
        End Get
        Private Set(ByVal value As String)
            m_UnitofMeasure = value
            RaisePropertyChanged("UnitofMeasure")
        End Set
    End Property

    Public Property Quantity() As String
        Get
            Return m_Quantity
        End Get
        Set(ByVal value As String)
            ' The setter validates on every assignment, including Nothing from
            ' OnClearFoodBasketItem; that method clears the resulting errors at its end.
            m_Quantity = value
            Validate("Quantity")
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    Public Property RequiredRedemptionCount() As String
        Get
            Return m_RequiredRedemptionCount
        End Get
        Set(ByVal value As String)
            m_RequiredRedemptionCount = value
            Validate("RequiredRedemptionCount")
            RaisePropertyChanged("RequiredRedemptionCount")
        End Set
    End Property

    Public Property Size() As String
        Get
            Return m_Size
        End Get
        Set(ByVal value As String)
            m_Size = value
            Validate("Size")
            RaisePropertyChanged("Size")
        End Set
    End Property

    Public Property IsGeneric() As Boolean
        Get
            Return m_IsGeneric
        End Get
        Set(ByVal value As Boolean)
            m_IsGeneric = value
            RaisePropertyChanged("IsGeneric")
        End Set
    End Property
#End Region

#Region "mangage the 'selectedfoodbasketdetailitem'"

    ''' <summary>
    ''' True only when a row is selected and its IsExisting is False. The two title properties below
    ''' use the same test, so selecting a row whose IsExisting is True leaves the editor in Add
    ''' mode.
    ''' </summary>
    Public ReadOnly Property IsFoodBasketItemSelected() As Boolean
        Get
            'return true if a foodbasketitem has already been selected for edit
            Return (m_SelectedFoodBasketDetailItem IsNot Nothing) AndAlso Not m_SelectedFoodBasketDetailItem.IsExisting
        End Get
    End Property

    Public ReadOnly Property AddFoodBasketItemButtonTitle() As String
        Get
            If (m_SelectedFoodBasketDetailItem IsNot Nothing) AndAlso Not m_SelectedFoodBasketDetailItem.IsExisting Then
                Return "Update"
            Else
                Return "Add"
            End If
        End Get
    End Property

    Public ReadOnly Property AddFoodBasketItemGroupBoxHeaderTitle() As String
        Get
            If (m_SelectedFoodBasketDetailItem IsNot Nothing) AndAlso Not m_SelectedFoodBasketDetailItem.IsExisting Then
                Return "Update Item in Food Basket"
            Else
                Return "Add Item to Food Basket"
            End If
        End Get
    End Property

    Public Property SelectedFoodBasketDetailItem() As FoodBasketDetailVM
        Get
            Return m_SelectedFoodBasketDetailItem
        End Get

        Set(ByVal value As FoodBasketDetailVM)
            m_SelectedFoodBasketDetailItem = value

            ' Copies the row into the editor fields. The category must be set before the
            ' subcategory, because its setter refilters FoodSubcategories, and the subcategory
            ' lookup searches that filtered list. Single requires exactly one match in each list.
            If (value IsNot Nothing) AndAlso Not value.IsExisting Then
                Quantity = m_SelectedFoodBasketDetailItem.Quantity
                Size = m_SelectedFoodBasketDetailItem.Size
                SelectedFoodCategoryItem = (From _Item In FoodCategories
                                            Where _Item.ID = m_SelectedFoodBasketDetailItem.FoodSubCategoryItem.FoodCategoryID).Single
                SelectedFoodSubCategoryItem = (From _Item In FoodSubcategories
                                               Where _Item.ID = m_SelectedFoodBasketDetailItem.FoodSubCategoryItem.ID).Single
                IsGeneric = m_SelectedFoodBasketDetailItem.IsGeneric
                RequiredRedemptionCount = m_SelectedFoodBasketDetailItem.RequiredRedemptionCount
            End If

            RaisePropertyChanged("SelectedFoodBasketDetailItem", "IsFoodBasketItemSelected", "AddFoodBasketItemButtonTitle", "AddFoodBasketItemGroupBoxHeaderTitle")

        End Set
    End Property
#End Region

#End Region

#Region " Command properties "

    ''' <summary>
    ''' Every read of a command property builds a new RelayCommand. Save and Cancel have no
    ''' CanExecute predicate, while the three item commands share
    ''' FoodBasketDetailCommand_CanExecute.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSave))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property

    Public ReadOnly Property AddFoodBasketItemCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnAddFoodBasketItem), New Predicate(Of Object)(AddressOf FoodBasketDetailCommand_CanExecute))
        End Get
    End Property

    Public ReadOnly Property RemoveFoodBasketItemCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnRemoveFoodBasketItem), New Predicate(Of Object)(AddressOf FoodBasketDetailCommand_CanExecute))
        End Get
    End Property

    Public ReadOnly Property ClearFoodBasketItemCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnClearFoodBasketItem), New Predicate(Of Object)(AddressOf FoodBasketDetailCommand_CanExecute))
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads AllFoodSubCategories, so GetCategories must have run first. When no category is
    ''' selected, FoodSubcategories stays as the emptied list; the change notification for it is
    ''' raised by the SelectedFoodCategoryItem setter.
    ''' </summary>
    Private Sub GetSubcategoryBySelectedFoodCategory()
        UnitofMeasure = ""
        m_FoodSubcategories.Clear()
        If SelectedFoodCategoryItem IsNot Nothing Then
            FoodSubcategories = (From x In AllFoodSubCategories
                                 Where x.FoodCategoryID = SelectedFoodCategoryItem.ID).ToList
        End If
        RaisePropertyChanged("UnitofMeasure")
    End Sub

    Private Sub GetCategories()
        FoodCategories = FoodCategory.GetAllFoodCategories()
        ' Loads the full list of subcategories active now; categories and subcategories are
        ' fetched only here.
        AllFoodSubCategories = Model.FoodSubcategory.GetFoodSubcategoriesActiveNow(0)
    End Sub

    Private Sub InitializeProperties()
        GetCategories()

        ' Resolves each row's subcategory by ID and then that subcategory's category. The
        ' duplicate check in OnAddFoodBasketItem and the editor loading both need
        ' FoodSubCategoryItem to be set on every row.
        For Each _Item In FoodBasket.FoodBasketDetails
            _Item.FoodSubCategoryItem = Model.FoodSubcategory.GetFoodSubcategory(_Item.FoodSubcategoryID)
            _Item.FoodCategoryItem = FoodCategory.GetFoodCategory(_Item.FoodSubCategoryItem.FoodCategoryID)
        Next

        RaisePropertyChanged("FoodCategories", "FoodSubCategories")

    End Sub

    ''' <summary>
    ''' The NavigateTo argument is ignored. A prompt appears only when the page is dirty and
    ''' editable; otherwise the code runs the No path directly.
    ''' </summary>
    Private Sub OnCancel(ByVal NavigateTo As Object)
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub

    ''' <summary>
    ''' No discards the edits and closes the popup, and Yes runs OnSave. Any other result, such as
    ''' Cancel, does nothing and keeps the popup open.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then

            ClearAllValidationErrors()

            ShowPopup = False
            PageIsDirty = False
            FoodBasket.PageIsDirty = False

            RaiseEvent CancelButtonPressed()

        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Resets every editor field. Each setter validates as it goes, so the errors this adds are
    ''' removed by ClearAllValidationErrors below.
    ''' </summary>
    Private Sub OnClearFoodBasketItem(NavigateTo As Object)

        CategoryFocus = True
        IsGeneric = False
        Quantity = Nothing
        SelectedFoodCategoryItem = Nothing
        SelectedFoodSubCategoryItem = Nothing
        Size = Nothing
        RequiredRedemptionCount = Nothing
        ' The getter still recomputes the unit whenever a subcategory is selected; here the
        ' subcategory has just been set to Nothing, so the cleared value sticks.
        UnitofMeasure = Nothing
        'Get out of add/edit mode (forces a refresh)
        SelectedFoodBasketDetailItem = Nothing

        'clear the rubble
        ClearAllValidationErrors()
        RaisePropertyChanged("Size", "Quantity", "IsGeneric", "RequiredRedemptionCount", "SelectedFoodCategoryItem", "SelectedFoodSubCategoryItem")
        RaisePropertyChanged("SelectedFoodBasketDetailItem", "IsFoodBasketItemSelected", "AddFoodBasketItemButtonTitle", "AddFoodBasketItemGroupBoxHeaderTitle")

    End Sub

    ''' <summary>
    ''' Validates only the editor fields, then either updates the selected row in place or builds a
    ''' new row. On success the editor is cleared and the page marked dirty; on failure the error
    ''' summary is shown.
    ''' </summary>
    Private Sub OnAddFoodBasketItem(NavigateTo As Object)

        ClearAllValidationErrors()
        ' CheckPreSaveValidation only checks editor fields that have not been validated yet; blank
        ' values are reset so that their setters validate again.
        CheckPreSaveValidation()

        If IsValid Then
            'clear the rubble
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False

            ' Update mode copies the editor text into the row as typed, including
            ' RequiredRedemptionCount, which is not converted in this branch.
            If IsFoodBasketItemSelected Then
                SelectedFoodBasketDetailItem.FoodCategoryItem = SelectedFoodCategoryItem
                SelectedFoodBasketDetailItem.FoodCategoryItem.ID = SelectedFoodCategoryItem.ID
                SelectedFoodBasketDetailItem.FoodSubCategoryItem = SelectedFoodSubCategoryItem
                SelectedFoodBasketDetailItem.Size = Size
                SelectedFoodBasketDetailItem.Quantity = Quantity
                SelectedFoodBasketDetailItem.IsGeneric = IsGeneric
                SelectedFoodBasketDetailItem.FoodBasketID = FoodBasket.ID
                SelectedFoodBasketDetailItem.RequiredRedemptionCount = RequiredRedemptionCount
            Else
                'this is a new item
                'large potential for exception throwing here...use the viewmodel to inistialize the new FoodBasketDetail.
                Dim _FoodBasketDetail As New FoodBasketDetailVM()
                _FoodBasketDetail.FoodCategoryItem = SelectedFoodCategoryItem
                _FoodBasketDetail.FoodSubCategoryItem = SelectedFoodSubCategoryItem
                _FoodBasketDetail.Size = Size
                _FoodBasketDetail.Quantity = Quantity
                _FoodBasketDetail.IsGeneric = IsGeneric
                _FoodBasketDetail.FoodBasketID = FoodBasket.ID
                Try 'throws exception if not a decimal
                    ' Only new rows pass through a decimal conversion; empty or non-numeric text
                    ' such as "" or "abc" is stored as "0".
                    _FoodBasketDetail.RequiredRedemptionCount = CStr(CDec(RequiredRedemptionCount))
                Catch
                    _FoodBasketDetail.RequiredRedemptionCount = "0"
                End Try

                'to make sure same category,subcategory,size combo is not added to FoodBasket (which creates duplicates in the EF object graph)
                Dim _ExistingFoodBasketDetail As FoodBasketDetailVM = Nothing
                Dim _FoodBasketDetailExists As Boolean = False

                If FoodBasket.FoodBasketDetails.Count > 0 Then '- as of now looks like only way to check if list is already there

                    ' A match needs the same subcategory ID, a numerically equal Size (CDec makes
                    ' "2" and "2.0" equal) and the same IsGeneric flag. Each existing row's Size
                    ' must convert with CDec.
                    _ExistingFoodBasketDetail = (From _Item In FoodBasket.FoodBasketDetails
                                                Where _Item.FoodSubCategoryItem.ID = _FoodBasketDetail.FoodSubCategoryItem.ID AndAlso
                                                      CDec(_Item.Size) = CDec(_FoodBasketDetail.Size) AndAlso
                                                      _Item.IsGeneric = _FoodBasketDetail.IsGeneric).FirstOrDefault

                    If _ExistingFoodBasketDetail IsNot Nothing Then
                        _FoodBasketDetailExists = True
                    End If

                End If

                'if exists then just add quantity of existing member and if not then just add new one
                If _FoodBasketDetailExists Then
                    ' Merges into the existing row instead of adding a duplicate. For example, an
                    ' existing Quantity of "3" plus a new "2" gives "5". The new row's category
                    ' and redemption count are then discarded.
                    _ExistingFoodBasketDetail.Quantity = CStr(CInt(_ExistingFoodBasketDetail.Quantity) + CInt(_FoodBasketDetail.Quantity))
                Else
                    FoodBasket.FoodBasketDetails.Add(_FoodBasketDetail)
                End If
            End If

            ' Clearing also leaves update mode, because SelectedFoodBasketDetailItem is set to
            ' Nothing.
            OnClearFoodBasketItem("NavigateTo")
            CategoryFocus = True

            ' The PageIsDirty setter ORs in FoodBasket.PageIsDirty, so True here always sticks.
            PageIsDirty = True
            RaisePropertyChanged()
        Else
            IsValidationErrorSummaryVisible = True
            ' Because of the OR in the setter, this stays True while FoodBasket.PageIsDirty is
            ' True.
            PageIsDirty = False
        End If

    End Sub

    Private Sub OnRemoveFoodBasketItem(NavigateTo As Object)
        ' The current selection is passed along and comes back as PassedParameter. With no row
        ' selected, the callback does nothing.
        ShowMessageBox(VendorFoodBasketManagement.PromptMessages.FoodBasketItemDeleteConfirm, "Remove Food Basket Item", MessageBoxButton.OkCancel, MessageBoxImage.Information, SelectedFoodBasketDetailItem, AddressOf OnMessageBoxOkcancel, False, False)
    End Sub

    Public Sub OnMessageBoxOkcancel(ByVal Param As MessageBoxButtonPressedEventArgs)

        ' Removes a row only when one was selected when the prompt opened and OK was pressed. The
        ' removal itself targets the current SelectedFoodBasketDetailItem.
        If Param.PassedParameter IsNot Nothing Then
            If Param.Result = MessageBoxResult.Ok Then
                'remove the selected dgrow from FoodBasketDetails collection
                FoodBasket.FoodBasketDetails.Remove(SelectedFoodBasketDetailItem)
                'clearing the selectedfoodbasketdetailitem will cause the dg item to be deselected, and the delete to be pushed to the db on save.
                OnClearFoodBasketItem("NavigateTo")
                CategoryFocus = True
                PageIsDirty = True
                RaisePropertyChanged()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Save the new or updated FoodBasket details 
    ''' </summary>
    ''' <param name="NavigateTo"></param>
    ''' <remarks></remarks>
    Private Sub OnSave(ByVal NavigateTo As Object)

        ClearAllValidationErrors()

        ' Validates only the basket header fields and the row count; the editor's fields are not
        ' checked here.
        If Not HasBeenValidated("Name") Then Validate("Name")
        If Not HasBeenValidated("StartDate") Then Validate("StartDate")
        If Not HasBeenValidated("EndDate") Then Validate("EndDate")
        If Not HasBeenValidated("FoodBasketDetails") Then Validate("FoodBasketDetails")

        If IsValid Then
            'clear the rubbish
            ClearAllValidationErrors()
            IsValidationErrorSummaryVisible = False
            PageIsDirty = False

            ' Builds a fresh model object from the view model's fields instead of saving
            ' FoodBasketModel directly.
            Dim _FoodBasket As New Tormevo.Model.FoodBasket
            _FoodBasket.ID = FoodBasket.ID
            _FoodBasket.Name = FoodBasket.Name
            _FoodBasket.StartDate = FoodBasket.StartDate
            _FoodBasket.EndDate = FoodBasket.EndDate
            _FoodBasket.IsActive = FoodBasket.IsActive

            Dim _FooodBasketDetails As New List(Of Tormevo.Model.FoodBasketDetail)
            ' With no rows, nothing is saved: an error is recorded and the popup stays open.
            If FoodBasket.FoodBasketDetails.Count = 0 Then
                Validate("FoodBasketDetails")
            Else
                For Each _FoodBasketDetailItem In FoodBasket.FoodBasketDetails
                    Dim _FoodBasketDetail As New Tormevo.Model.FoodBasketDetail
                    _FoodBasketDetail.ID = _FoodBasketDetailItem.ID
                    _FoodBasketDetail.FoodBasketID = FoodBasket.ID
                    ' FoodSubcategoryID is left at its default when a row has no subcategory
                    ' object.
                    If (_FoodBasketDetailItem.FoodSubCategoryItem IsNot Nothing) Then _FoodBasketDetail.FoodSubcategoryID = _FoodBasketDetailItem.FoodSubCategoryItem.ID
                    ' Quantity text goes through Short before Decimal. For example, "5" becomes 5,
                    ' while text outside the Short range, such as "40000", or non-numeric text
                    ' throws.
                    _FoodBasketDetail.Quantity = CDec(CShort(_FoodBasketDetailItem.Quantity))
                    _FoodBasketDetail.Size = _FoodBasketDetailItem.Size
                    _FoodBasketDetail.IsGeneric = _FoodBasketDetailItem.IsGeneric
                    _FoodBasketDetail.RequiredRedemptionCount = _FoodBasketDetailItem.RequiredRedemptionCount
                    _FoodBasket.FoodBasketDetails.Add(_FoodBasketDetail)
                Next

                Try
                    ' An exception is rethrown, so the status message, closing the popup and
                    ' navigation are all skipped.
                    _FoodBasket = _FoodBasket.Save()
                Catch ex As Exception
                    Throw
                End Try

                PostStatusMessage("Food Basket, " & FoodBasket.FoodBasketModel.Name & ", was saved successfully.")

                ShowPopup = False
                ' Listeners are notified first, and then the vendor services navigation event is
                ' published with the "FoodBasket" page key.
                RaiseEvent SaveButtonPressed()

                'navigate to the Food Basket page after saving
                Dim GoToPageEvent As VendorServicesNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of VendorServicesNavigateEvent)()
                Dim basket As New FoodBasket
                GoToPageEvent.Publish("FoodBasket")
            End If

        Else
            IsValidationErrorSummaryVisible = True
            ' A failed save keeps the page dirty so that Cancel will still prompt.
            PageIsDirty = True
        End If

    End Sub

    ''' <summary>
    ''' Clears the property's earlier errors before applying its rule, then raises a change for the
    ''' property. Names without a case only get cleared and raised. The early Exit Sub paths for
    ''' Size, Quantity and RequiredRedemptionCount skip the raise.
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)

        ClearValidationErrors(propertyName)

        Select Case propertyName

            Case "StartDate"
                ' first start Date should not be null
                If Not FoodBasket.StartDate.HasValue Then
                    ' A past start date is an error only for a new basket (ID 0), so existing
                    ' baskets may keep a start date in the past.
                    AddValidationError(propertyName, ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
                ElseIf FoodBasket.StartDate < Today And FoodBasket.ID = 0 Then

                    AddValidationError(propertyName, ValidationErrorMessages.DateRanges.StartFutureComparison, MessageType.Erratum)


                End If
            Case "EndDate"
                ' Checked only when both dates exist; an end date equal to the start date is
                ' accepted.
                If FoodBasket.EndDate IsNot Nothing AndAlso FoodBasket.StartDate IsNot Nothing AndAlso FoodBasket.EndDate < FoodBasket.StartDate Then
                    AddValidationError(propertyName, ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                End If

            Case "Name"
                If FoodBasket.Name Is Nothing OrElse String.IsNullOrWhiteSpace(FoodBasket.Name) Then
                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.Name, MessageType.Erratum)
                ElseIf FoodBasket.Name IsNot Nothing Then
                    ' Loads every basket and compares names case-insensitively against baskets
                    ' that have no end date or end today or later. For example, editing basket 7
                    ' named "Winter" ignores basket 7 itself, and also ignores basket 9 named
                    ' "winter" if it ended yesterday.
                    Dim _FoodBasketList As List(Of Tormevo.Model.FoodBasket) = DataServicesFactory.GetVendorDataservice.GetAllFoodBaskets()

                    For Each _FoodBasket As Tormevo.Model.FoodBasket In _FoodBasketList
                        If (_FoodBasket.EndDate Is Nothing OrElse _FoodBasket.EndDate >= Today.Date) Then
                            If FoodBasket.Name.ToLower.Equals(_FoodBasket.Name.ToLower) Then
                                If (FoodBasket.ID <> _FoodBasket.ID) Or FoodBasket.ID = 0 Then
                                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.NameExists, MessageType.Erratum)
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                End If


            Case "SelectedFoodCategoryItem"
                If (SelectedFoodCategoryItem Is Nothing) Then
                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.Category, MessageType.Erratum)
                End If

            Case "SelectedFoodSubCategoryItem"
                If (SelectedFoodSubCategoryItem Is Nothing) Then
                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.Subcategory, MessageType.Erratum)
                End If

            Case "Size"
                ' The text check rejects only empty text or exactly "0"; values such as "0.0" pass
                ' this rule.
                If String.IsNullOrEmpty(Size) Or String.Equals(Size, "0") Then
                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.Size, MessageType.Erratum)
                    Exit Sub
                End If


            Case "Quantity"
                If String.IsNullOrEmpty(Quantity) Or String.Equals(Quantity, "0") Then
                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.Quantity, MessageType.Erratum)
                    Exit Sub
                End If

            Case "FoodBasketDetails"
                If FoodBasket.FoodBasketDetails.Count = 0 Then
                    AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.FoodBasketDetails, MessageType.Erratum)
                End If

            Case "RequiredRedemptionCount"
                ' Required only when EBT is enabled. Non-numeric text passes here and becomes "0"
                ' when added as a new row.
                If IsEBTEnabled Then
                    If String.IsNullOrEmpty(RequiredRedemptionCount) Then
                        AddValidationError(propertyName, VendorFoodBasketManagement.ValidationErrorMessages.RequiredRedemptionCount, MessageType.Erratum)
                        Exit Sub
                    End If
                End If
        End Select

        RaisePropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Quantity is not passed to Validate directly: an empty or "0" value is reset to "", and the
    ''' setter then validates it. Size and RequiredRedemptionCount are validated if they have not
    ''' been yet, then their blanks are reset in the same way, which validates them again.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()

        If Not HasBeenValidated("SelectedFoodCategoryItem") Then
            Validate("SelectedFoodCategoryItem")
        End If
        If Not HasBeenValidated("SelectedFoodSubCategoryItem") Then
            Validate("SelectedFoodSubCategoryItem")
        End If
        If Not HasBeenValidated("Quantity") Then
            If String.IsNullOrEmpty(Quantity) Or String.Equals(Quantity, "0") Then
                Quantity = ""
            End If
        End If
        If Not HasBeenValidated("Size") Then
            Validate("Size")
        End If
        If String.IsNullOrEmpty(Size) Or String.Equals(Size, "0") Then
            Size = ""
        End If
        If Not HasBeenValidated("RequiredRedemptionCount") Then Validate("RequiredRedemptionCount")
        If String.IsNullOrEmpty(RequiredRedemptionCount) Then
            RequiredRedemptionCount = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns the base class's errors unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Return MyBase.ValidationErrors
        End Get
    End Property

    ''' <summary>
    ''' Enables the add, remove and clear commands whenever SecurityManager reports the page as not
    ''' read-only for this ID.
    ''' </summary>
    Private Function FoodBasketDetailCommand_CanExecute(ByVal sender As Object) As Boolean
        Return SecurityManager.IsReadOnly(20028, False) = False
    End Function

    Public Overrides Property PageIsDirty As Boolean
        Get
            Return MyBase.PageIsDirty
        End Get
        Set(value As Boolean)
            ' Setting False cannot clear the flag while the basket view model is still dirty. For
            ' example, with FoodBasket.PageIsDirty True, assigning False stores True.
            MyBase.PageIsDirty = value Or Me.FoodBasket.PageIsDirty
        End Set
    End Property

#End Region

End Class
