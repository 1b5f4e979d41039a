' Backs a vendor search screen that can run either as a full page or embedded as a picker inside
' another view model, chosen by the constructor flag. Filter properties normalise their input as
' it is set, and GetSearchFilter copies their current state into a VendorSearchFilter. OnSearch
' validates and then hands off to a background task that rebuilds the filter on the UI thread and
' asks the paging controller for a page. The controller's GetPage and GetRecordCount delegates
' query the model, and its PageUpdated event lands in OnPageUpdated, which wraps the rows for the
' grid. In picker mode, choices go back to the host through the SelectedVendor event instead of
' navigation.
Imports System.ComponentModel
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Model

''' <summary>
''' View model for vendor searching; most behaviour forks on m_UsedAsControl, which is fixed at
''' construction.
''' </summary>
Public Class VendorSearchControl
   Inherits ViewModelBase
   Implements INotShowVendorHeader
#Region " PROPERTIES / COMMANDS - Begin "

#Region " Visibility Properties - Begin "

   Public Event CancelButtonPressed()
   ''' <summary>
   ''' Raised in picker mode with the double-clicked row, or with Nothing when the user cancels.
   ''' </summary>
   Public Event SelectedVendor(Vendor As VendorSearchResult)

   ''' <summary>
   ''' True when embedded as a picker; selects help link, cancel behaviour, double-click behaviour
   ''' and validation rules.
   ''' </summary>
   Private m_UsedAsControl As Boolean
   Private m_ShowPopup As Boolean
	''' <summary>
	''' Optional host view model; the phone setter mirrors its errors onto it, and full-page
	''' Validate defers to its IsValid.
	''' </summary>
	Private m_ParentViewModel As ViewModelBase
	''' <summary>
	''' The order of the steps below matters because the getters called near the end build their
	''' lists lazily from the state set here.
	''' </summary>
	Public Sub New(UsingAsControl As Boolean, Parent As ViewModelBase, Optional HideUnassignedLocalAgencies As Boolean? = Nothing)
		m_UsedAsControl = UsingAsControl
		If UsingAsControl Then
			Me.HelpLink = Help.Vendor_Selection
		Else
			Me.HelpLink = Help.Vendor_Search
		End If
		' The caller's hide flag is kept only when the system restricts vendor management to local
		' agencies; otherwise it becomes Nothing and the LocalAgencies getter receives no hide
		' preference.
		Me.HideUnassignedLocalAgencies = If(SystemConfiguration.Current.RestrictVendorManagementToLocalAgencies, HideUnassignedLocalAgencies, Nothing)
		Me.MessageBoxVM = New MessageBoxVM()
       m_ParentViewModel = Parent
       ' Written to the field, not the property, so no list is touched yet; when LocalAgencies is
       ' first built each item starts Selected with this value. It uses the same test as
       ' IsLocalAgencyRequired, so a picker user without local-agency access starts with every
       ' available agency selected.
       m_AllLocalAgencies = m_UsedAsControl AndAlso Not SecurityManager.HasAccess(SecurityItems.LocalAgency)
		' Reading Statuses builds the status list here; only the entry named "Authorized" starts
		' selected.
		For Each status As VendorStatusFilterItem In Me.Statuses
			If status.Name = "Authorized" Then status.Selected = True
		Next
		' Subscribed before the first page request so no PageUpdated is missed.
		AddHandler Me.PagingController.PageUpdated, AddressOf OnPageUpdated
		Me.PagingController.PageSize = 30
		' Builds an initial filter, which forces the lazy local agency, peer group, status and
		' geographic area lists to load.
		Me.PagingController.Filter = GetSearchFilter()
	End Sub

	''' <summary>
	''' Field initialisers run before the constructor body, so the controller already exists when
	''' the constructor subscribes to it. It is built with GetPage and GetRecordCount as its data
	''' sources.
	''' </summary>
	Private m_PagingController As PagingFilteredDataGridController(Of VendorSearchFilter) = New PagingFilteredDataGridController(Of VendorSearchFilter)(AddressOf GetPage, AddressOf GetRecordCount)
   Public Property PagingController As PagingFilteredDataGridController(Of VendorSearchFilter)
       Get
           Return m_PagingController
       End Get
       Private Set(value As PagingFilteredDataGridController(Of VendorSearchFilter))
           m_PagingController = value
       End Set
   End Property

   Public Property ShowPopup As Boolean
       Get
           Return m_ShowPopup
       End Get
       Set(ByVal value As Boolean)
           m_ShowPopup = value
       End Set
   End Property

   Private m_TotalRecordCount As Integer
   ''' <summary>
   ''' Set by GetRecordCount on every count query and raises a change notification for binding.
   ''' </summary>
   Public Property TotalRecordCount As Integer
       Get
           Return m_TotalRecordCount
       End Get
       Set(ByVal value As Integer)
           m_TotalRecordCount = value
           RaisePropertyChanged("TotalRecordCount")
       End Set
   End Property

   Public Overridable Property IsCancelCommandVisible As Boolean = True


   Private m_IsAddNewVendorCommandVisible As Boolean = True
   Public Overridable Property IsAddNewVendorCommandVisible As Boolean
       Get
           Return m_IsAddNewVendorCommandVisible
       End Get
       Set(value As Boolean)
           m_IsAddNewVendorCommandVisible = value
       End Set
   End Property


   Private m_IsSearchCriteriaVisible As Boolean = True
   Public Overridable Property IsSearchCriteriaVisible As Boolean
       Get
           Return m_IsSearchCriteriaVisible
       End Get
       Set(value As Boolean)
           m_IsSearchCriteriaVisible = value
       End Set
   End Property

   Private m_IsOpenVendorIconButtonVisible As Boolean = True
   Public Overridable Property IsOpenVendorIconButtonVisible As Boolean
       Get
           Return m_IsOpenVendorIconButtonVisible
       End Get
       Set(value As Boolean)
           m_IsOpenVendorIconButtonVisible = value
       End Set
   End Property

   Public Overridable Property SelectedVendorResult As VendorSearchResult

   ''' <summary>
   ''' Checks the security manager on every read rather than caching the result.
   ''' </summary>
   Public ReadOnly Property HasInvestigationPermission() As Boolean
       Get
           Return SecurityManager.HasAccess(SecurityItems.EnforcementInvestigation)
       End Get
   End Property

#End Region

#Region " Primary Screen - Vendors Grid "

   Private m_IsSearchResultsVisible As Boolean
   ''' <summary>
   ''' Set to True after every page update, whether or not rows came back.
   ''' </summary>
   Public Property IsSearchResultsVisible() As Boolean
       Get
           Return m_IsSearchResultsVisible
       End Get
       Set(ByVal value As Boolean)
           m_IsSearchResultsVisible = value
           RaisePropertyChanged("IsSearchResultsVisible")
       End Set
   End Property
   Private m_VendorSearchResults As List(Of VendorSearchResult)
   ''' <summary>
   ''' Setting this also notifies PageDisplay and TotalPages, because the pager display depends on
   ''' the current result list.
   ''' </summary>
   Public Property VendorSearchResults() As List(Of VendorSearchResult)
       Get
           Return m_VendorSearchResults
       End Get
       Set(ByVal value As List(Of VendorSearchResult))
           m_VendorSearchResults = value
           RaisePropertyChanged("VendorSearchResults")
           RaisePropertyChanged("PageDisplay")
           RaisePropertyChanged("TotalPages")
       End Set
   End Property

#End Region

#Region " Data Grid's Filtering Properties - Begin "

   Private m_OpenInvestigations As Boolean
   Public Property OpenInvestigations() As Boolean
       Get
           Return m_OpenInvestigations
       End Get
       Set(ByVal value As Boolean)
           m_OpenInvestigations = value
           RaisePropertyChanged("OpenInvestigations")
       End Set
   End Property

   Private m_VendorIsProbationable As Boolean
   Public Property VendorIsProbationable() As Boolean
       Get
           Return m_VendorIsProbationable
       End Get
       Set(ByVal value As Boolean)
           m_VendorIsProbationable = value
           RaisePropertyChanged("VendorIsProbationable")
       End Set
   End Property

   Private m_HighRisk As Boolean
   Public Property HighRisk() As Boolean
       Get
           Return m_HighRisk
       End Get
       Set(ByVal value As Boolean)
           m_HighRisk = value
           RaisePropertyChanged("HighRisk")
       End Set
   End Property


   Private m_OpenMonitoringVisit As Boolean
   Public Property OpenMonitoringVisit() As Boolean
       Get
           Return m_OpenMonitoringVisit
       End Get
       Set(ByVal value As Boolean)
           m_OpenMonitoringVisit = value
           RaisePropertyChanged("OpenMonitoringVisit")
       End Set
   End Property

   Private m_VendorWicIdFilter As String
   ''' <summary>
   ''' Empty input becomes Nothing. Trimming happens only after the empty check, so a value of only
   ''' spaces is stored as an empty string, not Nothing.
   ''' </summary>
   Public Property VendorWicIdFilter() As String
       Get
           Return m_VendorWicIdFilter
       End Get
       Set(ByVal value As String)
           m_VendorWicIdFilter = value
           If String.IsNullOrEmpty(m_VendorWicIdFilter) Then
               m_VendorWicIdFilter = Nothing
           Else
               m_VendorWicIdFilter = m_VendorWicIdFilter.TrimStart(" "c)
               m_VendorWicIdFilter = m_VendorWicIdFilter.TrimEnd(" "c)
           End If

           RaisePropertyChanged("VendorWicIdFilter")
       End Set
   End Property

   Private m_VendorPhone As String
   Public Property VendorPhone() As String
       Get
           Return m_VendorPhone
       End Get
       Set(ByVal value As String)
				 ' Any earlier phone error is cleared here and on the host first, so a corrected
				 ' value removes the old message. If the host has no errors left, its summary
				 ' popup is hidden.
				 ClearValidationErrors("VendorPhone")
           If (Not m_ParentViewModel Is Nothing) Then
               m_ParentViewModel.ClearValidationErrors("VendorPhone")
               If (m_ParentViewModel.ValidationErrors.Count() = 0) Then m_ParentViewModel.ShowValidationErrorSummaryPopup = False
           End If
           m_VendorPhone = value
           ' Unlike the other text filters, trimming happens before the empty check, so "   " ends
           ' up as Nothing.
           If Not m_VendorPhone Is Nothing Then
               m_VendorPhone = m_VendorPhone.TrimStart(" "c)
               m_VendorPhone = m_VendorPhone.TrimEnd(" "c)
           End If
           If String.IsNullOrEmpty(m_VendorPhone) Then
               m_VendorPhone = Nothing
           Else
               ' After trimming, any length other than 10 adds the invalid-format error to this
               ' view model and the host: " 5551234567 " trims to 10 characters and passes, while
               ' "555-1234" has 8 and fails. The value is stored either way.
               If m_VendorPhone.Length <> 10 Then
                   If Not m_ParentViewModel Is Nothing Then m_ParentViewModel.AddValidationError("VendorPhone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
                   AddValidationError("VendorPhone", StringTable.ValidationErrorMessages.PhoneNumber.InvalidFormat, MessageType.Erratum)
               End If
           End If
           RaisePropertyChanged("VendorPhone")
       End Set
   End Property

   Private m_VendorAddress As String
   Public Property VendorAddress() As String
       Get
           Return m_VendorAddress
       End Get
       Set(ByVal value As String)
           m_VendorAddress = value
           ' Empty becomes Nothing; otherwise leading and trailing spaces are removed.
           If String.IsNullOrEmpty(m_VendorAddress) Then
               m_VendorAddress = Nothing
           Else
               m_VendorAddress = m_VendorAddress.TrimStart(" "c)
               m_VendorAddress = m_VendorAddress.TrimEnd(" "c)
           End If

           RaisePropertyChanged("VendorAddress")
       End Set
   End Property

   Private m_VendorSNAPID As String
   Public Property VendorSNAPID() As String
       Get
           Return m_VendorSNAPID
       End Get
       Set(ByVal value As String)
           m_VendorSNAPID = value
           If String.IsNullOrEmpty(m_VendorSNAPID) Then
               m_VendorSNAPID = Nothing
           Else
               m_VendorSNAPID = m_VendorSNAPID.TrimStart(" "c)
               m_VendorSNAPID = m_VendorSNAPID.TrimEnd(" "c)
           End If

           RaisePropertyChanged("VendorSNAPID")
       End Set
   End Property

   Private m_OwnerLastName As String
   Public Property OwnerLastName() As String
       Get
           Return m_OwnerLastName
       End Get
       Set(ByVal value As String)
           m_OwnerLastName = value
           If String.IsNullOrEmpty(m_OwnerLastName) Then
               m_OwnerLastName = Nothing
           Else
               m_OwnerLastName = m_OwnerLastName.TrimStart(" "c)
               m_OwnerLastName = m_OwnerLastName.TrimEnd(" "c)
           End If

           RaisePropertyChanged("OwnerLastName")
       End Set
   End Property

   Private m_VendorAppId As String
   ''' <summary>
   ''' Stored exactly as given, with no trimming or empty-to-Nothing conversion, so OnClear leaves
   ''' an empty string here.
   ''' </summary>
   Public Property VendorAppIdFilter() As String
       Get
           Return m_VendorAppId
       End Get
       Set(ByVal value As String)
           m_VendorAppId = value
           RaisePropertyChanged("VendorAppIdFilter")
       End Set
   End Property


   Private m_NameFilter As String
   ''' <summary>
   ''' Empty becomes Nothing, otherwise only leading and trailing spaces are removed.
   ''' </summary>
   Public Property NameFilter() As String
       Get
           Return m_NameFilter
       End Get
       Set(ByVal value As String)
           m_NameFilter = value
           If String.IsNullOrEmpty(m_NameFilter) Then
               m_NameFilter = Nothing
           Else
               m_NameFilter = m_NameFilter.TrimStart(" "c)
               m_NameFilter = m_NameFilter.TrimEnd(" "c)
           End If

           RaisePropertyChanged("NameFilter")
       End Set
   End Property

   Private m_VendorStatuses As List(Of VendorStatusFilterItem)
   Public Property Statuses As List(Of VendorStatusFilterItem)
       Get
           ' Built once from configuration on first read. The status with ID 6 is left out, and
           ' each remaining status is wrapped as a selectable filter item.
           If m_VendorStatuses Is Nothing Then
               Dim allStatuses = Tormevo.Model.Configuration.Current.VendorAuthorizationStatuses
               Dim newStatuses = allStatuses.Where(Function(status As Model.Lookup.VendorAuthorizationStatus)
                                                       Return status.ID <> 6
                                                   End Function).ToList()
               m_VendorStatuses = newStatuses.ConvertAll(Of VendorStatusFilterItem)(Function(Item) New VendorStatusFilterItem(Item)).ToList()
           End If
           Return m_VendorStatuses
       End Get
       Set(ByVal value As List(Of VendorStatusFilterItem))
           ' Replacing the list raises no change notification.
           m_VendorStatuses = value
       End Set
   End Property

   Private m_AllVendorStatuses As Boolean
   Public Property AllVendorStatuses As Boolean
       Get
           Return m_AllVendorStatuses
       End Get
       Set(ByVal value As Boolean)
           m_AllVendorStatuses = value
           ' Sets Selected on every item, building the list first if it has not been read yet;
           ' only this property's own change is raised.
           If m_AllVendorStatuses Then
               For Each status As VendorStatusFilterItem In Me.Statuses
                   status.Selected = True
               Next
           Else
               For Each status As VendorStatusFilterItem In Me.Statuses
                   status.Selected = False
               Next
           End If
           RaisePropertyChanged("AllVendorStatuses")
       End Set
   End Property

   Private m_LocalAgencies As List(Of LocalAgencyFilterItem)
   Public Property LocalAgencies() As List(Of LocalAgencyFilterItem)
       Get
           ' Built once on first read from the local agencies available to the logged-in user. It
           ' uses local-agency access and the hide flag set in the constructor, so later changes
           ' to either have no effect.
           If m_LocalAgencies Is Nothing Then
               Dim agencies As List(Of LocalAgency) = AppUser.LoggedInUser.GetVendorAvailableLocalAgencies(SecurityManager.HasAccess(SecurityItems.LocalAgency), HideUnassignedLocalAgencies)

               m_LocalAgencies = agencies.ConvertAll(Of LocalAgencyFilterItem)(Function(Item)
                                                                                   Dim laFilter = New LocalAgencyFilterItem(Item)
                                                                                   ' Every agency starts with the value
                                                                                   ' AllLocalAgencies has at the moment the list is
                                                                                   ' first built.
                                                                                   laFilter.Selected = AllLocalAgencies
                                                                                   Return laFilter
                                                                               End Function).ToList()
           End If
           Return m_LocalAgencies
       End Get
       Set(value As List(Of LocalAgencyFilterItem))
           m_LocalAgencies = value
       End Set
   End Property

   Private m_AllLocalAgencies As Boolean
   Public Property AllLocalAgencies As Boolean
       Get
           Return m_AllLocalAgencies
       End Get
       Set(value As Boolean)
           m_AllLocalAgencies = value
           ' Selects or clears every local agency item; OnClear uses this to deselect them all.
           If m_AllLocalAgencies Then
               For Each la As LocalAgencyFilterItem In Me.LocalAgencies
                   la.Selected = True
               Next
           Else
               For Each la As LocalAgencyFilterItem In Me.LocalAgencies
                   la.Selected = False
               Next
           End If
           RaisePropertyChanged("AllLocalAgencies")
       End Set
   End Property
   Private m_PeerGroups As List(Of PeerGroupFilterItem)
   Public Property PeerGroups() As List(Of PeerGroupFilterItem)
       Get
           ' Loaded once on first read from the model's peer group lookup; the setter, unlike the
           ' others here, raises a change notification.
           If m_PeerGroups Is Nothing Then
               Dim groups As List(Of PeerGroup) = PeerGroup.GetPeerGroupsExcludingMAR()

               m_PeerGroups = groups.ConvertAll(Of PeerGroupFilterItem)(Function(Item) New PeerGroupFilterItem(Item))

           End If
           Return m_PeerGroups
       End Get
       Set(value As List(Of PeerGroupFilterItem))
           m_PeerGroups = value
           RaisePropertyChanged("PeerGroups")
       End Set
   End Property

   Private m_AllPeerGroups As Boolean
   Public Property AllPeerGroups As Boolean
       Get
           Return m_AllPeerGroups
       End Get
       Set(value As Boolean)
           m_AllPeerGroups = value
           ' Applies the all-selected or none-selected state to every peer group item.
           If m_AllPeerGroups Then
               For Each pg As PeerGroupFilterItem In Me.PeerGroups
                   pg.Selected = True
               Next
           Else
               For Each pg As PeerGroupFilterItem In Me.PeerGroups
                   pg.Selected = False
               Next
           End If
           RaisePropertyChanged("AllPeerGroups")
       End Set
   End Property

   Private m_GeographicAreas As List(Of GeographicAreaFilterItem)
   Public Property GeographicAreas() As List(Of GeographicAreaFilterItem)
       Get
           ' Loaded once on first read from all geographic areas in the model.
           If m_GeographicAreas Is Nothing Then
               Dim geoAreas As IList(Of Model.GeographicArea) = Model.GeographicArea.GetAllGeographicArea
               m_GeographicAreas = geoAreas.ConvertAll(Of GeographicAreaFilterItem)(Function(Item) New GeographicAreaFilterItem(Item)).ToList()

           End If
           Return m_GeographicAreas
       End Get
       Set(value As List(Of GeographicAreaFilterItem))
           m_GeographicAreas = value
       End Set
   End Property

   Private m_AllGeographicAreas As Boolean
   Public Property AllGeographicAreas As Boolean
       Get
           Return m_AllGeographicAreas
       End Get
       Set(value As Boolean)
           m_AllGeographicAreas = value
           ' Applies the all-selected or none-selected state to every geographic area item.
           If m_AllGeographicAreas Then
               For Each ga As GeographicAreaFilterItem In Me.GeographicAreas
                   ga.Selected = True
               Next
           Else
               For Each ga As GeographicAreaFilterItem In Me.GeographicAreas
                   ga.Selected = False
               Next
           End If
           RaisePropertyChanged("AllGeographicAreas")
       End Set
   End Property

#End Region

#Region " Data Grid's Filtering Properties - Corporate Parent "

   Private m_CorporateParentFilter As Model.VendorParent
   ''' <summary>
   ''' When set, only its ID is passed to the search; Nothing sends no parent restriction.
   ''' </summary>
   Public Property CorporateParentFilter As Model.VendorParent
	Get
		Return m_CorporateParentFilter
	End Get
	Set(ByVal value As Model.VendorParent)
		m_CorporateParentFilter = value
		RaisePropertyChanged("CorporateParentFilter")
	End Set
End Property

Private m_CorporateParents As IList(Of Model.VendorParent)
Public ReadOnly Property CorporateParents() As IList(Of Model.VendorParent)
	Get
		' Loaded once and cached for the life of this view model.
		If m_CorporateParents Is Nothing Then
			m_CorporateParents = Model.VendorParent.GetvendorParentAll()
		End If
		Return m_CorporateParents
	End Get
End Property
''' <summary>
''' Reflects the system configuration's Probationable flag on each read.
''' </summary>
Public ReadOnly Property IsProbationalVisible() As Boolean
	Get
		If Tormevo.Model.SystemConfiguration.Current.Probationable Then Return True
		Return False
	End Get
End Property

''' <summary>
''' True only in picker mode for users without local-agency access; Validate enforces the same
''' condition.
''' </summary>
Public ReadOnly Property IsLocalAgencyRequired As Boolean
	Get
		Return m_UsedAsControl AndAlso Not SecurityManager.HasAccess(SecurityItems.LocalAgency)
	End Get
End Property
''' <summary>
''' Nothing means no preference is passed to the local agency lookup.
''' </summary>
Private Property HideUnassignedLocalAgencies As Boolean?

#End Region

#Region " Commands "

   ''' <summary>
   ''' Each read creates a new command object wrapping the handler.
   ''' </summary>
   Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
       Get
           Return New Framework.RelayCommand(AddressOf OnSearch)
       End Get
   End Property

   Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
       Get
           Return New Framework.RelayCommand(AddressOf OnClear)
       End Get
   End Property

   Public ReadOnly Property AddNewVendorCommand As System.Windows.Input.ICommand
       Get
           ' Can execute only when the user has update access to vendors.
           Return New RelayCommand(AddressOf OnNewVendor, Function() SecurityManager.HasUpdateAccess(SecurityItems.Vendor))
       End Get
   End Property

   Public ReadOnly Property OpenVendorCommand As System.Windows.Input.ICommand
       Get
           Return New RelayCommand(AddressOf OnOpenVendor)
       End Get
   End Property

   Public ReadOnly Property SearchResultsDoubleClickCommand As System.Windows.Input.ICommand
       Get
           Return New RelayCommand(AddressOf OnSearchResultsDoubleClick)
       End Get
   End Property

   Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
       Get
           Return New RelayCommand(AddressOf OnCancel)
       End Get
   End Property
#End Region

#End Region

#Region " METHODS - Begin "

#Region " SELECT Methods - Begin "

   Private Sub OnSearch(ByVal Paramater As Object)
       ' Nothing is searched if validation fails. Otherwise the grid returns to its first page
       ' before the background search starts.
       If Me.Validate Then
           PagingController.ResetPageNumber()
           IsPageLoading = True
           StartAsynchronousTasks({New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, Paramater)})
       End If
   End Sub

   Private Sub OnCancel(ByVal Paramater As Object)
       ' In picker mode the host is told through SelectedVendor with Nothing; otherwise a
       ' navigate-back event is published.
       If m_UsedAsControl Then
           RaiseEvent SelectedVendor(Nothing)
       Else
           EventAggregatorService.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
       End If

   End Sub

   ''' <summary>
   ''' Runs on a background task started by OnSearch. Invoke blocks until the UI-thread work
   ''' finishes, so IsPageLoading turns off only after the page update has returned.
   ''' </summary>
   Private Sub OnThreadedSearch(ByVal Paramater As Object)
       IsPageLoading = True

       Shell.UIDispatcher.Invoke(Sub()
                                     'This needs to be called on the UI thread as it triggers a property change
                                     PagingController.Filter = GetSearchFilter()
                                     ' The refreshed page reaches the grid through the
                                     ' controller's PageUpdated event, which OnPageUpdated
                                     ' handles.
                                     PagingController.UpdatePage()
                                 End Sub)
       IsPageLoading = False
   End Sub

   Private Sub OnClear(ByVal Paramater As Object)
       ' Each assignment goes through its setter, so the text filters are normalised as usual.
       ' Setting VendorPhone to Nothing also clears any phone validation errors here and on the
       ' host. The All* flags deselect every item in their lists. No search is run.
       NameFilter = String.Empty
       VendorWicIdFilter = String.Empty
       CorporateParentFilter = Nothing
       AllGeographicAreas = False
       AllLocalAgencies = False
       AllPeerGroups = False
       AllVendorStatuses = False
       VendorAppIdFilter = String.Empty
       OpenInvestigations = False
       VendorIsProbationable = False
       HighRisk = False
       OpenMonitoringVisit = False
       VendorSNAPID = Nothing
       VendorAddress = Nothing
       VendorPhone = Nothing
       OwnerLastName = Nothing
   End Sub

#End Region

#Region " OPEN Methods - Begin "
   Private Sub OnNewVendor(ByVal Paramater As Object)
       Dim newVendorViewModel As New VendorPreScreen()

       EventAggregatorService.EventService.GetEvent(Of VendorServicesNavigateEvent).Publish("VendorPreScreen")
   End Sub

   ''' <summary>
   ''' Does nothing without a selection or when the selected row is read-only; GetPage marks rows
   ''' read-only by local agency.
   ''' </summary>
   Private Sub OnOpenVendor(ByVal Paramater As Object)
       If SelectedVendorResult IsNot Nothing Then
           If (Not SelectedVendorResult.IsReadOnly) Then
               VendorShell.RedirectToFolder(SelectedVendorResult.ID)
           End If
       End If
   End Sub

   Private Sub OnSearchResultsDoubleClick(ByVal e As Object)


       ' In picker mode the command parameter must be a VendorSearchResult, since DirectCast
       ' throws on any other type. In full-page mode the parameter is ignored and the current
       ' selection is opened.
       If m_UsedAsControl Then
           Dim vendor As VendorSearchResult = DirectCast(e, VendorSearchResult)
           RaiseEvent SelectedVendor(vendor)
       Else
           OnOpenVendor(Nothing)
       End If

   End Sub


   ''' <summary>
   ''' Returns whether the search may proceed; OnSearch calls it before every search.
   ''' </summary>
   Function Validate() As Boolean
       'Are we used as a field?
       If m_UsedAsControl Then
           ' All errors on this view model are cleared first, so the count checked below reflects
           ' only the local agency rule.
           ClearAllValidationErrors()

           'Not allowed to see all local agencies and none selected
           If Not SecurityManager.HasAccess(SecurityItems.LocalAgency) Then
               ' With no selected agency, an error is recorded against LocalAgencies and the popup
               ' shows it.
               If (Me.LocalAgencies.Where(Function(m) m.Selected).FirstOrDefault() Is Nothing) Then
                   AddValidationError("LocalAgencies", StringTable.Vendor.ValidationErrorMessages.LocalAgencyRequired, MessageType.Erratum)
               End If
           End If
           ShowValidationErrorSummaryPopup = (ValidationErrors.Count() > 0)
           Return Not ShowValidationErrorSummaryPopup

       Else        'If it's a field return if the rest of the application has decalred it valid
				  'otherwise it's not part of a larger data validation and a true or false make no sense
           Dim isValid = True
           ' The host popup is reset, then shown again only if the host reports itself invalid.
           ' Without a host the search is always allowed.
           If Not m_ParentViewModel Is Nothing Then
               m_ParentViewModel.ShowValidationErrorSummaryPopup = False
               isValid = m_ParentViewModel.IsValid
           End If
           If Not m_ParentViewModel Is Nothing Then
               m_ParentViewModel.ShowValidationErrorSummaryPopup = Not isValid
               Return isValid
           Else
               Return True
           End If
       End If

   End Function
#End Region

#Region " DataGrid Methods - Begin "

   ''' <summary>
   ''' Copies current filter state into a new VendorSearchFilter. Each checklist becomes a list of
   ''' the IDs of its selected items: if agencies 3, 7 and 9 exist and only 7 and 9 are checked,
   ''' LocalAgencyIDs is {7, 9}, and with none checked it is an empty list.
   ''' </summary>
   Private Function GetSearchFilter() As VendorSearchFilter
       'Build the local agency list
       Dim localAgencyList As New List(Of Integer)
       localAgencyList = LocalAgencies.Where(Function(_LocalAgency) _LocalAgency.Selected).Select(Function(_LocalAgency) _LocalAgency.ID).ToList()

       Dim peerGroupList As New List(Of Integer)
       peerGroupList = PeerGroups.Where(Function(_PeerGroup) _PeerGroup.Selected).Select(Function(_PeerGroup) _PeerGroup.ID).ToList()

       Dim statusList As New List(Of Integer)
       statusList = Statuses.Where(Function(_Status) _Status.Selected).Select(Function(_Status) _Status.ID).ToList()

       Dim geoAreaList As New List(Of Integer)
       geoAreaList = GeographicAreas.Where(Function(_GeoArea) _GeoArea.Selected).Select(Function(_GeoArea) _GeoArea.ID).ToList()

       Dim vendorParentId As Integer?
       If m_CorporateParentFilter IsNot Nothing Then
           vendorParentId = m_CorporateParentFilter.ID
       End If

       ' StartRow and RecordsPerPage here are starting values only; GetPage overwrites them for
       ' each page request. Store types and contract expiry are always left unrestricted.
       Dim filter As New VendorSearchFilter With {
           .VendorName = m_NameFilter,
           .LocalAgencyIDs = localAgencyList,
           .PeerGroupIDs = peerGroupList,
           .VendorParentID = vendorParentId,
           .VendorStatusIDs = statusList,
           .VendorWicId = m_VendorWicIdFilter,
           .GeographicAreaIDs = geoAreaList,
           .StoreTypeIDs = New List(Of Integer),
           .VendorAppID = m_VendorAppId,
           .HasOpenInvestigation = m_OpenInvestigations,
           .HighRisk = m_HighRisk,
           .OpenMonitoringVisit = Me.OpenMonitoringVisit,
           .SNAPID = VendorSNAPID,
           .Phone = VendorPhone,
           .Address = VendorAddress,
           .OwnerLastName = OwnerLastName,
           .ContractExpiresInDays = Nothing,
           .StartRow = 1,
           .RecordsPerPage = 100
       }

       ' An unchecked box sends Nothing rather than False, so the filter is not restricted on
       ' probation status.
       If (m_VendorIsProbationable) Then
           filter.Probationable = True
       Else
           filter.Probationable = Nothing
       End If

       Return filter
   End Function

   ''' <summary>
   ''' Paging data source for the controller. startRecord is zero-based and StartRow is one-based:
   ''' startRecord 30 with recordCount 30 asks for rows 31 to 60. The filter passed in is changed in
   ''' place before the query.
   ''' </summary>
   Private Function GetPage(ByVal startRecord As Integer, ByVal recordCount As Integer, ByVal sortFields As List(Of Tormevo.Model.SortDescription), ByVal filter As VendorSearchFilter) As IEnumerable
       filter.StartRow = startRecord + 1
       filter.RecordsPerPage = recordCount
       filter.SortFields = sortFields

       Dim searchResults As List(Of Tormevo.Model.VendorSearchResult) = Model.Vendor.SearchVendors(filter)

       ' Rows are marked read-only only when the user has at least one available local agency. A
       ' row whose agency ID is missing is checked as 0: with user agencies {4, 5}, a row with no
       ' agency becomes read-only.
       Dim currentUserLocalAgencies As List(Of Integer) = AppUser.LoggedInUser.GetVendorAvailableLocalAgencyIDs(SecurityManager.HasAccess(SecurityItems.LocalAgency))

       If (currentUserLocalAgencies.Count > 0) Then
           searchResults.ForEach(Sub(m)
                                     m.IsReadOnly = Not currentUserLocalAgencies.Contains(m.LocalAgencyID.GetValueOrDefault(0))
                                 End Sub)
       End If

       Return searchResults
   End Function

   ''' <summary>
   ''' Stores the count so bound views see it, then returns it to the paging controller.
   ''' </summary>
   Private Function GetRecordCount(ByVal filter As VendorSearchFilter) As Integer
       TotalRecordCount = Model.Vendor.GetSearchVendorCount(filter)
       Return TotalRecordCount

   End Function

   ''' <summary>
   ''' The page must be a List of model search results; DirectCast throws on any other non-null
   ''' type, while Nothing takes the no-results branch.
   ''' </summary>
   Private Sub OnPageUpdated(ByVal page As IEnumerable)
       Dim list As List(Of Tormevo.Model.VendorSearchResult) = DirectCast(page, List(Of Tormevo.Model.VendorSearchResult))
       Dim message As String = Nothing
       If list IsNot Nothing AndAlso list.Count > 0 Then
           m_VendorSearchResults = New List(Of VendorSearchResult)
           ' Each model row is wrapped for display with the default name mode; the property setter
           ' raises the grid and pager notifications.
           VendorSearchResults = list.ConvertAll(Of VendorSearchResult)(Function(x) New VendorSearchResult(x, VendorSearchResult.VendorSearchResultNameMode.Default))
       Else
           ' An empty or missing page clears the grid and posts a no-results status message.
           message = StringTable.FamilySearch.NoResultsFound
           VendorSearchResults = Nothing
           PostStatusMessage(message)
       End If

       Me.IsSearchResultsVisible = True
   End Sub


#End Region

#End Region

End Class
