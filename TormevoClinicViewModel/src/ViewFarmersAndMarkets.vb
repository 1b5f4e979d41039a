' Drives a screen that searches farmers market vendor rows by farmer name, market name and season,
' and that imports farmers and markets from a chosen file. The search command runs the query on a
' background thread. The query collects rows for every season ID that shares the selected season's
' time frame, then switches to the UI dispatcher to rebuild SearchResults and raise change
' notices. A completion callback then posts a status message when no rows were found. The
' constructor clears the criteria, loads the season list with duplicate time frames removed, and
' loads the local agencies. Page load reruns the search only when earlier results exist.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model

Public Class ViewFarmersAndMarkets
    Inherits ViewModelBase

#Region "Private Members"
    Private m_ClinicStatistics As ClinicStatistics
    Private m_SelectedClinic As Tormevo.Model.Clinic
    Private m_FarmerName As String
    Private m_MarketName As String
    Private m_ClinicID As Integer?
    Private m_AlternateId As String
    ''' <summary>
    ''' Filled on the background thread and read inside the UI dispatcher delegate; the same list
    ''' instance is reused for every search.
    ''' </summary>
    Private m_ModelSearchResults As New List(Of FarmersMarketSearch_Result)
    Private m_SearchResults As ObservableCollection(Of FarmersMarketSearchResultVM)
    Private m_SelectedClinicVM As CreateAndMaintainClinic
    Private m_IsSearchResultsVisible As Boolean = False
    Private m_NoResultMessage As String
    Private m_SelectedItem As FarmersMarketSearchResultVM
    Private m_SelectedIndex As Integer
    Private m_SelectedClinicStatisticsVM As ClinicStatistics
    Private m_IsMasterCalendarLinkEnabled As Boolean = False
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_LocalAgencies As ObservableCollection(Of LocalAgencyVM)
    Private m_ClinicWithAllDetails As Tormevo.Model.Clinic
    Private m_FarmersMarketSeasons As IList(Of Tormevo.Model.FarmersMarketSeason)
    Private m_SelectedFarmersMarketSeason As Tormevo.Model.FarmersMarketSeason
#End Region

    Public Sub New()
        Me.MessageBoxVM = New MessageBoxVM
        ' Runs before the seasons are loaded, so no season is selected at start and
        ' SelectedFarmersMarketSeasonID reports 0.
        OnClear(Nothing)

        ' The selectable list is passed through SuppressDuplicateTimeFrames; the search later
        ' expands the chosen season into all season IDs with the same time frame via
        ' GetSeasonIdsWithTimeFrame.
        m_FarmersMarketSeasons = FarmersMarketSeason.SuppressDuplicateTimeFrames(FarmersMarketSeason.GetAllFarmersMarketSeasons())

        m_LocalAgencies = New ObservableCollection(Of LocalAgencyVM)(Tormevo.Model.Clinic.GetAgenciesForState(AppUser.SelectedStateAgency.ID).Select(Function(X) New LocalAgencyVM(X)))

        If AppUser.LocationContext = LocationContext.LOCAL Then
            ' Under a local location context, only agencies whose ID matches the user's selected
            ' local agency are kept; otherwise every agency of the selected state agency stays in
            ' the list.
            m_LocalAgencies = New ObservableCollection(Of LocalAgencyVM)(m_LocalAgencies.Where(Function(x) x.ID = AppUser.SelectedLocalAgency.ID))
        End If
    End Sub

#Region "Model Properties"

    ''' <summary>
    ''' Get the list of all Farmers Market Seasons.
    ''' </summary>
    Public ReadOnly Property FarmersMarketSeasons As IList(Of Tormevo.Model.FarmersMarketSeason)
        Get
            Return m_FarmersMarketSeasons
        End Get
    End Property

    ''' <summary>
    ''' Get or set the selected Farmers Market Season
    ''' </summary>
    Public Property SelectedFarmersMarketSeason As Tormevo.Model.FarmersMarketSeason
        Get
            Return m_SelectedFarmersMarketSeason
        End Get
        Set(ByVal value As Tormevo.Model.FarmersMarketSeason)
            m_SelectedFarmersMarketSeason = value
            ' Clears any validation error recorded for the season, so an error does not stay
            ' visible after a new selection, or after OnClear sets the season to Nothing.
            ClearValidationErrors("SelectedFarmersMarketSeason")
            Me.RaisePropertyChanged("SelectedFarmersMarketSeason")
        End Set
    End Property
    ''' <summary>
    ''' Gets the ID of the selected Farmers Market Season.
    ''' </summary>
    Public ReadOnly Property SelectedFarmersMarketSeasonID As Integer
        Get
            ' 0 means no season is selected; the search passes this value unchanged to
            ' GetSeasonIdsWithTimeFrame.
            Return If(m_SelectedFarmersMarketSeason Is Nothing, 0, m_SelectedFarmersMarketSeason.ID)
        End Get
    End Property

    Public Property FarmerName() As String
        Get
            Return m_FarmerName
        End Get
        Set(ByVal value As String)
            m_FarmerName = value
            RaisePropertyChanged("FarmerName")
        End Set
    End Property

    Public Property MarketName() As String
        Get
            Return m_MarketName
        End Get
        Set(ByVal value As String)
            m_MarketName = value
            RaisePropertyChanged("MarketName")
        End Set
    End Property

    Public Property SearchResults() As ObservableCollection(Of FarmersMarketSearchResultVM)
        Get
            Return m_SearchResults
        End Get
        Set(ByVal value As ObservableCollection(Of FarmersMarketSearchResultVM))
            m_SearchResults = value
            RaisePropertyChanged("SearchResults")
        End Set
    End Property

    Public Property SelectedItem() As FarmersMarketSearchResultVM
        Get
            Return m_SelectedItem
        End Get
        Set(ByVal value As FarmersMarketSearchResultVM)
            m_SelectedItem = value
            RaisePropertyChanged("SelectedItem")
        End Set
    End Property

    Public Property SelectedClinicVM() As CreateAndMaintainClinic
        Get
            Return m_SelectedClinicVM
        End Get
        Set(ByVal value As CreateAndMaintainClinic)
            m_SelectedClinicVM = value
            RaisePropertyChanged("SelectedClinicVM")
        End Set
    End Property

    Public Property NoResultMessage() As String
        Get
            Return m_NoResultMessage
        End Get
        Set(ByVal value As String)
            m_NoResultMessage = value
            RaisePropertyChanged("NoResultMessage")
        End Set
    End Property

    Public Property IsSearchResultsVisible() As Boolean
        Get
            Return m_IsSearchResultsVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
    End Property

    ''' <summary>Get or Set the selected index</summary>
    Public Property SelectedIndex() As Integer
        Get
            Return m_SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' No change notice is raised here, unlike the other settable properties, so a change
            ' made in code is not pushed to bindings.
            m_SelectedIndex = value
        End Set
    End Property

    Public Property IsMasterCalendarLinkEnabled() As Boolean
        Get
            Return m_IsMasterCalendarLinkEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsMasterCalendarLinkEnabled = value
            RaisePropertyChanged("IsMasterCalendarLinkEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Since we want the client searchresult page to be updatable we need to overload whatever ancestor here has defined for us. 
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' The getter returns False whatever was set, while the setter still hands the value to
            ' the base class.
            Return False
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
        End Set
    End Property

    Public ReadOnly Property ResultsCount() As Integer
        Get
            ' Reports 0 before the first search, while SearchResults is still Nothing.
            Return If(SearchResults IsNot Nothing, SearchResults.Count, 0)
        End Get
    End Property

    Public ReadOnly Property SearchCommand As ICommand
        Get
            ' Each read builds a new command, which can execute only while
            ' SecurityManager.HasAccess grants the Clinic function.
            Return New RelayCommand(AddressOf OnSearch, Function() SecurityManager.HasAccess(SecurityFunctionCode.Clinic, True))
        End Get
    End Property

    Public ReadOnly Property ImportCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnImport, Function() SecurityManager.HasAccess(SecurityFunctionCode.Clinic, True))
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            ' No can-execute check is given, so clearing the criteria is always available.
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property

    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPageLoad)
        End Get
    End Property

    Private Sub OnSearch(param As Object)
        ExecuteSearchAndDisplayResultsCount()
    End Sub

    ''' <summary>  UI Tier method. Displays Search Results Count message </summary> 
    Private Sub DisplayResultsCount()
        'This runs in the GUI thread
        If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
        Else
            PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If
    End Sub

    ''' <summary> 
    ''' Starts the search in a background thread.
    ''' </summary> 
    Private Sub ExecuteSearch()
        IsPageLoading = True
        ' No completion callback is given here, so no status message follows; OnPageLoad uses this
        ' path to refresh existing results quietly.
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)(AddressOf OnExecuteSearchThread, Nothing))
    End Sub

    ''' <summary> 
    ''' Kicks off the Search then DisplayResultsCount
    ''' </summary> 
    Private Sub ExecuteSearchAndDisplayResultsCount()
        IsPageLoading = True
        ' DisplayResultsCount is passed as the callback to run after the search action.
        Me.StartAsynchronousTasksWithCallback(
              New Action() {Sub() OnExecuteSearchThread(Nothing)}, AddressOf DisplayResultsCount)
    End Sub

    ''' <summary>
    ''' Service Tier Method. Performs the actual search. 
    ''' Must call via non-UI thread
    ''' </summary>
    Private Sub OnExecuteSearchThread(obj As Object)
        ' Cleared at the start of each search, because the loop below appends rows and would
        ' otherwise keep rows from the previous search.
        m_ModelSearchResults.Clear()

        ' For example, if seasons 4 and 9 share the selected season's time frame, the criteria
        ' query runs twice and both row sets are appended to one list.
        For Each FarmersMarketSeasonIds In FarmersMarketSeason.GetSeasonIdsWithTimeFrame(SelectedFarmersMarketSeasonID)
            m_ModelSearchResults.AddRange(FarmersMarketVendor.GetFarmersMarketInfoByCriteria(m_FarmerName, m_MarketName, FarmersMarketSeasonIds))
        Next

        ' Reset before the results are built, so an earlier no-results message does not linger
        ' when rows are found this time.
        NoResultMessage = String.Empty
        ' Invoke blocks the background thread until the delegate has run on the UI thread, where
        ' the collection bound to the view is replaced.
        Shell.UIDispatcher.Invoke(
        Sub()
            If m_ModelSearchResults IsNot Nothing AndAlso m_ModelSearchResults.Count > 0 Then
                ' Each row is wrapped in a new view model, and a new collection replaces the old
                ' one instead of being edited in place, so the SearchResults setter tells the view
                ' to rebind.
                SearchResults = New ObservableCollection(Of FarmersMarketSearchResultVM)(m_ModelSearchResults.ConvertAll(Of FarmersMarketSearchResultVM)(Function(Item) New FarmersMarketSearchResultVM(Item)))
            Else
                ' An empty collection rather than Nothing keeps ResultsCount at 0, and it also
                ' means OnPageLoad will not rerun the search.
                SearchResults = New ObservableCollection(Of FarmersMarketSearchResultVM)
                NoResultMessage = StringTable.FamilySearch.NoResultsFound
            End If

            IsPageLoading = False
            ' ResultsCount is derived from SearchResults and has no notice of its own, so it is
            ' raised explicitly here.
            RaisePropertyChanged("ModelSearchResults", "ResultsCount")
        End Sub)
    End Sub

    Private Sub OnImport(param As Object)
        Dim FilePath As String
        With New System.Windows.Forms.OpenFileDialog
            .Title = "Import Farmers and Markets"
            .Filter = "Text documents (*.*)|*.*"

            ' If the dialog is cancelled or closed, the import ends without reading anything.
            If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            FilePath = .FileName
        End With

        ' The whole file is read into memory and handed to the import as a single string; the
        ' string the import returns is then shown as the completion message.
        Dim Contents As String = System.IO.File.ReadAllText(FilePath)
        Dim ImportResult As String = FarmersMarket.ImportFarmersAndMarkets(Contents)
        MessageBoxVM.Show(ImportResult, "Import Complete", MessageBoxButton.OK, MessageBoxImage.Information, Nothing)
    End Sub

    Private Sub OnClear(ClearSearchobj As Object)
        FarmerName = String.Empty
        MarketName = String.Empty
        ' Going through the property also clears the season's validation errors and notifies
        ' bindings.
        SelectedFarmersMarketSeason = Nothing
    End Sub

    Private Sub OnPageLoad(e As Object)
        ' The search reruns only when an earlier search produced rows, so a first load with no
        ' results runs no query.
        If (SearchResults IsNot Nothing) AndAlso (SearchResults.Count > 0) Then
            ExecuteSearch()
        End If
    End Sub

#End Region

#Region "Cancel Command/Event-Handler"
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>Cancel current search result</summary>
    Private Sub OnCancel(ByVal e As Object)
        ' Publishes the navigate-back event with no payload; the search criteria and results on
        ' this view model are left unchanged.
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

End Class
