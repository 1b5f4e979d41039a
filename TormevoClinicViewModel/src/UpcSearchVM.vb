' Drives a paged UPC search screen: lookup lists are loaded when the page appears, the user's
' picks are kept in the m_ fields, and a search turns those fields into a filter for the paging
' controller. OnPageLoaded fills the category, subcategory, manufacturer and pricing tier lists,
' maps any incoming selection onto them, and searches at once if criteria are present. Search
' validates, resets to page 1 and hands OnThreadedSearch to StartAsynchronousTasks; that rebuilds
' the filter with GetFilter on the UI dispatcher and calls UpdatePage. The controller uses GetPage
' and GetRecordCount, and OnPageUpdated wraps each returned model and restores a pending
' selection.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.StringTable.Upc
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class UpcSearchVM : Inherits ViewModelBase
  ''' <summary>
  ''' Replaced with a new collection on every page update, not cleared in place, so bindings see the
  ''' whole list change.
  ''' </summary>
  Private m_UpcSearchResults As New ThreadSafeObservableCollection(Of UpcVM)
  Private m_SelectedUpc As UpcVM
  ''' <summary>
  ''' Holds the selection that was active before a reload, so it can be found again in the new page
  ''' after the asynchronous search returns; it is cleared once used.
  ''' </summary>
  Private m_PendingSelectedUpc As UpcVM
  ''' <summary>
  ''' Full subcategory list from page load; FoodSubcategories is either this list or a
  ''' category-filtered copy of it.
  ''' </summary>
  Private m_AllFoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
  Private m_FoodCategories As IList(Of FoodCategoryVM)
  Private m_FoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
  Private m_Manufacturers As IList(Of ManufacturerVM)
  Private m_SelectedFoodCategory As FoodCategoryVM
  Private m_SelectedFoodSubcategory As FoodSubcategoryForUpcVM
  Private m_UpcCode As String
  Private m_UpcDescription As String
  Private m_SelectedManufacturer As ManufacturerVM
  ''' <summary>
  ''' Field initializers run before the constructor body, so this controller already exists when
  ''' InitializeProperties attaches the PageUpdated handler.
  ''' </summary>
  Private m_PagingController As New PagingFilteredDataGridController(Of UpcSearchFilter)(AddressOf GetPage, AddressOf GetRecordCount)
  Private m_TotalRecordCount As Integer
  Private m_PricingTiers As List(Of FoodSubcategoryPricingTierVM)
  Private m_SelectedPricingTier As FoodSubcategoryPricingTierVM
  ''' <summary>
  ''' Loaded with GetAllPricingTiers(False); this is the list shown when no subcategory narrows it.
  ''' </summary>
  Private m_AllPricingTiers As List(Of FoodSubcategoryPricingTierVM)
  ''' <summary>
  ''' Loaded with GetAllPricingTiers(True); used for the per-subcategory tier list and to attach
  ''' tiers to result rows.
  ''' </summary>
  Private m_AllPricingTiersWithDefaults As List(Of FoodSubcategoryPricingTierVM)

#Region "Properties"
  Public Property UpcSearchResults As ThreadSafeObservableCollection(Of UpcVM)
    Get
      Return Me.m_UpcSearchResults
    End Get
    Set(ByVal value As ThreadSafeObservableCollection(Of UpcVM))
      Me.m_UpcSearchResults = value
      ' Replacing the results always drops the selection, because the old UpcVM instances are no
      ' longer in the list; OnPageUpdated reselects afterwards by ID.
      Me.RaisePropertyChanged("UpcSearchResults")
      ' remove any previously selected Upc
      Me.SelectedUpc = Nothing
    End Set
  End Property


  Public Property TotalRecordCount As Integer
    Get
      Return Me.m_TotalRecordCount
    End Get
    Set(ByVal value As Integer)
      Me.m_TotalRecordCount = value
      Me.RaisePropertyChanged("TotalRecordCount")
    End Set
  End Property


  Public Property PagingController As PagingFilteredDataGridController(Of UpcSearchFilter)
    Get
      Return Me.m_PagingController
    End Get
    Private Set(ByVal value As PagingFilteredDataGridController(Of UpcSearchFilter))
      Me.m_PagingController = value
    End Set
  End Property


  Public Property SelectedUpc As UpcVM
    Get
      Return Me.m_SelectedUpc
    End Get
    Set(ByVal value As UpcVM)
      Me.m_SelectedUpc = value
      ' IsUpcSelected is computed from this field, so it is raised together with SelectedUpc.
      Me.RaisePropertyChanged("SelectedUpc", "IsUpcSelected")
    End Set
  End Property


  Public Property FoodCategories As IList(Of FoodCategoryVM)
    Get
      Return Me.m_FoodCategories
    End Get
    Set(ByVal value As IList(Of FoodCategoryVM))
      Me.m_FoodCategories = value
      Me.RaisePropertyChanged("FoodCategories")
    End Set
  End Property


  Public Property FoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
    Get
      Return Me.m_FoodSubcategories
    End Get
    Set(ByVal value As IList(Of FoodSubcategoryForUpcVM))
      Me.m_FoodSubcategories = value
      Me.RaisePropertyChanged("FoodSubcategories")
    End Set
  End Property


  Public Property Manufacturers As IList(Of ManufacturerVM)
    Get
      Return Me.m_Manufacturers
    End Get
    Set(ByVal value As IList(Of ManufacturerVM))
      Me.m_Manufacturers = value
      Me.RaisePropertyChanged("Manufacturers")
    End Set
  End Property


  Public Property SelectedFoodCategory As FoodCategoryVM
    Get
      Return Me.m_SelectedFoodCategory
    End Get
    Set(ByVal value As FoodCategoryVM)
      ' Captured before the subcategory list changes; stays 0 when nothing was selected, which
      ' skips the reselect below.
      Dim selectedFoodSubcategoryId As Integer
      If Me.m_SelectedFoodSubcategory IsNot Nothing Then
        selectedFoodSubcategoryId = Me.m_SelectedFoodSubcategory.ID
      End If

      ' Clearing the category restores the full subcategory list but leaves PricingTiers as it
      ' was.
      If value Is Nothing Then
        Me.FoodSubcategories = Me.m_AllFoodSubcategories
      ElseIf (Me.m_SelectedFoodCategory Is Nothing) OrElse (value.ID <> Me.m_SelectedFoodCategory.ID) Then
          ' if it is a different category than before, then filter the subcategories
          Me.FoodSubcategories = Me.m_AllFoodSubcategories.Where(Function(fs) fs.FoodSubcategoryModel.FoodCategory.ID = value.ID).ToList()
          ' Keeps only the tiers whose FoodSubcategoryID belongs to one of the filtered
          ' subcategories; needs m_AllFoodSubcategories and m_AllPricingTiers loaded first.
          Me.PricingTiers = (From x In m_AllPricingTiers
                               Where Me.FoodSubcategories.Select(Function(y) y.ID).ToList.Contains(x.FoodSubcategoryID)).ToList()
      End If

      ' Example: subcategory 12 was selected and the category changes to one without it;
      ' FirstOrDefault returns Nothing and the selection is cleared. If 12 is kept, the
      ' subcategory setter replaces the tier list built above.
      If selectedFoodSubcategoryId > 0 Then
        ' select the same subcategory as before (if it is in the list now)
        Me.SelectedFoodSubcategory = Me.m_FoodSubcategories.Where(Function(s) s.ID = selectedFoodSubcategoryId).FirstOrDefault()
      End If

      ' Assigned only after filtering, so the ID comparison above sees the previous category.
      Me.m_SelectedFoodCategory = value
      Me.RaisePropertyChanged("SelectedFoodCategory")
    End Set
  End Property


  Public Property SelectedFoodSubcategory As FoodSubcategoryForUpcVM
    Get
      Return Me.m_SelectedFoodSubcategory
    End Get
    Set(ByVal value As FoodSubcategoryForUpcVM)
      Me.m_SelectedFoodSubcategory = value
      ' Clearing the subcategory keeps the current tier list; only a real subcategory narrows it
      ' to that subcategory's tiers.
      If m_SelectedFoodSubcategory IsNot Nothing Then
        Me.PricingTiers = (From x In Me.m_AllPricingTiersWithDefaults
                               Where x.FoodSubcategoryID = Me.m_SelectedFoodSubcategory.ID).ToList()
      End If
      Me.RaisePropertyChanged("SelectedFoodSubcategory")
    End Set
  End Property


  Public Property UpcCode As String
    Get
      Return Me.m_UpcCode
    End Get
    Set(ByVal value As String)
      ' Trimming means a whitespace-only entry becomes an empty string, which HasSearchCriteria
      ' treats as no criterion; null stays null.
      Me.m_UpcCode = If(value IsNot Nothing, value.Trim(), value)
      Me.RaisePropertyChanged("UpcCode")
    End Set
  End Property


  Public Property UpcDescription As String
    Get
      Return Me.m_UpcDescription
    End Get
    Set(ByVal value As String)
      Me.m_UpcDescription = If(value IsNot Nothing, value.Trim(), value)
      Me.RaisePropertyChanged("UpcDescription")
    End Set
  End Property


  Public Property SelectedManufacturer As ManufacturerVM
    Get
      Return Me.m_SelectedManufacturer
    End Get
    Set(ByVal value As ManufacturerVM)
      Me.m_SelectedManufacturer = value
      Me.RaisePropertyChanged("SelectedManufacturer")
    End Set
  End Property


  Public Property PricingTiers As List(Of FoodSubcategoryPricingTierVM)
    Get
      Return Me.m_PricingTiers
    End Get
    Set(value As List(Of FoodSubcategoryPricingTierVM))
      Me.m_PricingTiers = value
      Me.RaisePropertyChanged("PricingTiers")
    End Set
  End Property

  Public Property SelectectedPricingTier As FoodSubcategoryPricingTierVM
    Get
      Return Me.m_SelectedPricingTier
    End Get
    Set(value As FoodSubcategoryPricingTierVM)
      Me.m_SelectedPricingTier = value

      ' Clearing the tier restores the full list and undoes any category or subcategory narrowing.
      If m_SelectedPricingTier Is Nothing Then
        Me.PricingTiers = m_AllPricingTiers
      End If
      Me.RaisePropertyChanged("SelectectedPricingTier")

    End Set

  End Property

#End Region


#Region "Methods: Computed Properties"
  Public ReadOnly Property IsUpcSelected() As Boolean
    Get
      Return (Not (Me.m_SelectedUpc Is Nothing))
    End Get
  End Property


  Private ReadOnly Property HasSearchCriteria() As Boolean
    Get
      ' True when any of category, subcategory, description, code or manufacturer is set, or a
      ' pricing tier is chosen; a tier alone is enough to search.
      Return (Not ((Me.m_SelectedFoodCategory Is Nothing) AndAlso _
                        (Me.m_SelectedFoodSubcategory Is Nothing) AndAlso _
                        (String.IsNullOrEmpty(Me.m_UpcDescription)) AndAlso _
                        (String.IsNullOrEmpty(Me.m_UpcCode)) AndAlso _
                        (Me.m_SelectedManufacturer Is Nothing)) OrElse (Me.m_SelectedPricingTier IsNot Nothing))
    End Get
  End Property
#End Region

#Region "Methods: Public"
  Public ReadOnly Property IsReadOnly() As Boolean
    Get
      ' Read-only status comes from the security manager rather than from PageIsReadOnly.
      Return Security.SecurityManager.IsReadOnly(40010, False)
    End Get
  End Property

  ''' <summary>
  ''' Always False and ignores assignments, so the SearchCommand condition never disables the
  ''' command.
  ''' </summary>
  Public Overrides Property PageIsReadOnly As Boolean
    Get
      Return False
    End Get
    Set(value As Boolean)

    End Set
  End Property
#End Region

#Region "Methods: Constructor"
  Public Sub New()
    MyBase.New()
    Me.HelpLink = Help.Maintain_UPC
    ' Runs after the base constructor so the paging controller is wired before any page loads.
    InitializeProperties()
  End Sub
#End Region

#Region "Methods: Commands"
  Public ReadOnly Property PageLoadedCommand As ICommand
    Get
      ' Each read builds a new RelayCommand; the commands here keep no state of their own.
      Return New RelayCommand(AddressOf OnPageLoaded)
    End Get
  End Property

  Public ReadOnly Property SearchCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Search, Function(a) Not PageIsReadOnly)
    End Get
  End Property


  Public ReadOnly Property AddNewCommand As ICommand
    Get
      Return New RelayCommand(AddressOf AddNew, AddressOf NewCommand_CanExecute)
    End Get
  End Property


  ''' <summary>
  ''' Only users granted the maintenance of Upcs permission can add a new Upc
  ''' </summary>
  Private Function NewCommand_CanExecute(sender As Object) As Boolean
    Return Security.SecurityManager.HasAccess(40018, True)
  End Function


  Public ReadOnly Property EditCommand As ICommand
    Get
      Return New RelayCommand(AddressOf Edit, AddressOf EditCommand_CanExecute)
    End Get
  End Property


  Public ReadOnly Property OnCancelCommand() As ICommand
    Get
      Return New RelayCommand(AddressOf OnCancel)
    End Get
  End Property

  Public ReadOnly Property ClearCommand As ICommand
    Get
      Return New RelayCommand(AddressOf OnClear)
    End Get
  End Property

#End Region

#Region "Methods: PageLoad"
  ''' <summary>
  ''' Writes the paging window and sort order onto the filter it receives, then runs the query with
  ''' that same object.
  ''' </summary>
  Private Function GetPage(ByVal startRecord As Integer, ByVal recordCount As Integer, ByVal sortFields As List(Of SortDescription), ByVal filter As UpcSearchFilter) As IEnumerable
    filter.StartRow = startRecord
    filter.TakeRecordCount = recordCount
    filter.SortFields = sortFields
    Return UPC.FindUpcs(filter)
  End Function


  Private Function GetRecordCount(ByVal filter As UpcSearchFilter) As Integer
    ' Also stored in TotalRecordCount so the bound count updates whenever the controller asks for
    ' it.
    Me.TotalRecordCount = UPC.FindUpcCount(filter)
    Return Me.TotalRecordCount
  End Function

  Private Sub OnPageUpdated(ByVal page As IEnumerable)
    ' Going through the property setter clears SelectedUpc before the new rows are added.
    Me.UpcSearchResults = New ThreadSafeObservableCollection(Of UpcVM)
    If page IsNot Nothing Then
      For Each UpcSearchModel In page
        ' DirectCast requires each item to be a Model.UPC; anything else throws
        ' InvalidCastException.
        Dim upcItem = New UpcVM(DirectCast(UpcSearchModel, Model.UPC))
        ' Populate FoodSubcategoryPricingTier. Tormevo.Model.UPC.FoodSubcategoryPricingTierID may not be null
        If upcItem.UpcModel.FoodSubcategoryPricingTierID IsNot Nothing Then
          ' Looks up the tier by ID in the with-defaults list loaded on page load; with no match
          ' the model's tier is set to Nothing.
          upcItem.UpcModel.FoodSubcategoryPricingTier = (From x In m_AllPricingTiersWithDefaults Where x.ID.Value = upcItem.UpcModel.FoodSubcategoryPricingTierID.Value Select x.PricingTierModel).FirstOrDefault()
        End If
        Me.UpcSearchResults.Add(upcItem)

      Next
    End If

    ' Consumed once: matched by ID because the rows are new instances; if the UPC is not on this
    ' page the selection ends up Nothing.
    If Me.m_PendingSelectedUpc IsNot Nothing Then
      Dim pendingUpc = Me.m_PendingSelectedUpc
      Me.m_PendingSelectedUpc = Nothing
      Me.SelectedUpc = Me.UpcSearchResults.Where(Function(u) u.ID = pendingUpc.ID).FirstOrDefault()
    End If

    If Me.UpcSearchResults.Count = 0 Then
      ' Prompt the user if no records were found
      Me.PostStatusMessage(StringTable.Food.FoodInstrument.PromptMessages.NoResultsMessage, Events.StatusMessageTypeEnum.Informational)
    End If
  End Sub

  Private Function GetFilter() As UpcSearchFilter
    ' The function name serves as the return variable; each ID is null when its selection is
    ' empty.
    GetFilter = New UpcSearchFilter()
    GetFilter.Description = Me.m_UpcDescription
    GetFilter.UPCCode = Me.m_UpcCode
    GetFilter.FoodCategoryID = If(Me.m_SelectedFoodCategory Is Nothing, CType(Nothing, Integer?), Me.m_SelectedFoodCategory.ID)
    GetFilter.FoodSubCategoryID = If(Me.m_SelectedFoodSubcategory Is Nothing, CType(Nothing, Integer?), Me.m_SelectedFoodSubcategory.ID)
    GetFilter.ManufacturerID = If(Me.m_SelectedManufacturer Is Nothing, CType(Nothing, Integer?), Me.m_SelectedManufacturer.ID)
    GetFilter.PricingTierID = If(Me.m_SelectedPricingTier Is Nothing, CType(Nothing, Integer?), Me.m_SelectedPricingTier.ID)
  End Function

  ''' <summary>
  ''' Clears criteria only, not results. Category goes first so the full subcategory list is back;
  ''' the tier goes last so PricingTiers ends on the full list.
  ''' </summary>
  Private Sub OnClear(NavigateTo As Object)
    Me.SelectedFoodCategory = Nothing
    Me.SelectedFoodSubcategory = Nothing
    Me.SelectedManufacturer = Nothing
    Me.UpcDescription = Nothing
    Me.UpcCode = Nothing
    Me.SelectectedPricingTier = Nothing
  End Sub

  Private Sub InitializeProperties()
    ' Attached once per instance, from the constructor.
    AddHandler PagingController.PageUpdated,
              AddressOf OnPageUpdated

    PagingController.PageSize = 30
    ' All selections are empty at construction, so this first filter carries no criteria; Search
    ' replaces it.
    PagingController.Filter = GetFilter()
  End Sub

  Private Sub OnPageLoaded(ByVal param As Object)
    ' Clears errors left from an earlier visit before criteria are checked again.
    Me.ClearAllValidationErrors()

    ' are there any criteria being passed in?
    If Me.m_SelectedFoodCategory IsNot Nothing Then
      ' Replaces an incoming selection with the instance from the current list whose model ID
      ' matches, so the selected item is one of the list's own objects.
      Me.SelectedFoodCategory = Me.FoodCategories.Where(Function(x) x.FoodCategoryModel.ID = Me.m_SelectedFoodCategory.FoodCategoryModel.ID).FirstOrDefault()
    End If

    If Me.m_SelectedFoodSubcategory IsNot Nothing Then
      Me.SelectedFoodSubcategory = Me.FoodSubcategories.Where(Function(x) x.FoodSubcategoryModel.ID = Me.m_SelectedFoodSubcategory.FoodSubcategoryModel.ID).FirstOrDefault()
    End If

    ' Populate Food Categories
    Dim allFoodCategories As List(Of FoodCategory) = FoodCategory.GetAllFoodCategories()
    Me.FoodCategories = allFoodCategories.Select(Function(fc) New FoodCategoryVM(fc)).ToList()

    ' Populate Food Subcategories
    Dim allFoodSubcategories = FoodSubcategory.GetFoodSubcategories(Nothing)
    ' Kept separately so the category setter can refilter from the full set each time.
    Me.m_AllFoodSubcategories = allFoodSubcategories.Select(Function(fs) New FoodSubcategoryForUpcVM(fs)).ToList()
    Me.FoodSubcategories = Me.m_AllFoodSubcategories

    ' Populate Manufacturers
    Dim lstManufacturers = (From m As Manufacturer In UPC.GetAllFoodManufacturers()
                            Select New ManufacturerVM(m)).ToList()
    Me.Manufacturers = lstManufacturers

    ' Populate pricing tier list
    Me.m_AllPricingTiersWithDefaults = (From x In FoodSubcategoryPricingTier.GetAllPricingTiers(True) Select New FoodSubcategoryPricingTierVM(x)).ToList()
    Me.m_AllPricingTiers = (From x In FoodSubcategoryPricingTier.GetAllPricingTiers(False) Select New FoodSubcategoryPricingTierVM(x)).ToList()
    ' Starts with the list loaded with False; subcategory selection can swap in the other list.
    Me.PricingTiers = m_AllPricingTiers


    ' Does this page have any search criteria being passed in?
    If Me.HasSearchCriteria Then
      ' Locate The selected Upc in the list
      ' The selection is restored when the search results page arrives.
      Me.m_PendingSelectedUpc = Me.m_SelectedUpc

      ' Uses the same path as the Search button, including validation and the reset to page 1.
      Me.Search(Nothing)
    Else
      ' Clear the search results and the selected Upc
      If Me.m_UpcSearchResults IsNot Nothing Then
        ' The setter already clears the selection, so both are empty afterwards.
        Me.UpcSearchResults = Nothing
        Me.SelectedUpc = Nothing
      End If
    End If
  End Sub

  Private Sub Search(ByVal param As Object)
    If Me.HasSearchCriteria Then
      Me.ClearAllValidationErrors()
      Me.IsValidationErrorSummaryVisible = False

      ' New criteria always start from the first page.
      Me.PagingController.PageNumber = 1
      Me.IsPageLoading = True
      ' OnThreadedSearch is passed with the original parameter for StartAsynchronousTasks to run.
      StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, param))
    Else
      ' Search critera needs to be entered
      AddValidationError("Criteria", ValidationErrorMessages.SearchCriteriaMissing, MessageType.Erratum)
      ' Shows the summary with the missing-criteria error; no search is started.
      Me.IsValidationErrorSummaryVisible = True
    End If
  End Sub

  Private Sub OnThreadedSearch(ByVal NavigateTo As Object)
    ' Filter and page update run on the UI thread; Invoke waits for them, so IsPageLoading is
    ' reset only after UpdatePage returns.
    Shell.UIDispatcher.Invoke(Sub()
      Me.PagingController.Filter = GetFilter()
      Me.PagingController.UpdatePage()
    End Sub)

    Me.IsPageLoading = False
  End Sub


  Private Sub AddNew(ByVal param As Object)
    Dim navigationManagerEvent As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
    ' A new empty UPC with False opens the add/edit view in add mode; Edit passes True with an
    ' existing row.
    Dim addEditVM As New UpcAddEditVM(New UpcVM(New UPC()), False)
    navigationManagerEvent.Publish(New Events.NavMgrNavigationPayload With {.View = "UpcAddEdit", .ViewModel = addEditVM})
  End Sub


  ''' <summary>
  ''' Only users having access to maintenance of Upcs can edit
  ''' </summary>
  Private Function EditCommand_CanExecute(sender As Object) As Boolean
    ' Same permission check as adding, so both commands are enabled or disabled together.
    Return Security.SecurityManager.HasAccess(40018, True)
  End Function

  Private Sub Edit(ByVal param As Object)
    ' Does nothing when no row is selected.
    If Me.m_SelectedUpc IsNot Nothing Then
      Dim navigationManagerEvent As Events.NavigationManagerNavigateEvent = EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)()
      Dim addEditVM As New UpcAddEditVM(Me.SelectedUpc, True)
      navigationManagerEvent.Publish(New Events.NavMgrNavigationPayload With {.View = "UpcAddEdit", .ViewModel = addEditVM})
    End If
  End Sub

#End Region

#Region "Methods: Add New"
  Private Sub OnCancel(ByVal o As Object)
    ' Back navigation carries no payload; the search criteria stay in this view model.
    EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
  End Sub

#End Region


End Class
