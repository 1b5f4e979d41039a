' Lists and maintains the pricing tiers of one food subcategory. Categories and all subcategories
' are loaded once at construction, and picking a category narrows the subcategory list. A search
' fills SearchResults with that subcategory's tiers in display order, and the user can then
' reorder, add, edit, delete or save them. Add and edit open a popup whose save event sends a
' single tier back to OnSave, while the toolbar save persists every row. Each save or delete ends
' by running the search again, so the grid is rebuilt from stored data.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Framework
Imports Tormevo.Clinic.ViewModel.Messages
Imports Tormevo.Clinic.ViewModel.Resources.Strings
Imports Tormevo.Model


''' <summary>
''' Screen state for pricing tier maintenance; the selected category, subcategory and tier drive
''' which rows are loaded and which row the edit, delete and reorder actions act on.
''' </summary>
Public Class PricingTierManagerVM
    Inherits ViewModelBase

#Region "Member Variables"
#Region "Backing Fields"

#End Region ' Search Propertiers


    'Search results returned from the pricing tier search
    Private m_SearchResults As New ObservableCollection(Of FoodSubcategoryPricingTierVM)

    'All Foodgroup/Subcategories
    Private m_AllFoodSubcategories As List(Of FoodSubcategoryForUpcVM)

    ' Used to bind in screen: Category and Subcategory
    Private m_FoodCategories As List(Of FoodCategoryVM)
    ''' <summary>
    ''' Subset of m_AllFoodSubcategories for the selected category; Clear resets it to the full
    ''' list.
    ''' </summary>
    Private m_FoodSubcategories As List(Of FoodSubcategoryForUpcVM)

    'Selected FoodCategory
    Private m_SelectedFoodCategory As FoodCategoryVM

    'Selected FoodSubcategory
    Private m_SelectedFoodSubcategory As FoodSubcategoryForUpcVM


    'Selected PricingTier
    Private m_SelectedPricingTier As FoodSubcategoryPricingTierVM

    'Add New
    Private m_IsAddNewEnabled As Boolean

    'Add/Edit POP UP
    Private m_AddEditPricingTierPopup As AddEditPricingTierPopup

    'Sort
    Private m_DisplayIndex As Integer
    ''' <summary>
    ''' Zero-based grid row of the selected tier, while DisplayOrder is a one-based position, so the
    ''' reorder code converts between the two.
    ''' </summary>
    Private m_SelectedPricingTierIndex As Integer

#End Region ' Member Variables

#Region "Constructors"

    Sub New()

        'Set the HelpLink
        Me.HelpLink = Help.Define_Pricing_Tiers

        ' Category and subcategory lists must be loaded here, because the category setter and the
        ' popup both read m_AllFoodSubcategories.
        Initialize()
    End Sub

#End Region

#Region "Commands"

    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' A new command is built on each get, and it is disabled while the page is read-only.
            Return New RelayCommand(AddressOf OnSearch, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property EditCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property DeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDelete, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property AddNewCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddNew, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClear, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' Cancel stays available on a read-only page because it only navigates back.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property ChangeSortOrderCommand As ICommand
        Get
            ' Reordering is not tied to PageIsReadOnly, and its changes reach storage only through
            ' the list save.
            Return New RelayCommand(AddressOf OnChangeSortOrder)
        End Get
    End Property

#End Region

#Region "Interface Presentation Properties"

    Public Property SearchResults As ObservableCollection(Of FoodSubcategoryPricingTierVM)
        Get
            Return m_SearchResults
        End Get
        Set(value As ObservableCollection(Of FoodSubcategoryPricingTierVM))
            m_SearchResults = value
            ' IsSaveEnabled is derived from this collection, so it is notified together with it.
            RaisePropertyChanged("SearchResults", "IsSaveEnabled")
        End Set
    End Property

    Public Property SelectedPricingTier() As FoodSubcategoryPricingTierVM
        Get
            Return m_SelectedPricingTier
        End Get
        Set(value As FoodSubcategoryPricingTierVM)
            m_SelectedPricingTier = value
            RaisePropertyChanged("SelectedPricingTier")
        End Set
    End Property

    Public Property FoodCategories() As List(Of FoodCategoryVM)
        Get
            Return m_FoodCategories
        End Get
        Set(value As List(Of FoodCategoryVM))
            m_FoodCategories = value
            RaisePropertyChanged("FoodCategories")
        End Set
    End Property

    Public Property FoodSubcategories() As List(Of FoodSubcategoryForUpcVM)
        Get
            Return m_FoodSubcategories
        End Get
        Set(value As List(Of FoodSubcategoryForUpcVM))
            m_FoodSubcategories = value
            RaisePropertyChanged("FoodSubcategories")
        End Set
    End Property

    Public Property SelectedFoodCategory() As FoodCategoryVM
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategoryVM)
            m_SelectedFoodCategory = value

            If m_SelectedFoodCategory IsNot Nothing Then
                ' Keeps only subcategories whose model's FoodCategoryID equals the chosen
                ' category's ID; for example, choosing category 5 leaves just the subcategories
                ' filed under 5.
                FoodSubcategories = (From x In m_AllFoodSubcategories Where x.FoodSubcategoryModel.FoodCategoryID = value.ID).ToList

                ' The first filtered subcategory is selected automatically; if the filter finds
                ' none, the earlier subcategory selection is left in place.
                If m_FoodSubcategories IsNot Nothing AndAlso m_FoodSubcategories.Any Then
                    SelectedFoodSubcategory = Me.FoodSubcategories.First
                End If
            End If

            RaisePropertyChanged("SelectedFoodCategory")
        End Set
    End Property

    Public Property SelectedFoodSubcategory() As FoodSubcategoryForUpcVM
        Get
            Return m_SelectedFoodSubcategory
        End Get
        Set(value As FoodSubcategoryForUpcVM)
            m_SelectedFoodSubcategory = value
            RaisePropertyChanged("SelectedFoodSubcategory")
        End Set
    End Property


    Public Property AddEditPricingTierPopup As AddEditPricingTierPopup
        Get
            Return m_AddEditPricingTierPopup
        End Get
        Set(value As AddEditPricingTierPopup)
            m_AddEditPricingTierPopup = value
            RaisePropertyChanged("AddEditPricingTierPopup")
        End Set
    End Property

    Public ReadOnly Property IsSaveEnabled As Boolean
        Get
            ' Save is offered only when the current search returned at least one tier.
            Return SearchResults.Any
        End Get
    End Property

    Public Property DisplayIndex() As Integer
        Get
            Return m_DisplayIndex
        End Get

        Set(ByVal value As Integer)
            m_DisplayIndex = value
            RaisePropertyChanged("DisplayIndex")
        End Set
    End Property

    Public Property SelectedPricingTierIndex() As Integer
        Get
            Return m_SelectedPricingTierIndex
        End Get

        Set(ByVal value As Integer)
            m_SelectedPricingTierIndex = value
            RaisePropertyChanged("SelectedPricingTierIndex")
        End Set
    End Property

    ''' <summary>
    ''' Mirrors PageIsReadOnly for binding; no change notification is raised for it.
    ''' </summary>
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return Me.PageIsReadOnly
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Sub Initialize()

        ' Both lists are materialized once, so later filtering works in memory without reloading.
        m_FoodCategories = (From fc In FoodCategory.GetAllFoodCategories Select New FoodCategoryVM(fc)).ToList()

        m_AllFoodSubcategories = (From fs In FoodSubcategory.GetFoodSubcategories(0) Select New FoodSubcategoryForUpcVM(fs)).ToList()

    End Sub

#End Region  'Public Methods 


#Region "Private Methods"

    Private Sub OnSearch(ByVal param As Object)

        Dim objList As New List(Of FoodSubcategoryPricingTierVM)

        ' With no subcategory selected the list stays empty, and the grid and selection are
        ' cleared below.
        If Me.m_SelectedFoodSubcategory IsNot Nothing Then
            objList = (From x In FoodSubcategoryPricingTier.GetPricingTiersBySubcatID(Me.m_SelectedFoodSubcategory.ID) Select New FoodSubcategoryPricingTierVM(x)).ToList

            If objList.Any Then
                ' Sorting by DisplayOrder makes each row's position match its DisplayOrder, which
                ' the reorder logic relies on.
                objList = objList.OrderBy(Function(x) x.DisplayOrder).ToList
            End If
        End If

        SearchResults = New ObservableCollection(Of FoodSubcategoryPricingTierVM)(objList)

        ' A row is always pre-selected when one exists, so Edit, Delete and reorder have a target
        ' right after a search.
        If SearchResults.Any Then
            Me.SelectedPricingTier = SearchResults.First
        Else
            Me.SelectedPricingTier = Nothing
        End If

    End Sub

    Private Sub OnSave(ByVal param As Object)

        ' A Nothing parameter means save all loaded rows, for example their new display order;
        ' otherwise the parameter is the single tier from the popup.
        Dim Success As Boolean
        Dim ResultMessage As String
        ' Save the selected pricing tier record.

        If param Is Nothing Then
            'Save List
            Dim objList As New List(Of FoodSubcategoryPricingTier)

            For Each spt In SearchResults
                objList.Add(spt.PricingTierModel)
            Next

            ' All rows are handed over in one call, so the status message reports one result for
            ' the whole list.
            Success = FoodSubcategoryPricingTier.SavePricingTierList(objList)
        Else
            'Save One
            Success = FoodSubcategoryPricingTier.SavePricingTier(CType(param, FoodSubcategoryPricingTierVM).PricingTierModel)
        End If

        ResultMessage = If(Success, StringTable.Food.PricingTier.SaveSuccess, StringTable.Food.PricingTier.SaveFail)

        ' Reloads from storage so the grid reflects what was saved; after a single-tier save, this
        ' also drops unsaved edits to other rows, such as reordering.
        OnSearch(Nothing)

        'Show Status Message
        PostStatusMessage(ResultMessage)

    End Sub

    ''' <summary>
    '''  Saves the pricing tier; handler for that signaled by Add/Edit Pop Up
    ''' </summary>
    Private Sub OnSaveEditPricingTierPopup(PricingTierVM As FoodSubcategoryPricingTierVM)

        'Save and trigger search
        OnSave(PricingTierVM)

    End Sub

    Private Sub OnEdit(ByVal param As Object)

        ' Edits the selected view model itself, so changes made in the popup show on that row.
        Me.ShowAddEditPricingTierPopup(Me.SelectedPricingTier)

    End Sub

    Private Sub OnAddNew(ByVal param As Object)

        ' A fresh model gives the popup a blank tier, which the single-tier save path then stores.
        Me.ShowAddEditPricingTierPopup(New FoodSubcategoryPricingTierVM(New FoodSubcategoryPricingTier))

    End Sub

    Private Sub ShowAddEditPricingTierPopup(PricingTierVM As FoodSubcategoryPricingTierVM)

        ' The popup receives the full subcategory list, not the filtered one, so a tier can be
        ' assigned to any subcategory.
        Me.AddEditPricingTierPopup = New AddEditPricingTierPopup(PricingTierVM) With {.AppPermissionCode = 40023,
                                                                                      .ShowPopup = True,
                                                                                      .AllFoodSubcategories = m_AllFoodSubcategories}


        ' The handler is attached to each new popup instance, which routes its save back to OnSave
        ' as a single-tier save.
        AddHandler Me.AddEditPricingTierPopup.EditPricingTierPopupSave, AddressOf OnSaveEditPricingTierPopup


    End Sub

    Private Sub OnDelete(ByVal param As Object)
        ' The prompt text holds a literal backslash-n sequence, which is turned into real line
        ' breaks before display.
        ShowMessageBox(StringTable.Food.PricingTier.DeleteConfirmationPrompt.Replace("\n", Environment.NewLine), "ALERT", MessageBoxButton.OkCancel, MessageBoxImage.Exclamation, New MessageBoxVM.AButtonPressedEventHandler(AddressOf DeleteConfirmation), False)
    End Sub

    Private Sub DeleteConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)

        Dim ResultMessage As String
        Select Case e.Result
            Case MessageBoxResult.Ok

                ' The selection is checked only after confirmation, because it may have changed
                ' while the prompt was open.
                If Me.SelectedPricingTier Is Nothing Then Exit Sub
                ResultMessage = If(FoodSubcategoryPricingTier.DeletePricingTier(Me.SelectedPricingTier.PricingTierModel), StringTable.Food.PricingTier.DeleteSuccessful, StringTable.Food.PricingTier.DeleteFailed)

                ' Searching again removes the deleted row and selects the first remaining one.
                OnSearch(Nothing)

                PostStatusMessage(ResultMessage)

        End Select
    End Sub

    Private Sub OnClear(ByVal param As Object)
        'Clear performs a series or property sets

        Me.FoodSubcategories = Me.m_AllFoodSubcategories
        ' With Nothing the category setter skips filtering, so the full list assigned just above
        ' stays bound; search results are not cleared.
        Me.SelectedFoodCategory = Nothing
        Me.SelectedFoodSubcategory = Nothing

    End Sub

    Private Sub OnCancel(ByVal param As Object)

        'Go Back a page in history
        EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    ''' <summary>
    ''' Handles reorder requests from toolbar
    ''' </summary>
    ''' <param name="param">String Param indicating desired direction of move (Up/Down)</param>
    Private Sub OnChangeSortOrder(ByVal param As Object)
        ' A null selection means there is nothing to move.
        If Me.SelectedPricingTier Is Nothing Then
            ' the grid is probably up for re-sort.
            Exit Sub
        End If
        ' DisplayOrder is treated as a one-based position among the loaded rows.
        Dim CurrentIndex As Integer = Me.SelectedPricingTier.DisplayOrder
        Dim MoveWithThisOne As FoodSubcategoryPricingTierVM = Nothing
        ' Only "MoveUp" and "MoveDown" do anything; any other value leaves the order unchanged.
        Select Case param.ToString
            Case "MoveUp"
                ' Move the selected record up on display of pricing tiers; 
                ' Don't do anything if it's at the top
                If CurrentIndex <> 1 Then
                    ' Finds the row directly above; for example, if the selection is at 3, the row
                    ' at 2 is found, the two swap values, and the selection becomes 2.
                    MoveWithThisOne = (From tier In Me.m_SearchResults Where tier.DisplayOrder = (CurrentIndex - 1)).FirstOrDefault
                    If MoveWithThisOne IsNot Nothing Then
                        MoveWithThisOne.DisplayOrder = CurrentIndex
                        Me.SelectedPricingTier.DisplayOrder = CurrentIndex - 1
                        ' The backing field is replaced directly, bypassing the setter, so the
                        ' change notification is raised by hand on the next line.
                        Me.m_SearchResults = (From t In Me.m_SearchResults Order By t.DisplayOrder).ToObservableCollection
                        RaisePropertyChanged("SearchResults")
                        ' Converts the new one-based order to a zero-based row: moving from 3 to 2
                        ' selects row 1.
                        Me.SelectedPricingTierIndex = CurrentIndex - 2
                        RaisePropertyChanged("SelectedPricingTierIndex")
                    End If
                End If
            Case "MoveDown"
                ' move the selected record down on display of pricing tiers; 
                ' don't do anything if it's all the way down
                If CurrentIndex <> Me.m_SearchResults.Count Then
                    MoveWithThisOne = (From tier In Me.m_SearchResults Where tier.DisplayOrder = (CurrentIndex + 1)).FirstOrDefault
                    If MoveWithThisOne IsNot Nothing Then
                        MoveWithThisOne.DisplayOrder = CurrentIndex
                        Me.SelectedPricingTier.DisplayOrder = CurrentIndex + 1
                        Me.m_SearchResults = (From t In Me.m_SearchResults Order By t.DisplayOrder).ToObservableCollection
                        RaisePropertyChanged("SearchResults")
                        ' Moving from 2 to 3 selects zero-based row 2, which equals the old
                        ' CurrentIndex.
                        Me.m_SelectedPricingTierIndex = CurrentIndex
                        RaisePropertyChanged("SelectedPricingTierIndex")
                    End If
                End If
        End Select
    End Sub

#End Region


End Class
