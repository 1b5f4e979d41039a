' Backs a maintenance screen where the user picks a WIC category and, depending on it, an age
' category, formula amount and mother-of-multiples flag, then loads one food row per food category
' for the matching food classification, edits its maximum and medical-documentation quantities and
' saves them. Setting SelectedWICCategory presets the dependent selections and visibility flags.
' GetDefaultFoodPackage checks the selections and starts OnThreadedSearch, which resolves
' m_FoodClassification and hands it to PopulateFoodItemsbyFoodClassification to rebuild
' DefaultFoodPrescriptionList. OnSave runs CheckPreSaveValidation, which combines each row's own
' checks with the cross-row rule in Validate, before writing each row through
' Model.Food.UpdateFoodListByFoodCategory. A FoodListSetPageDirtyEvent subscription, held from
' construction until Unload, marks the page dirty, and a successful save clears that flag.
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework

Public Class EditCategoryMaximums
    Inherits ViewModelBase

#Region "Private Fields"
    Private m_SelectedFoodCategory As Model.FoodCategory
    Private m_FoodCategory As New ObjectModel.ObservableCollection(Of Model.FoodCategory)
    ''' <summary>
    ''' Lookup lists below are filled lazily on first read of their properties and then reused for
    ''' the life of this instance.
    ''' </summary>
    Private m_WICCategories As IList(Of Lookup.WicCategory)
    Private m_FoodAgeCategories As IList(Of Model.Lookup.FoodAgeCategory)
    Private m_FormulaGivenAmount As IList(Of Model.Lookup.FormulaGivenAmount)

    Private m_IsValidWICCategory As Boolean = False
    Private m_SelectedWICCategory As Lookup.WicCategory
    Private m_IsMotherOfMultiples As Boolean
    Private m_IsMotherOfMultiplesVisible As Boolean
    Private m_IsAgeCategoryVisible As Boolean
    Private m_SelectedFoodAgeCategory As Model.Lookup.FoodAgeCategory
    Private m_SelectedFormulaGivenAmount As Model.Lookup.FormulaGivenAmount
    ''' <summary>
    ''' Written by OnThreadedSearch and read by PopulateFoodItemsbyFoodClassification, so the search
    ''' must run before the list is rebuilt.
    ''' </summary>
    Private m_FoodClassification As Model.FoodClassification
    Private m_Quantity As Decimal
    Private m_IsResultGrid As Boolean
    ''' <summary>
    ''' Rows shown for editing; OnSave and Validate read them, and
    ''' PopulateFoodItemsbyFoodClassification replaces the whole collection.
    ''' </summary>
    Private m_DefaultFoodPrescriptionList As New ThreadSafeObservableCollection(Of FoodListVM)
#End Region

#Region "Constructors"
    Sub New()
        ' Page-dirty events are delivered on the UI thread; this subscription stays active until
        ' Unload removes the same handler.
        EventAggregatorservice.EventService.GetEvent(Of FoodListSetPageDirtyEvent).Subscribe(AddressOf SetPageDirtyFlag, ThreadOption.UIThread)
        Me.ListenforErrorChanges = True
        Me.ClearAllValidationErrors()
        Me.HelpLink = Help.Edit_Category_Maximums
    End Sub

    Public Overrides Sub Unload()
        ' Removes the handler added in the constructor so page-dirty events stop reaching this
        ' instance after it is unloaded.
        EventAggregatorservice.EventService.GetEvent(Of FoodListSetPageDirtyEvent).Unsubscribe(AddressOf SetPageDirtyFlag)
        MyBase.Unload()
    End Sub

#End Region

#Region "Properties"

    Public Property FoodCategory() As ObjectModel.ObservableCollection(Of Model.FoodCategory)
        Get
            Return m_FoodCategory
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of Model.FoodCategory))
            m_FoodCategory = value
            RaisePropertyChanged("FoodCategory")
        End Set
    End Property

    Public ReadOnly Property WICCategories() As IList(Of WicCategory)
        Get
            If m_WICCategories Is Nothing Then
                m_WICCategories = ConfigurationVM.WicCategories
            End If
            Return m_WICCategories
        End Get
    End Property

    Public ReadOnly Property FoodAgeCategories() As IList(Of Model.Lookup.FoodAgeCategory)
        Get
            If m_FoodAgeCategories Is Nothing Then
                ' Entries with an empty Description are dropped and the rest are sorted by
                ' LowValue, so the auto-chosen age category set by SelectedWICCategory, which has
                ' an empty Description, is not among these choices.
                m_FoodAgeCategories = (From _Age In Model.Lookup.FoodAgeCategory.GetFoodAgeCategories()
                                       Where _Age.Description <> String.Empty
                                       Order By _Age.LowValue Select _Age).ToList()
            End If
            Return m_FoodAgeCategories
        End Get
    End Property

    Public ReadOnly Property FormulaGivenAmount() As IList(Of Model.Lookup.FormulaGivenAmount)
        Get
            If m_FormulaGivenAmount Is Nothing Then
                m_FormulaGivenAmount = Model.Lookup.FormulaGivenAmount.GetAllFormulaGivenAmount
            End If
            Return m_FormulaGivenAmount
        End Get
    End Property

    Public Property IsValidWICCategory() As Boolean
        Get
            Return m_IsValidWICCategory
        End Get
        Set(value As Boolean)
            m_IsValidWICCategory = value
            RaisePropertyChanged("IsValidWICCategory")
        End Set
    End Property

    Public Property SelectedWICCategory() As Lookup.WicCategory
        Get
            Return m_SelectedWICCategory
        End Get
        Set(value As Lookup.WicCategory)
            m_SelectedWICCategory = value
            ' True only for IDs 1, 2 and 4; ID 3 and any other ID give False.
            IsValidWICCategory = m_SelectedWICCategory.ID = 2 Or m_SelectedWICCategory.ID = 4 Or m_SelectedWICCategory.ID = 1

            If m_SelectedWICCategory.ID = 3 Then
                ' For ID 3 the formula amount is preset to the entry with ID 5 (Nothing if
                ' absent); every other category clears it, so IDs 2 and 4 need the user to pick
                ' one before OnThreadedSearch can proceed.
                SelectedFormulaGivenAmount = (From _Item In FormulaGivenAmount
                                              Where _Item.ID = 5).SingleOrDefault()
            Else
                SelectedFormulaGivenAmount = Nothing
            End If

            If m_SelectedWICCategory.ID = 1 Or m_SelectedWICCategory.ID = 2 Or m_SelectedWICCategory.ID = 3 Then
                ' For IDs 1 and 2 the mother-of-multiples choice is shown, for 3 it is hidden; in
                ' every case it is reset to False.
                IsMotherOfMultiplesVisible = Not (m_SelectedWICCategory.ID = 3)
                IsMotherOfMultiples = False
                IsAgeCategoryVisible = False
                ' Picks the configured age category with an empty Description and the largest
                ' HighValue, so GetDefaultFoodPackage's age-category check passes without user
                ' input for these IDs.
                SelectedFoodAgeCategory = (From _Ages In Tormevo.Model.Configuration.Current.FoodAgeCategories
                                           Where _Ages.Description = String.Empty
                                           Order By _Ages.HighValue
                                           Select _Ages).LastOrDefault
            Else
                IsMotherOfMultiplesVisible = False
                IsMotherOfMultiples = False
                IsAgeCategoryVisible = True
                ' Other IDs show the age-category choice and clear it, so the user must select an
                ' age before loading.
                SelectedFoodAgeCategory = Nothing
            End If
        End Set
    End Property

    Public Property IsMotherOfMultiples() As Boolean
        Get
            Return m_IsMotherOfMultiples
        End Get
        Set(value As Boolean)
            m_IsMotherOfMultiples = value
            RaisePropertyChanged("IsMotherOfMultiples")
        End Set
    End Property

    Public Property IsAgeCategoryVisible() As Boolean
        Get
            Return m_IsAgeCategoryVisible
        End Get
        Set(value As Boolean)
            m_IsAgeCategoryVisible = value
            RaisePropertyChanged("IsAgeCategoryVisible")
        End Set
    End Property

    Public Property IsMotherOfMultiplesVisible() As Boolean
        Get
            Return m_IsMotherOfMultiplesVisible
        End Get
        Set(value As Boolean)
            m_IsMotherOfMultiplesVisible = value
            RaisePropertyChanged("IsMotherOfMultiplesVisible")
        End Set
    End Property
    Public Property SelectedFoodAgeCategory() As Model.Lookup.FoodAgeCategory
        Get
            Return m_SelectedFoodAgeCategory
        End Get
        Set(value As Model.Lookup.FoodAgeCategory)
            m_SelectedFoodAgeCategory = value
            RaisePropertyChanged("SelectedFoodAgeCategory")
        End Set
    End Property

    Public Property SelectedFormulaGivenAmount() As Model.Lookup.FormulaGivenAmount
        Get
            Return m_SelectedFormulaGivenAmount
        End Get
        Set(value As Model.Lookup.FormulaGivenAmount)
            m_SelectedFormulaGivenAmount = value
            RaisePropertyChanged("SelectedFormulaGivenAmount")
        End Set
    End Property


    Public Property DefaultFoodPrescriptionList() As ThreadSafeObservableCollection(Of FoodListVM)
        Get
            Return m_DefaultFoodPrescriptionList
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of FoodListVM))
            m_DefaultFoodPrescriptionList = value
            ' Assigning a new list reruns the cross-row check in Validate.
            Validate("DefaultFoodPrescriptionList")
            RaisePropertyChanged("DefaultFoodPrescriptionList")
        End Set
    End Property

    Public Overrides ReadOnly Property ValidationErrors As System.Collections.Generic.IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Combines this view model's own errors with those of every row, so one summary shows
            ' both.
            Dim _Errors As IEnumerable(Of Tuple(Of String, MessageType)) = MyBase.ValidationErrors
            For Each Item In DefaultFoodPrescriptionList
                _Errors = _Errors.Concat(Item.ValidationErrors)

            Next
            Return _Errors
        End Get
    End Property
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            ' Asked of SecurityManager on every read; the result is not cached.
            Return SecurityManager.IsReadOnly(40042, False)
        End Get
    End Property

    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            ' Always False and assignments are ignored, so this page never reports itself
            ' read-only through this property.
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property LoadDefaultFoodPackage() As ICommand
        Get
            ' Each command getter returns a new RelayCommand on every read.
            Return New RelayCommand(AddressOf GetDefaultFoodPackage)
        End Get
    End Property
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Self Defining Private Methods"

    Private Sub SetPageDirtyFlag(ByVal param As Object)
        PageIsDirty = True
    End Sub
#End Region

#Region "Private Command Methods"


    Private Sub OnSave(ByVal Value As Object)
        ' Errors are cleared first so IsValid reflects only the checks run by
        ' CheckPreSaveValidation on this save.
        Me.ClearAllValidationErrors()
        Me.CheckPreSaveValidation()
        If Me.IsValid Then
            IsValidationErrorSummaryVisible = False
            Dim FoodListToUpdate As New List(Of FoodListVM)

            For Each p As FoodListVM In DefaultFoodPrescriptionList
                Dim Quantity As Decimal
                ' A missing medical-documentation quantity is sent as 0; for example a row with
                ' MaximumQuantity 4 and no MedDocQuantity is saved as (4, 0).
                If p.MedDocQuantity.HasValue Then
                    Quantity = p.MedDocQuantity.GetValueOrDefault()
                    Model.Food.UpdateFoodListByFoodCategory(p.FoodClassificationID, p.FoodCategory.ID, p.MaximumQuantity, Quantity)

                    ' Copies the saved values back onto the row's Food model so it matches what
                    ' was written; MedicalDocumentationQuantity keeps Nothing even though 0 was
                    ' sent.
                    p.Food.MaximumQuantity = p.MaximumQuantity
                    p.Food.MedicalDocumentationQuantity = p.MedDocQuantity

                Else
                    Model.Food.UpdateFoodListByFoodCategory(p.FoodClassificationID, p.FoodCategory.ID, p.MaximumQuantity, 0)
                    p.Food.MaximumQuantity = p.MaximumQuantity
                    p.Food.MedicalDocumentationQuantity = p.MedDocQuantity

                End If
            Next

            PostStatusMessage(StringTable.Food.FoodPrescription.InformationMessages.QuantitiesUpdated)
            ' The page is marked clean only after every row has been written without an exception.
            PageIsDirty = False
        Else
            IsValidationErrorSummaryVisible = True

        End If

    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' Each row runs its own checks first, then the cross-row rule runs over the whole list.
        For Each FoodPrescription In DefaultFoodPrescriptionList
            FoodPrescription.CheckPreSaveValidation()
        Next
        Me.Validate("DefaultFoodPrescriptionList")
        ' Tells bindings to reread the combined ValidationErrors, which includes the row errors
        ' just produced.
        Me.RaisePropertyChanged("ValidationErrors")
    End Sub
    Private Sub Validate(ByVal propertyName As String)

        Select Case propertyName
            Case "DefaultFoodPrescriptionList"
                ' Rows whose category code is "51" or "52" are compared with each other.
                Dim FormulaElements As List(Of FoodListVM) = (From _ele In DefaultFoodPrescriptionList
                                                              Where _ele.FoodCategory.CategoryCode = "51" Or
                                                                  _ele.FoodCategory.CategoryCode = "52"
                                                              Select _ele).ToList()
                Dim NonFormulaElements = (From _ele In DefaultFoodPrescriptionList
                                         Where _ele.FoodCategory.IsFormula
                                         Select _ele).ToList()
                Dim popCount As Integer = 0
                Dim NonPopCount As Integer = 0
                Dim indexCounter As Integer = 0
                If Not FormulaElements Is Nothing Then

                    If FormulaElements.Count > 0 Then
                        ' Only neighbouring pairs are compared. For quantities 2 and 3 both are
                        ' above 0 and differ, so NonPopCount becomes 1 and the error is added; for
                        ' 2 and 0, or when either quantity is Nothing, the condition is not True
                        ' and no error is added.
                        While indexCounter < FormulaElements.Count - 1
                            If FormulaElements(indexCounter).MedDocQuantity <> FormulaElements(indexCounter + 1).MedDocQuantity AndAlso
                                FormulaElements(indexCounter).MedDocQuantity > 0 AndAlso
                                    FormulaElements(indexCounter + 1).MedDocQuantity > 0 Then
                                NonPopCount += 1
                            End If
                            indexCounter += 1
                        End While

                        If NonPopCount <> 0 Then
                            ' NonPopCount can exceed 0 only when there are at least two rows, so
                            ' FormulaElements(1) exists here; one error names the first two rows'
                            ' categories however many pairs differ.
                            Me.AddValidationError(propertyName, FormulaElements(0).FoodCategory.Description & ", " & FormulaElements(1).FoodCategory.Description &
                                                  "  must have same Medical Documentation Quantity when those Quantities are greater than 0.", MessageType.Erratum)
                        End If
                    End If
                End If
        End Select
    End Sub

    Private Sub OnCancel(ByVal Value As Object)
        ' Cancel navigates back without saving or clearing the dirty flag.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub

    Private Sub GetDefaultFoodPackage(_Object As Object)
        Me.ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        ' Both selections are required; IDs 1, 2 and 3 get an age category preset by
        ' SelectedWICCategory, while other IDs need the user to choose one.
        If SelectedWICCategory Is Nothing Or SelectedFoodAgeCategory Is Nothing Then
            PostStatusMessage(StringTable.Food.FoodPrescription.ValidationErrorMessages.NoWicOrAgeCategorySelected)
            Exit Sub
        Else
            ' Set before the search starts; OnThreadedSearch or
            ' PopulateFoodItemsbyFoodClassification clears it on each of their exit paths.
            IsPageLoading = True

            StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, _Object)})

        End If

    End Sub


    Private Sub OnThreadedSearch(NavigateTo As Object)

        ' IDs 1 and 3 use the fixed values 7 and 1 in place of the selected age and formula
        ' amount, and ID 5 uses the selected age with 1; none of these three needs a formula
        ' amount.
        If SelectedWICCategory.ID = 1 Then
            Me.m_FoodClassification = Model.FoodClassificationCalculation.GetFoodClassification(SelectedWICCategory.ID, 7, 1, IsMotherOfMultiples)
            PopulateFoodItemsbyFoodClassification()
        ElseIf SelectedWICCategory.ID = 5 Then
            Me.m_FoodClassification = Model.FoodClassificationCalculation.GetFoodClassification(SelectedWICCategory.ID, SelectedFoodAgeCategory.ID, 1, False)
            PopulateFoodItemsbyFoodClassification()
        ElseIf SelectedWICCategory.ID = 3 Then
            Me.m_FoodClassification = Model.FoodClassificationCalculation.GetFoodClassification(SelectedWICCategory.ID, 7, 1, False)
            PopulateFoodItemsbyFoodClassification()
        ElseIf Not SelectedFormulaGivenAmount Is Nothing Then
            If SelectedWICCategory.ID = 2 Then
                Me.m_FoodClassification = Model.FoodClassificationCalculation.GetFoodClassification(SelectedWICCategory.ID, 7, SelectedFormulaGivenAmount.ID, IsMotherOfMultiples)
            Else : m_FoodClassification = Model.FoodClassificationCalculation.GetFoodClassification(SelectedWICCategory.ID, SelectedFoodAgeCategory.ID, SelectedFormulaGivenAmount.ID, False)
            End If
            ' Only this branch marshals the rebuild through Shell.UIDispatcher; the branches above
            ' call it directly on whichever thread runs this method.
            Shell.UIDispatcher.Invoke(Sub()
                                          PopulateFoodItemsbyFoodClassification()
                                      End Sub)

        Else
            ' No formula amount chosen: the loading flag is cleared here because the rebuild is
            ' skipped.
            IsPageLoading = False
            PostStatusMessage(StringTable.Food.FoodPrescription.ValidationErrorMessages.NoFormulaGivenAmountSelected)
            Exit Sub
        End If

    End Sub

    Private Sub PopulateFoodItemsbyFoodClassification()
        ' The old rows are cleared first, so a search with no results leaves an empty list instead
        ' of the previous package.
        DefaultFoodPrescriptionList.Clear()

        If Not m_FoodClassification Is Nothing Then
            Dim FoodPlan As List(Of Model.Food) = Model.Food.GetFoodsByFoodClassificationIDMaintenanceONLY(m_FoodClassification.ID)
            If Not FoodPlan Is Nothing AndAlso FoodPlan.Count > 0 Then
                Dim MainFoodList As New List(Of Model.Food)
                Dim FoodCategoryIDs As New List(Of Integer)
                ' Keeps only the first food seen for each food category ID; for example foods A
                ' and B in category 10 and C in category 12 yield rows for A and C.
                For Each food As Model.Food In FoodPlan
                    If Not FoodCategoryIDs.Contains(food.GetFoodSubcategory.FoodCategoryID) Then
                        'Food Category Value NOT Already in List... Allowed
                        MainFoodList.Add(food)
                        FoodCategoryIDs.Add(food.GetFoodSubcategory.FoodCategoryID)
                    Else
                        'Duplicate Food Category Value ... ignore
                    End If
                Next

                Dim _FoodPrescription As New ThreadSafeObservableCollection(Of FoodListVM)
                For Each Item As Model.Food In MainFoodList
                    Dim vm As New FoodListVM(Item)
                    vm.FoodClassificationID = Item.FoodClassificationID
                    _FoodPrescription.Add(vm)
                Next

                ' The new list is assigned through the property so Validate runs on it and
                ' bindings are notified.
                DefaultFoodPrescriptionList = _FoodPrescription
            Else
                PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage)
            End If
            ' The loading flag is cleared whether or not foods were found.
            IsPageLoading = False
        Else
            IsPageLoading = False
            PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage)
        End If

    End Sub
#End Region
End Class
