' Backs a popup for editing the food details of one manual food instrument, grouping subcategory
' entries under their food category. The constructor loads all food categories and the
' instrument's stored details, keeping those details as a baseline and building one
' ManualTemplateFoodDetail group per category from them. The user picks a category, subcategory
' and quantity, and AddFoodEntry validates them and inserts a new entry into the matching group,
' creating that group if needed. Saving flattens every group's FoodInstrumentDetail and passes it
' with the baseline to FoodInstrument.ReplaceFoodInstrumentDetails. PageIsDirty decides whether
' save does any work and whether cancel asks first.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.Transactions
Imports System.Collections.ObjectModel

Public Class DefineFoodforManualTemplate
  Inherits ViewModelBase

#Region "Events"
  ''' <summary>
  ''' Raised only after a save finds no concurrent operation, carrying the instrument that was
  ''' edited.
  ''' </summary>
  Public Event SavedDefineFoodDetails(foodInstrument As FoodInstrument)

  ''' <summary>
  ''' Holds the row passed to RemoveFoodEntry until the delete confirmation callback runs, because
  ''' the callback receives only the button result.
  ''' </summary>
  Private m_SelectedFoodItem As Object
  Private m_FoodCategories As IList(Of FoodCategory)
  Private m_FoodSubCategories As IList(Of FoodSubcategory)
  Private m_IsFoodSubCategoriesEnabled As Boolean
  Private m_SelectedFoodCategory As FoodCategory
  Private m_SelectedFoodSubCategory As FoodSubcategory
  Private m_SelectedFoodInstrument As FoodInstrument
  ''' <summary>
  ''' Groups of entries shown in the view, one per food category; new groups and entries are
  ''' inserted at index 0, so the newest appear first.
  ''' </summary>
  Private m_ManualTemplateFoodDetailsList As ObservableCollection(Of ManualTemplateFoodDetail)
  Private m_DecimalQuantity As Decimal
  Private m_ShowPopup As Boolean
  ''' <summary>
  ''' Details as loaded from storage by PopulateManualTemplateFoodDetailsList; save passes them as
  ''' the prior state to be replaced. It stays Nothing if the constructor gets no instrument.
  ''' </summary>
  Private m_FoodInstrumentDetails As List(Of FoodInstrumentDetail)
#End Region

#Region "Properties"
  ''' <summary>
  ''' The three command names are raised too, so bindings fetch fresh commands whose CanExecute
  ''' reflects the new read-only state.
  ''' </summary>
  Public Overrides Property PageIsReadOnly As Boolean
    Get
      Return MyBase.PageIsReadOnly
    End Get

    Set
      MyBase.PageIsReadOnly = Value
      RaisePropertyChanged("PageIsReadOnly")
      RaisePropertyChanged("RemoveFoodCommand")
      RaisePropertyChanged("AddFoodCommand")
      RaisePropertyChanged("OnSaveCommand")
    End Set
  End Property

  Public ReadOnly Property IsEnabled As Boolean
    Get
      Return Not Me.PageIsReadOnly
    End Get
  End Property
  ''' <summary>
  ''' Set to False by the save, cancel and discard paths once editing is finished or abandoned.
  ''' </summary>
  Public Property ShowPopup As Boolean
    Get
      Return m_ShowPopup
    End Get
    Set(value As Boolean)
      m_ShowPopup = value
      RaisePropertyChanged("ShowPopup")
    End Set
  End Property

  Public Property FoodCategories As IList(Of FoodCategory)
    Get
      Return m_FoodCategories
    End Get
    Set(value As IList(Of FoodCategory))
      m_FoodCategories = value
      RaisePropertyChanged("FoodCategories")
    End Set
  End Property

  Public Property FoodSubCategories As IList(Of FoodSubcategory)
    Get
      Return m_FoodSubCategories
    End Get
    Set(value As IList(Of FoodSubcategory))
      m_FoodSubCategories = value
      RaisePropertyChanged("FoodSubCategories")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the SelectedFoodCategory
  ''' </summary>
  ''' <value>As FoodCategory</value>
  ''' <returns>As FoodCategory</returns>
  ''' <remarks>Also repopulates the list of FoodSubCategory</remarks>
  Public Property SelectedFoodCategory As FoodCategory
    Get
      Return m_SelectedFoodCategory
    End Get
    Set(value As FoodCategory)
      ' The field is set before the subcategory lookup because that lookup reads the property
      ' getter.
      m_SelectedFoodCategory = value
      If Not value Is Nothing Then
        ' Subcategories are reloaded for the new category, and the old subcategory selection is
        ' dropped because it may not belong to that category.
        Dim foodSubCats As IList(Of FoodSubcategory) = FoodSubcategory.GetAllFoodSubcategoriesAllowed(SelectedFoodCategory.ID)
        FoodSubCategories = foodSubCats
        SelectedFoodSubCategory = Nothing

        ClearValidationErrors("SelectedFoodCategory")
      Else
        SelectedFoodSubCategory = Nothing
        FoodSubCategories = Nothing
      End If

      RaisePropertyChanged("SelectedFoodCategory")
    End Set
  End Property

  Public Property SelectedFoodSubCategory As FoodSubcategory
    Get
      Return m_SelectedFoodSubCategory
    End Get
    Set(value As FoodSubcategory)
      m_SelectedFoodSubCategory = value
      ' QuantityInCans depends on the subcategory, so it is announced together with it.
      RaisePropertyChanged("SelectedFoodSubCategory", "QuantityInCans")

      If Not value Is Nothing Then
        ClearValidationErrors("SelectedFoodSubCategory")
      End If

    End Set
  End Property

  Public ReadOnly Property IsFormula As Boolean
    Get
      Return Me.SelectedFoodSubCategory IsNot Nothing AndAlso Me.SelectedFoodSubCategory.IsFormula()
    End Get
  End Property

  ''' <summary>
  ''' Builds the "( N Can(s) )" label only for formula subcategories with a nonzero quantity and
  ''' gives an empty string otherwise. The instrument's issued date is used when it has one, and the
  ''' current date and time otherwise.
  ''' </summary>
  Public ReadOnly Property QuantityInCans As String
    Get
      Dim mvCurrentDate As Date = TormevoDate.Today
      Dim issueDateTime As Date = TormevoDateTime.Now
      If Not m_SelectedFoodInstrument Is Nothing AndAlso Not m_SelectedFoodInstrument.IssuedDate Is Nothing Then
        issueDateTime = CType(m_SelectedFoodInstrument.IssuedDate, Date)
      End If

      Return If(Not Me.SelectedFoodSubCategory Is Nothing AndAlso Me.SelectedFoodSubCategory.IsFormula() AndAlso Me.DecimalQuantity <> 0, String.Format("( {0} Can(s) )", Me.SelectedFoodSubCategory.GetQuantityStringbyCategoryCode(Me.DecimalQuantity, mvCurrentDate, issueDateTime)), String.Empty)
    End Get
  End Property

  ''' <summary>
  ''' Gives the quantity in ounces for formula subcategories, treating DecimalQuantity as a can
  ''' count. For every other case it returns DecimalQuantity unchanged.
  ''' </summary>
  Public ReadOnly Property CanQuantityInOunces As Decimal
    Get
      ' Convert.ToInt32 rounds to the nearest even integer, so 2.5 becomes 2 cans and 3.5 becomes
      ' 4.
      Dim selectedFoodCans As Int32 = Convert.ToInt32(Me.DecimalQuantity)

      Dim mvCurrentDate As Date = TormevoDate.Today
      Dim issueDateTime As Date = TormevoDateTime.Now
      If Not m_SelectedFoodInstrument Is Nothing AndAlso Not m_SelectedFoodInstrument.IssuedDate Is Nothing Then
        issueDateTime = CType(m_SelectedFoodInstrument.IssuedDate, Date)
      End If

      Return If(Not Me.SelectedFoodSubCategory Is Nothing AndAlso Me.SelectedFoodSubCategory.IsFormula() AndAlso Me.DecimalQuantity <> 0, Me.SelectedFoodSubCategory.ConvertToOunces(selectedFoodCans, mvCurrentDate, issueDateTime), Me.DecimalQuantity)
    End Get
  End Property

  Public Property SelectedFoodInstrument As FoodInstrument
    Get
      Return m_SelectedFoodInstrument
    End Get
    Set(value As FoodInstrument)
      ' No change notification is raised, so bound views do not see a replaced instrument.
      m_SelectedFoodInstrument = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the FoodDetailsList
  ''' </summary>
  ''' <value>As ObservableCollection(Of FoodDetail)</value>
  ''' <returns>As ObservableCollection(Of FoodDetail)</returns>
  ''' <remarks>Contains a list of FoodCategory entries</remarks>
  Public Property ManualTemplateFoodDetailsList() As ObservableCollection(Of ManualTemplateFoodDetail)
    Get
      ' Created on first read, so setting the list to Nothing and then adding to it yields a fresh
      ' empty collection. ConcurrencyConflictCallback relies on this.
      If m_ManualTemplateFoodDetailsList Is Nothing Then
        m_ManualTemplateFoodDetailsList = New ObservableCollection(Of ManualTemplateFoodDetail)()

      End If
      Return m_ManualTemplateFoodDetailsList
    End Get
    Set(value As ObservableCollection(Of ManualTemplateFoodDetail))
      m_ManualTemplateFoodDetailsList = value
      RaisePropertyChanged("ManualTemplateFoodDetailsList")
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the decimal Quantity
  ''' </summary>
  ''' <value>As Decimal</value>
  ''' <returns>As Decimal</returns>
  Public Property DecimalQuantity As Decimal
    Get
      Return m_DecimalQuantity
    End Get
    Set(value As Decimal)
      m_DecimalQuantity = value
      ' QuantityInCans is derived from this value, so both are announced.
      RaisePropertyChanged("DecimalQuantity", "QuantityInCans")

      ' Resetting to zero keeps any existing quantity error; only a nonzero value clears it.
      If value <> 0 Then
        ClearValidationErrors("DecimalQuantity")
      End If
    End Set
  End Property
#End Region

#Region "Commands"
  Public ReadOnly Property RemoveFoodCommand As ICommand
    Get
      ' A new RelayCommand is built on each read, so its CanExecute is re-evaluated whenever the
      ' view re-reads the property.
      Return New RelayCommand(AddressOf RemoveFoodEntry, AddressOf CanRemoveFoodEntry)
    End Get

  End Property

  Public ReadOnly Property OnSaveCommand As ICommand
    Get
      Return New RelayCommand(AddressOf SaveFoodDetails, AddressOf CanSaveFoodDetails)
    End Get
  End Property

  Public ReadOnly Property AddFoodCommand As ICommand
    Get
      Return New RelayCommand(AddressOf AddFoodEntry, AddressOf CanAddFoodEntry)
    End Get

  End Property

  Public ReadOnly Property BPCancelCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf CancelChanges)
    End Get
  End Property

  Private Function CanRemoveFoodEntry() As Boolean
    Return Not Me.PageIsReadOnly
  End Function

  Private Function CanSaveFoodDetails() As Boolean
    Return Not Me.PageIsReadOnly
  End Function

  Private Function CanAddFoodEntry() As Boolean
    Return Not Me.PageIsReadOnly
  End Function
#End Region

#Region "Methods"
#Region "Validation"
  ''' <summary>
  ''' Clears every error and then re-checks the three inputs and the entry limit; AddFoodEntry reads
  ''' IsValid right after this.
  ''' </summary>
  Public Overrides Sub CheckPreSaveValidation()
    ClearAllValidationErrors()
    Validate("DecimalQuantity")
    Validate("SelectedFoodCategory")
    Validate("SelectedFoodSubCategory")
    Validate("Count")
  End Sub
  Private Sub Validate(ByVal propertyName As String)

    Select Case propertyName

      Case "DecimalQuantity"
        ClearValidationErrors("DecimalQuantity")
        ' The checks are exclusive, so at most one quantity error is added. For example, a
        ' cash-value subcategory with 25 gets only the 20 limit error, and any other subcategory
        ' with 1500 gets the 1000 limit error.
        If (Me.DecimalQuantity <= 0 Or String.IsNullOrEmpty(Me.DecimalQuantity)) Then
          AddValidationError("DecimalQuantity", StringTable.Food.FoodInstrument.ValidationErrorMessages.QuantityGreaterthanZero, MessageType.Erratum)
        ElseIf Not Me.SelectedFoodSubCategory Is Nothing AndAlso Me.SelectedFoodSubCategory.IsFruitAndVegetablesCashValue() And Me.DecimalQuantity > 20 Then
          AddValidationError("DecimalQuantity", String.Format(StringTable.Food.FoodInstrument.ValidationErrorMessages.MaxQuantityAllowedForCVV, 20), MessageType.Erratum)
        ElseIf Me.DecimalQuantity > 1000 Then
          AddValidationError("DecimalQuantity", String.Format(StringTable.Food.FoodInstrument.ValidationErrorMessages.MaxQuantityAllowed, 1000), MessageType.Erratum)
        End If

      Case "SelectedFoodCategory"
        ClearValidationErrors("SelectedFoodCategory")
        If IsNothing(Me.SelectedFoodCategory) Then
          AddValidationError("SelectedFoodCategory", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectFoodCategory, MessageType.Erratum)
        End If

      Case "SelectedFoodSubCategory"
        ClearValidationErrors("SelectedFoodSubCategory")
        If IsNothing(Me.SelectedFoodSubCategory) Then
          AddValidationError("SelectedFoodSubCategory", StringTable.Food.FoodInstrument.ValidationErrorMessages.SelectFoodSubCategory, MessageType.Erratum)
        End If

      Case "Count"

        Dim errMsg As String = "The food category and subcategory cannot be added to the Food Details section because there are already 13 items added to the ""Manual Template"""

        ClearValidationErrors("Count")
        Dim totalfoodsubcategoriescount As Int32 = 0
        ' Counts subcategory entries across all groups, not the groups themselves. Groups holding
        ' 5 and 8 entries give 13, which blocks the next add.
        For Each foodItem As ManualTemplateFoodDetail In ManualTemplateFoodDetailsList
          totalfoodsubcategoriescount += foodItem.TemplateFoodSubCategoryDetailsList.Count
        Next
        If totalfoodsubcategoriescount >= 13 Then
          AddValidationError("Count", errMsg, MessageType.Erratum)
        End If
    End Select
  End Sub
#End Region

#Region "Save"
  ''' <summary>
  ''' Work happens only when something changed; a clean page just closes the popup.
  ''' </summary>
  Private Sub SaveFoodDetails(ByVal value As Object)
    If Me.PageIsDirty Then

      'Reconstructing fooInstrumentDetails
      Dim pendingFoodInstrumentDetails As List(Of FoodInstrumentDetail) = (From _FC In Me.ManualTemplateFoodDetailsList
                                                                          From _FS In _FC.TemplateFoodSubCategoryDetailsList
                                                                          Select _FS.FoodInstrumentDetail).ToList()

      ' Replaces the baseline loaded at population with the current entries in one call; the
      ' returned object reports whether a concurrent change got in the way.
      Dim foodIssuanceReturnObject As FoodIssuanceReturnObject = FoodInstrument.ReplaceFoodInstrumentDetails(SelectedFoodInstrument.ID, m_FoodInstrumentDetails, pendingFoodInstrumentDetails)

      If foodIssuanceReturnObject.ConcurrentOperationDetected Then
        ' The message text stores line breaks as the two characters backslash-n, so they are
        ' turned into real newlines before display.
        ShowMessageBox(StringTable.Food.FoodInstrument.InformationMessages.ConcurrentOperationDetectedWhileSavingPendingManualFI.Replace("\n", Environment.NewLine), "Concurrent Operation Detected", MessageBoxButton.OK, MessageBoxImage.Exclamation, AddressOf ConcurrencyConflictCallback, False)
      Else
        Me.ShowPopup = False
        RaiseEvent SavedDefineFoodDetails(Me.SelectedFoodInstrument)
      End If
    Else
      Me.ShowPopup = False
    End If
  End Sub
  ''' <summary>
  ''' Discards the local edits and reloads from storage. Dirty is reset last, because the rebuild
  ''' itself would otherwise leave the page looking unsaved.
  ''' </summary>
  Private Sub ConcurrencyConflictCallback(value As Object)
    Me.ManualTemplateFoodDetailsList = Nothing
    Me.ClearControls()
    Me.PopulateManualTemplateFoodDetailsList(Me.SelectedFoodInstrument)

    Me.PageIsDirty = False
  End Sub
#End Region

#Region "AddFoodEntry"

  ''' <summary>
  ''' Is fired when AddFoodCommand is executed..
  ''' </summary>
  Private Sub AddFoodEntry(ByVal value As Object)
    ' An add is validated against the current inputs and the total entry count before anything is
    ' built.
    Me.CheckPreSaveValidation()

    If Me.IsValid Then
      Me.IsValidationErrorSummaryVisible = False
      'Create a new FoodDetail object
      Dim _FoodDetail As New ManualTemplateFoodDetail

      'Add to the FoodCategory and collect returns to new FoodCategory
      Dim curDate As Date = TormevoDate.Today
      ' The issued date, when present, replaces today's date for the new entry's dates.
      If SelectedFoodInstrument.IssuedDate IsNot Nothing Then
        curDate = CDate(SelectedFoodInstrument.IssuedDate)
      End If
      ' Used only when no existing group matches the selected category.
      Dim fs As New ManualTemplateFoodSubCategoryDetail(curDate, curDate)
      ' If a group for the category already exists, the entry goes to the top of that group and
      ' the method returns early. Nothing stops the same subcategory from being added twice as
      ' separate entries.
      For Each _FC As ManualTemplateFoodDetail In Me.ManualTemplateFoodDetailsList
        If _FC.TemplateFoodCategory.ID = Me.SelectedFoodCategory.ID Then
          Dim _FisubCategoryDetail As New ManualTemplateFoodSubCategoryDetail(curDate, curDate)

          With _FisubCategoryDetail
            .TemplateFoodSubCategory = Me.SelectedFoodSubCategory
            If Me.SelectedFoodSubCategory.IsFruitAndVegetablesCashValue() Then
              ' Cash-value quantities are scaled by 100, so 12.50 becomes 1250, the same scaling
              ' AddSelectedfoodCategorytotheAddedFoodInstrumentDetailsList applies to the detail.
              .Quantity = Me.DecimalQuantity * 100
            Else
              .Quantity = Me.DecimalQuantity
            End If
            .UOM = Me.SelectedFoodSubCategory.UnitOfMeasure.Name
          End With

          _FisubCategoryDetail.FoodInstrumentDetail = AddSelectedfoodCategorytotheAddedFoodInstrumentDetailsList()

          ' This branch tests the category's IsFormula. When it is true, both the detail and the
          ' displayed quantity become the ounce value.
          If Me.SelectedFoodCategory.IsFormula Then
            _FisubCategoryDetail.FoodInstrumentDetail.Quantity = Me.CanQuantityInOunces
            _FisubCategoryDetail.Quantity = Me.CanQuantityInOunces
          End If


          _FC.TemplateFoodSubCategoryDetailsList.Insert(0, _FisubCategoryDetail)
          'clear controls
          Me.ClearControls()
          Me.PageIsDirty = True
          Return
        End If
      Next

      With fs
        .FoodInstrumentDetail = AddSelectedfoodCategorytotheAddedFoodInstrumentDetailsList()
        .TemplateFoodSubCategory = Me.SelectedFoodSubCategory
        If Me.SelectedFoodSubCategory.IsFruitAndVegetablesCashValue() Then
          .Quantity = Me.DecimalQuantity * 100
        ElseIf Me.SelectedFoodSubCategory.IsFormula() Then
          .FoodInstrumentDetail.Quantity = Me.CanQuantityInOunces
          .Quantity = Me.DecimalQuantity
        Else
          .Quantity = Me.DecimalQuantity
        End If

        .UOM = Me.SelectedFoodSubCategory.UnitOfMeasure.Name
      End With

      With _FoodDetail
        .TemplateFoodCategory = Me.SelectedFoodCategory
        .TemplateFoodSubCategoryDetailsList.Insert(0, fs)
      End With


      'Add _FoodDetial to the collection FoodDetailList
      Me.ManualTemplateFoodDetailsList.Insert(0, _FoodDetail)

      'clear controls
      Me.ClearControls()

      Me.PageIsDirty = True

    Else
      ' On failure nothing is added and the error summary is shown instead.
      Me.IsValidationErrorSummaryVisible = True
    End If

  End Sub

  ''' <summary>
  ''' The subcategory is cleared first; clearing the category also clears the subcategory list
  ''' through its setter.
  ''' </summary>
  Private Sub ClearControls()
    Me.SelectedFoodSubCategory = Nothing
    Me.SelectedFoodCategory = Nothing
    Me.DecimalQuantity = 0
  End Sub


  ''' <summary>
  ''' Builds the detail that is persisted on save, tied to the edited instrument and the selected
  ''' subcategory. Cash-value quantities are multiplied by 100, so 3 becomes 300.
  ''' </summary>
  Private Function AddSelectedfoodCategorytotheAddedFoodInstrumentDetailsList() As FoodInstrumentDetail
    Dim PendingNewFoodDetail As New FoodInstrumentDetail()
    Dim FoodAllowancePercentageForCVV As Short = 100S

    'add foodinstrumentdetail of fooddetail to list 
    With PendingNewFoodDetail
      .FoodInstrumentID = Me.SelectedFoodInstrument.ID
      .FoodSubcategoryID = Me.SelectedFoodSubCategory.ID
      If Me.SelectedFoodSubCategory.IsFruitAndVegetablesCashValue() Then
        .Quantity = Me.DecimalQuantity * FoodAllowancePercentageForCVV
      Else
        .Quantity = Me.DecimalQuantity
      End If

    End With

    Return PendingNewFoodDetail
  End Function
#End Region

#Region "Remove Food"
  Private Sub RemoveFoodEntry(ByVal value As Object)
    m_SelectedFoodItem = value
    ShowMessageBox(StringTable.Food.FoodInstrument.PromptMessages.DeleteFoodItem, "Delete Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnRemoveFoodEntry, False)
  End Sub
  Private Sub OnRemoveFoodEntry(Param As MessageBoxButtonPressedEventArgs)
    ' Only a Yes removes anything; any other button leaves the entries untouched.
    If Param.Result = MessageBoxResult.Yes Then
      If Not m_SelectedFoodItem Is Nothing Then
        Dim SelectedFoodSubCatgeoryDetail As ManualTemplateFoodSubCategoryDetail = CType(m_SelectedFoodItem, ManualTemplateFoodSubCategoryDetail)
        'Remove food from Food Categories list
        Dim foodItemRemove As ManualTemplateFoodDetail = Nothing

        For Each fd As ManualTemplateFoodDetail In Me.ManualTemplateFoodDetailsList
          If fd.TemplateFoodSubCategoryDetailsList.Contains(SelectedFoodSubCatgeoryDetail) Then
            fd.TemplateFoodSubCategoryDetailsList.Remove(SelectedFoodSubCatgeoryDetail)
            ' A group left with no entries is marked so that empty category headers do not stay in
            ' the list.
            If fd.TemplateFoodSubCategoryDetailsList.Count <= 0 Then
              foodItemRemove = fd
            End If
          End If
        Next

        ' We cannot remove/update the object in the foreach loop Hence we need to do the removal after the completion of the foreach loop.
        If Not foodItemRemove Is Nothing Then
          Me.ManualTemplateFoodDetailsList.Remove(foodItemRemove)
        End If

        ' Marked dirty so save sends the reduced set and cancel asks for confirmation.
        Me.PageIsDirty = True
      End If
    End If
  End Sub
#End Region

#Region "Cancel"

  Private Sub CancelChanges(ByVal value As Object)
    ' Only unsaved changes trigger a prompt; otherwise the popup closes at once.
    If Me.PageIsDirty Then
      'Ask the User for confirmation
      ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Cancel", MessageBoxButton.YesNoCancel, MessageBoxImage.Warning, AddressOf CancelConfirmation, False)
    Else
      Me.ShowPopup = False
    End If
  End Sub

  Private Sub CancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
    'If the result is Yes Then let the User save
    If Param.Result = MessageBoxResult.Yes Then
      ' Yes saves, which closes the popup unless a concurrent operation is reported. No discards
      ' the changes and closes, and Cancel leaves the popup open and still dirty.
      Me.SaveFoodDetails(Nothing)
    ElseIf Param.Result = MessageBoxResult.No Then
      Me.ClearAllValidationErrors()
      Me.ShowValidationErrorSummaryPopup = False

      Me.PageIsDirty = False
      Me.ShowPopup = False
    End If
  End Sub
#End Region

#Region "ConstructorHelpers and Initialization"

  ''' <summary>
  ''' Categories are loaded first so the picker is filled. The instrument's stored details are
  ''' grouped only when an instrument was supplied.
  ''' </summary>
  Private Sub Initialize()
    Me.FoodCategories = FoodCategory.GetAllFoodCategories()

    If Me.SelectedFoodInstrument IsNot Nothing Then
      Me.PopulateManualTemplateFoodDetailsList(Me.SelectedFoodInstrument)
    End If
    Me.HelpLink = Help.Define_Food
  End Sub

  Private Sub PopulateManualTemplateFoodDetailsList(foodInstrument As FoodInstrument)

    Dim mvCurrentDate As Date = TormevoDate.Today
    If foodInstrument.IssuedDate IsNot Nothing Then
      mvCurrentDate = CDate(foodInstrument.IssuedDate)
    End If

    ' These stored details become the baseline that SaveFoodDetails later replaces.
    Dim foodInstrumentDetails As List(Of FoodInstrumentDetail) = FoodIssuance.GetFoodInstrumentDetails(foodInstrument.ID)
    m_FoodInstrumentDetails = foodInstrumentDetails

    Dim foodCategoriesAdded As New List(Of Integer)
    ' The first detail of each category builds that category's whole group. Later details of the
    ' same category produce an empty group, which the count check below skips.
    For Each foodInstrumentDetail As FoodInstrumentDetail In foodInstrumentDetails
      'lookup if the FoodDetail entry does not exist.
      Dim _FoodDetail As New ManualTemplateFoodDetail
      With _FoodDetail
        If Not foodCategoriesAdded.Contains(foodInstrumentDetail.FoodSubcategory.FoodCategoryID) Then
          foodCategoriesAdded.Add(foodInstrumentDetail.FoodSubcategory.FoodCategory.ID)
          .TemplateFoodCategory = foodInstrumentDetail.FoodSubcategory.FoodCategory
          Dim q As List(Of FoodInstrumentDetail)
          ' Gathers every detail in the same category, so one pass builds the full group.
          q = (From _FID In foodInstrumentDetails
              Where _FID.FoodSubcategory.FoodCategory.ID = foodInstrumentDetail.FoodSubcategory.FoodCategory.ID
              Select _FID).ToList()

          For Each fd As FoodInstrumentDetail In q
            ' Each entry's dates are the issued date when the instrument has one, and today
            ' otherwise.
            Dim _SubFoodCategoryDetail As New ManualTemplateFoodSubCategoryDetail(mvCurrentDate, mvCurrentDate)
            With _SubFoodCategoryDetail
              .FoodInstrumentDetail = fd
              .TemplateFoodSubCategory = fd.FoodSubcategory
              .Quantity = fd.Quantity
              .UOM = fd.FoodSubcategory.UnitOfMeasure.Name
            End With
            _FoodDetail.TemplateFoodSubCategoryDetailsList.Insert(0, _SubFoodCategoryDetail)
          Next

        End If
      End With
      If _FoodDetail.TemplateFoodSubCategoryDetailsList.Count > 0 Then
        ' Insertion at index 0 reverses the order. For details A1, B1 and A2 in categories A and
        ' B, the list shows group B and then group A, with A2 above A1.
        Me.ManualTemplateFoodDetailsList.Insert(0, _FoodDetail)
      End If
    Next

  End Sub

  Public Sub New(manualFoodInstrument As FoodInstrument)
    ' The instrument is assigned before Initialize because Initialize reads it to load the
    ' existing details.
    Me.SelectedFoodInstrument = manualFoodInstrument
    Initialize()
  End Sub
#End Region
#End Region
End Class

#Region "FoodDetail"

''' <summary>
''' Pairs one food category with the subcategory entries added under it, as one group in
''' DefineFoodforManualTemplate's list.
''' </summary>
Public Class ManualTemplateFoodDetail
  Inherits ViewModelBase

#Region "Events"

  Private m_FoodCategory As FoodCategory
  Private m_TemplateFoodSubCategoryDetailsList As ObservableCollection(Of ManualTemplateFoodSubCategoryDetail)

#End Region

#Region "Properties"

  Public Property TemplateFoodCategory As FoodCategory
    Get
      Return m_FoodCategory
    End Get
    Set(value As FoodCategory)
      m_FoodCategory = value
      RaisePropertyChanged("TemplateFoodCategory")
    End Set
  End Property

  Public Property TemplateFoodSubCategoryDetailsList As ObservableCollection(Of ManualTemplateFoodSubCategoryDetail)
    Get
      ' Created on first read, so callers can insert entries without first assigning a collection.
      If m_TemplateFoodSubCategoryDetailsList Is Nothing Then
        m_TemplateFoodSubCategoryDetailsList = New ObservableCollection(Of ManualTemplateFoodSubCategoryDetail)()
      End If
      Return m_TemplateFoodSubCategoryDetailsList
    End Get
    Set(value As ObservableCollection(Of ManualTemplateFoodSubCategoryDetail))
      m_TemplateFoodSubCategoryDetailsList = value
      RaisePropertyChanged("TemplateFoodSubCategoryDetailsList")
    End Set
  End Property
#End Region

End Class
#End Region
