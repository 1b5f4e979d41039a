' Backs a search screen for local agencies: it takes name, ID, alternate ID, region and
' organization type as criteria, queries the model layer, and shows each match as a row view
' model. A search runs through the base class's asynchronous helper, but the query and the
' rebuilding of the bound collection are marshalled onto the UI dispatcher. Selecting a row looks
' up its model in the cached result list, builds a details view model, and loads statistics on a
' background task. Rows share one expand/collapse state through the shared
' LocalAgencyVM.ExpandedRowChanged event, which is subscribed in the constructor and removed in
' OnCancel. Add, edit, staff-training and statistics actions publish navigation events through the
' event aggregator.
Imports System.Windows.Input

Public Class LocalAgencySearch : Inherits ViewModelBase
   Private m_LocalAgencyDetailsVM As LocalAgencyDetails
   Private m_LocalAgencyStatistics As LocalAgencyStatistics
   Private m_SelectedLocalAgency As Tormevo.Model.LocalAgency
   Private m_LocalAgencyName As String
   Private m_LocalAgencyID As Nullable(Of Integer)
   Private m_AlternateId As String
   Private m_Region As Lookup.Region
   Private m_OrganizationType As Lookup.OrganizationType
   ''' <summary>
   ''' Models returned by the last query. SelectedItem and OnEditAgency find a row's model here by
   ''' ID, so the rows in SearchResults must be built from this same list.
   ''' </summary>
   Private m_ModelSearchResults As List(Of Tormevo.Model.LocalAgency)
   Private m_SearchResults As ObjectModel.ObservableCollection(Of LocalAgencyVM)
   Private m_SelectedLocalAgencyVM As LocalAgencyDetails
   Private m_IsSearchResultsVisible As Boolean = False
   Private m_NoResultMessage As String
   Private m_SelectedItem As LocalAgencyVM
   Private m_SelectedIndex As Integer
   Private m_SelectedLocalAgencyStatisticsVM As LocalAgencyStatistics
   ''' <summary>
   ''' Page-level expand flag, remembered across searches and pushed onto each new set of rows in
   ''' ExecuteSearch.
   ''' </summary>
   Private m_IsExpanded As Boolean = False


   Sub New()
       Me.MessageBoxVM = New MessageBoxVM

     ' The parameter is unused, so Nothing is passed just to start with empty criteria.
     Me.OnClear(Nothing)

     ' The event is shared, so this one handler hears expand changes from every row instance;
     ' OnCancel removes it.
     AddHandler LocalAgencyVM.ExpandedRowChanged, AddressOf Me.OnExpandedRowChanged

     Me.HelpLink = Help.Maintain_Local_Agencies

   End Sub

#Region "Properties"

   Public Property LocalAgencyDetailsVM As LocalAgencyDetails
       Get
           Return m_LocalAgencyDetailsVM
       End Get
       Set(ByVal value As LocalAgencyDetails)
         m_LocalAgencyDetailsVM = value
         RaisePropertyChanged("LocalAgencyDetailsVM")
       End Set
   End Property
   Public Property LocalAgencyStatistics As LocalAgencyStatistics
       Get
           Return m_LocalAgencyStatistics
       End Get
       Set(ByVal value As LocalAgencyStatistics)
         m_LocalAgencyStatistics = value
         RaisePropertyChanged("LocalAgencyStatistics")
       End Set
   End Property

   Public Property LocalAgencyID As Nullable(Of Integer)
       Get
           Return m_LocalAgencyID
       End Get
       Set(value As Nullable(Of Integer))
           m_LocalAgencyID = value
           RaisePropertyChanged("LocalAgencyID")
       End Set
   End Property

   Public Property LocalAgencyName As String
       Get
           Return m_LocalAgencyName
       End Get
       Set(value As String)
           m_LocalAgencyName = value
           RaisePropertyChanged("LocalAgencyName")
       End Set
   End Property
   Public Property AlternateId As String
       Get
           Return m_AlternateId
       End Get
       Set(value As String)
           m_AlternateId = value
           RaisePropertyChanged("AlternateId")
       End Set
   End Property
   Public Property Region As Lookup.Region
       Get
           Return m_Region
       End Get
       Set(ByVal value As Lookup.Region)
           m_Region = value
           RaisePropertyChanged("Region")
       End Set
   End Property
   Public Property OrganizationType As Lookup.OrganizationType
       Get
           Return m_OrganizationType
       End Get
       Set(ByVal value As Lookup.OrganizationType)
           m_OrganizationType = value
           RaisePropertyChanged("OrganizationType")
       End Set
   End Property
   Public Property SearchResults As ObjectModel.ObservableCollection(Of LocalAgencyVM)
       Get
           Return m_SearchResults
       End Get
       Set(value As ObjectModel.ObservableCollection(Of LocalAgencyVM))
           m_SearchResults = value
           RaisePropertyChanged("SearchResults")
       End Set
   End Property

   Public Property SelectedItem As LocalAgencyVM
       Get
           Return m_SelectedItem
       End Get
       Set(ByVal value As LocalAgencyVM)
           m_SelectedItem = value
           If m_SelectedItem IsNot Nothing Then
             ' FirstOrDefault gives Nothing when no cached model has the row's ID, and that
             ' Nothing is what LocalAgencyDetails then receives.
             SelectedLocalAgencyVM = New LocalAgencyDetails((From x In m_ModelSearchResults Where x.ID = m_SelectedItem.ID Select x).FirstOrDefault)
             ' Statistics load on a background task so that changing the selection does not wait
             ' for them; the task reads SelectedItem when it runs, not the value captured here.
             Me.StartAsynchronousTasks(New Action() {AddressOf Me.OnLoadLocalAgencyStatistics})

           Else
             ' Clearing the selection clears both dependent view models, so the details and
             ' statistics never show a row that is no longer selected.
             SelectedLocalAgencyVM = Nothing
             SelectedLocalAgencyStatisticsVM = Nothing
           End If
           RaisePropertyChanged("SelectedItem")
       End Set
   End Property

   Public Property SelectedLocalAgencyVM As LocalAgencyDetails
       Get
           Return m_SelectedLocalAgencyVM
       End Get
       Set(value As LocalAgencyDetails)
           m_SelectedLocalAgencyVM = value
           RaisePropertyChanged("SelectedLocalAgencyVM")
       End Set
   End Property

   Public Property NoResultMessage As String
       Get
           Return m_NoResultMessage
       End Get
       Set(ByVal value As String)
           m_NoResultMessage = value
           RaisePropertyChanged("NoResultMessage")
       End Set
   End Property

   Public Property IsSearchResultsVisible As Boolean
       Get
           Return m_IsSearchResultsVisible
       End Get
       Set(value As Boolean)
           m_IsSearchResultsVisible = value
           RaisePropertyChanged("IsSearchResultsVisible")
       End Set
   End Property
   Public Property SelectedIndex As Integer
       Get
           Return m_SelectedIndex
       End Get
       Set(value As Integer)
           ' Stored without raising PropertyChanged, unlike the other settable properties here.
           m_SelectedIndex = value
       End Set
   End Property
   Public Property IsExpanded As Boolean
       Get
           Return m_IsExpanded
       End Get
       Set(value As Boolean)
           ' Rows are overwritten unconditionally, so rows the user expanded or collapsed one by
           ' one are reset to this value.
           m_IsExpanded = value
           ' With no results, only the stored flag changes. ExecuteSearch reapplies it to
           ' new rows.
           If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
               'Toggle IsExpanded on all rows.  If any row is ever manually toggled, this will only affect the subsequent search
               For Each Row As LocalAgencyVM In SearchResults
                   Row.IsExpanded = value
               Next
           End If
           RaisePropertyChanged("IsExpanded")
       End Set
   End Property

   Public Property AllLocalAgencyStatistics As List(Of LocalAgencyStatistics)

   ''' <summary>
   ''' Computed rather than stored, so nothing notifies on its own; ExecuteSearch raises the change
   ''' for it after each search.
   ''' </summary>
   Public ReadOnly Property ResultsCount As Integer
       Get
           'just return the count of the search resutls so we can keep it for totals-row purposes 
           If SearchResults IsNot Nothing Then Return SearchResults.Count

           Return 0
       End Get
   End Property

   Public Property SelectedLocalAgencyStatisticsVM As LocalAgencyStatistics
       Get
           Return m_SelectedLocalAgencyStatisticsVM
       End Get
       Set(value As LocalAgencyStatistics)
           m_SelectedLocalAgencyStatisticsVM = value
           RaisePropertyChanged("SelectedLocalAgencyStatisticsVM")
       End Set
   End Property
#End Region

   Public ReadOnly Property Regions As IList(Of Lookup.Region)
       Get
           ' Both lookup lists come from the shared ConfigurationVM, not from this view model.
           Return ConfigurationVM.Regions
       End Get
   End Property

   Public ReadOnly Property OrganizationTypes As IList(Of Lookup.OrganizationType)
       Get
           Return ConfigurationVM.OrganizationTypes
       End Get
   End Property

#Region "Commands"
   Private ICommand_Search As ICommand
   Public ReadOnly Property SearchCommand() As ICommand
       Get
           ' Each command is created the first time it is read and then cached; its CanExecute
           ' asks SecurityManager about the feature that guards the action.
           If (ICommand_Search Is Nothing) Then ICommand_Search = New RelayCommand(AddressOf Me.OnSearch, Function() SecurityManager.HasAccess(AppFeature.Maintain_Local_Agencies_View, True))
           Return ICommand_Search
       End Get
   End Property

   Private ICommand_AddAgency As ICommand
   Public ReadOnly Property AddAgencyCommand() As ICommand
       Get
           ' Adding also requires the user's location context to be Central, the opposite of the
           ' ManageStaffTraining condition below.
           If (ICommand_AddAgency Is Nothing) Then ICommand_AddAgency = New RelayCommand(AddressOf Me.OnAddAgency, Function() SecurityManager.HasAccess(AppFeature.Maintain_Local_Agencies_Add, True) AndAlso Model.AppUser.LocationContext = Model.LocationContext.Central)
           Return ICommand_AddAgency
       End Get
   End Property

   Private ICommand_EditAgency As ICommand
   Public ReadOnly Property EditCommand() As ICommand
       Get
           If (ICommand_EditAgency Is Nothing) Then ICommand_EditAgency = New RelayCommand(AddressOf Me.OnEditAgency, Function() SecurityManager.HasAccess(AppFeature.Maintain_Local_Agencies_Edit, True))
           Return ICommand_EditAgency
       End Get
   End Property

   Private ICommand_ViewDetailStatistics As ICommand
   Public ReadOnly Property ViewDetailStatisticsCommand() As ICommand
       Get
           ' Enabled only while a row is selected; OnViewDetailedStatistics also checks this
           ' itself.
           If (ICommand_ViewDetailStatistics Is Nothing) Then ICommand_ViewDetailStatistics = New RelayCommand(AddressOf Me.OnViewDetailedStatistics, Function(x) SelectedItem IsNot Nothing)
           Return ICommand_ViewDetailStatistics
       End Get
   End Property
   Private ICommand_Clear As ICommand
   Public ReadOnly Property ClearCommand() As ICommand
       Get
           If (ICommand_Clear Is Nothing) Then ICommand_Clear = New RelayCommand(AddressOf Me.OnClear)
           Return ICommand_Clear
       End Get
   End Property

   Private ICommand_SearchResultsDoubleClick As ICommand
   Public ReadOnly Property SearchResultsDoubleClickCommand() As ICommand
       Get
           ' A double-click takes the same path and the same access check as EditCommand.
           If (ICommand_SearchResultsDoubleClick Is Nothing) Then ICommand_SearchResultsDoubleClick = New RelayCommand(AddressOf Me.OnEditAgency, Function() SecurityManager.HasAccess(AppFeature.Maintain_Local_Agencies_Edit, True))
           Return ICommand_SearchResultsDoubleClick
       End Get
   End Property

   Private ICommand_PageLoad As ICommand
   Public ReadOnly Property PageLoadCommand() As ICommand
     Get
       If (ICommand_PageLoad Is Nothing) Then ICommand_PageLoad = New RelayCommand(AddressOf Me.OnPageLoad)
       Return ICommand_PageLoad
     End Get
   End Property
   Private ICommand_ManageStaffTraining As ICommand
   Public ReadOnly Property ManageStaffTraining() As ICommand
       Get
           If (ICommand_ManageStaffTraining Is Nothing) Then
               ' Needs a selected row, the staff-training feature, and a location context other
               ' than Central.
               ICommand_ManageStaffTraining = New RelayCommand(AddressOf Me.OnManageStaffTraining, Function(x) SelectedItem IsNot Nothing AndAlso SecurityManager.HasAccess(AppFeature.Manage_Staff_Training, True) AndAlso Not Model.AppUser.LocationContext = Model.LocationContext.Central)
           End If
           Return ICommand_ManageStaffTraining
       End Get
   End Property
   Private ICommand_Cancel As ICommand
   Public ReadOnly Property BPCancelCommand() As ICommand
       Get
           If (ICommand_Cancel Is Nothing) Then ICommand_Cancel = New RelayCommand(AddressOf Me.OnCancel)
           Return ICommand_Cancel
       End Get
   End Property
#End Region


#Region "Command Methods"

   Private Sub OnSearch(param As Object)
       ' Set before the task starts so the loading state shows at once; OnThreadedSearch clears
       ' it.
       Me.IsPageLoading = True
       Me.StartAsynchronousTasksWithCallBack(New Action() {Sub() Me.OnThreadedSearch(Nothing)}, Nothing)
   End Sub

   Private Sub OnThreadedSearch(Obj)
       ' Invoke blocks until the UI thread has finished, so the collection and selection change on
       ' the UI thread and IsPageLoading is reset only after the results are in.
       Shell.UIDispatcher.Invoke(Sub()
                                     ExecuteSearch()
                                     DisplayResultsCount()
                                 End Sub)
       Me.IsPageLoading = False
   End Sub

   Private Sub DisplayResultsCount()
       ' With results there is nothing to post; only an empty result set posts the no-results
       ' message.
       If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
       Else
           Me.PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
       End If
   End Sub

   Private Sub ExecuteSearch()

       ' A missing region or organization type is sent as ID 0, and a blank LocalAgencyID goes
       ' through as a null Integer.
       m_ModelSearchResults = Tormevo.Model.LocalAgency.GetLocalAgenciesByCriteria(Me.LocalAgencyName, Me.LocalAgencyID, AlternateId, If(Me.Region IsNot Nothing, Me.Region.RegionModel.ID, 0), If(Me.OrganizationType IsNot Nothing, Me.OrganizationType.OrganizationTypeModel.ID, 0), AppFeature.Maintain_Local_Agencies_View)
       If m_ModelSearchResults IsNot Nothing AndAlso m_ModelSearchResults.Count > 0 Then
           Me.SearchResults = New ObjectModel.ObservableCollection(Of LocalAgencyVM)(From _Item In m_ModelSearchResults Select New LocalAgencyVM(_Item))
           ' Assigning the stored flag back through the setter pushes it onto the rows just built.
           ' For example, if one row was expanded before, OnExpandedRowChanged set m_IsExpanded to
           ' True, so every new row opens expanded.
           Me.IsExpanded = m_IsExpanded
           ' Choosing the first row runs the SelectedItem setter, which loads details and starts
           ' the statistics task.
           SelectedItem = SearchResults(0)
       Else
           ' An empty collection, not Nothing, makes ResultsCount 0 and the no-results message
           ' appear. SelectedItem is not reset on this path, so the earlier selection stays.
           Me.SearchResults = New ObjectModel.ObservableCollection(Of LocalAgencyVM)
       End If
       RaisePropertyChanged("ModelSearchResults", "ResultsCount")
   End Sub

   Private Sub OnAddAgency(param As Object)
       ' Adding sends only the view name; editing sends a payload that carries a prepared view
       ' model.
       EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish("CreateAndMaintainLocalAgency")
   End Sub

   Private Sub OnEditAgency(param As Object)
       ' Without a selection or a cached result list there is no model to edit.
       If m_SelectedItem Is Nothing OrElse m_ModelSearchResults Is Nothing Then Return
       ' A fresh details view model is built from the cached model and kept in
       ' LocalAgencyDetailsVM before it is handed to the navigation payload.
       LocalAgencyDetailsVM = New LocalAgencyDetails((From x In m_ModelSearchResults Where x.ID = m_SelectedItem.ID Select x).FirstOrDefault)
       EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = "CreateAndMaintainLocalAgency", .ViewModel = LocalAgencyDetailsVM})
   End Sub

   Private Sub OnManageStaffTraining(ByVal Param As Object)
       If Me.SelectedItem IsNot Nothing Then
           ' Staff training receives the row view model itself, while statistics below are built
           ' from the row's LocalAgency model.
           Dim ManageStaffTraining As New ManageStaffTraining(Me.SelectedItem)
           EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = "ManageStaffTraining", .ViewModel = ManageStaffTraining})
       End If
   End Sub
   Private Sub OnViewDetailedStatistics(ByVal param As Object)
       If Me.SelectedItem IsNot Nothing Then
           Dim objStatistics As New LocalAgencyStatistics(Me.SelectedItem.LocalAgency)
           EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent)().Publish(New Events.NavMgrNavigationPayload With {.View = "LocalAgencyStatistics", .ViewModel = objStatistics})
       End If

   End Sub

   ''' <summary>
   ''' Resets only the criteria; the results, selection and expand flag are left as they are.
   ''' </summary>
   Private Sub OnClear(ClearSearchobj As Object)
       Me.LocalAgencyName = String.Empty
       Me.LocalAgencyID = Nothing
       Me.AlternateId = Nothing
       Me.Region = Nothing
       Me.OrganizationType = Nothing
   End Sub

   Private Sub OnLoadLocalAgencyStatistics()
     ' The selection may have changed or been cleared since the task was queued, so it is checked
     ' again here.
     If Me.SelectedItem IsNot Nothing Then
       Me.SelectedLocalAgencyStatisticsVM = New LocalAgencyStatistics(Me.SelectedItem.LocalAgency)
     End If
   End Sub

   Private Sub OnPageLoad(e As Object)
       ' The query runs again only when results already exist, which refreshes a list the user
       ' returns to; a first visit with no results runs no query.
       If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
           Me.ExecuteSearch()
       End If
   End Sub

   Private Sub OnExpandedRowChanged()
       If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
           'If any 1 row is expanded, then we consider all rows expanded so we can "IsExpanded" on all subsequent search operations
           Me.m_IsExpanded = (From _Row As LocalAgencyVM In SearchResults Where _Row.IsExpanded).Count > 0
           RaisePropertyChanged("IsExpanded")
       End If
   End Sub

   Private Sub OnCancel(ByVal obj As Object)
       ' The shared handler is detached before navigating back, so the rows stop calling into this
       ' page once it is left.
       RemoveHandler LocalAgencyVM.ExpandedRowChanged, AddressOf Me.OnExpandedRowChanged
       EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
   End Sub

#End Region

End Class
