' Drives a clinic search screen: the user sets name, ID, alternate ID and local agency criteria, a
' background task runs the query, and its model rows become result view models on the UI
' dispatcher. Picking a result starts a second background fetch of the clinic's full details. That
' fetch fills the cached detail model, the editable clinic view model and the master calendar
' flag. The edit command waits on that same cached model before it navigates. The other commands
' publish navigation events, and most are gated by security checks and by whether the detail fetch
' has finished.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.Common.StringTable
Imports System.ComponentModel
Imports Tormevo.Framework.Security
Imports System.Windows.Input
Imports Tormevo.Model
Imports System.Security.Permissions
Imports Tormevo.Framework.Logging
Imports System.Collections.ObjectModel

''' <summary>
''' Searches for clinics.
''' </summary>
''' <remarks></remarks>
Public Class ClinicLookup
    Inherits ViewModelBase

#Region "Constructor"

    Public Sub New()
        MyBase.New()
        Dim _MessageBoxVM As New MessageBoxVM
        Me.MessageBoxVM = _MessageBoxVM
        ' Resets the search criteria before the agency list is built, so the first search is
        ' unfiltered and SelectedLocalAgency starts as Nothing.
        OnClear(Nothing)

        ' Agencies come from the user's selected state agency. In local agency context the list
        ' keeps only entries whose ID matches the user's own local agency, so it can end up empty
        ' if that agency is not among the state's agencies.
        m_LocalAgencies = New ObservableCollection(Of LocalAgencyVM)(Tormevo.Model.Clinic.GetAgenciesForState(Tormevo.Model.AppUser.SelectedStateAgency.ID).Select(Function(X) New LocalAgencyVM(X)))
        If AppUser.LocationContext = LocationContext.LocalAgency Then
            m_LocalAgencies = New ObservableCollection(Of LocalAgencyVM)(m_LocalAgencies.Where(Function(x) x.ID = AppUser.SelectedLocalAgency.ID))
        End If

        HelpLink = Help.Maintain_Clinics
    End Sub
#End Region

#Region "Variable Declaration"

    Private m_ClinicStatistics As ClinicStatistics

    Private m_SelectedClinic As Tormevo.Model.Clinic
    Private m_ClinicName As String
    Private m_ClinicID As Integer?
    Private m_AlternateId As String
    ''' <summary>
    ''' Raw rows from the last query, kept in a field so the UI-thread half of OnExecuteSearchThread
    ''' can read what the background half fetched.
    ''' </summary>
    Private m_ModelSearchResults As List(Of Tormevo.Model.ClinicSearch_Result)
    Private m_SearchResults As ObservableCollection(Of ClinicSearchResultVM)
    Private m_SelectedClinicVM As CreateAndMaintainClinic
    Private m_IsSearchResultsVisible As Boolean = False
    Private m_NoResultMessage As String
    Private m_SelectedItem As ClinicSearchResultVM
    Private m_SelectedIndex As Integer
    Private m_SelectedClinicStatisticsVM As ClinicStatistics
    Private m_IsMasterCalendarLinkEnabled As Boolean = False
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_LocalAgencies As ObservableCollection(Of LocalAgencyVM)

    ''' <summary>
    ''' Full detail model for the current selection. The background fetch in SelectedItem writes it
    ''' and OnEditClinic polls it; Nothing means nothing is selected or the fetch has not finished.
    ''' </summary>
    Private m_ClinicWithAllDetails As Tormevo.Model.Clinic
#End Region

#Region "Properties"
    Public Property ClinicStatistics As ClinicStatistics
        Set(value As ClinicStatistics)
            m_ClinicStatistics = value

            RaisePropertyChanged("ClinicStatistics")
        End Set
        Get
            Return m_ClinicStatistics
        End Get
    End Property

    Public Property ClinicID() As Integer?
        Set(ByVal value As Integer?)
            m_ClinicID = value
            RaisePropertyChanged("ClinicID")
        End Set
        Get
            Return m_ClinicID
        End Get
    End Property

    Public Property ClinicName() As String
        Set(ByVal value As String)
            m_ClinicName = value
            RaisePropertyChanged("ClinicName")
        End Set
        Get
            Return m_ClinicName
        End Get
    End Property

    Public Property AlternateId() As String
        Set(ByVal value As String)
            m_AlternateId = value
            RaisePropertyChanged("AlternateId")
        End Set
        Get
            Return m_AlternateId
        End Get
    End Property

    Public Property SelectedLocalAgency() As LocalAgencyVM
        Set(ByVal value As LocalAgencyVM)
            m_SelectedLocalAgency = value
            RaisePropertyChanged("SelectedLocalAgency")
        End Set
        Get
            Return m_SelectedLocalAgency
        End Get
    End Property

    Public ReadOnly Property LocalAgencies As ObservableCollection(Of LocalAgencyVM)
        Get
            Return m_LocalAgencies
        End Get
    End Property


    Public Property SearchResults() As ObservableCollection(Of ClinicSearchResultVM)
        Set(ByVal value As ObservableCollection(Of ClinicSearchResultVM))
            m_SearchResults = value
            RaisePropertyChanged("SearchResults")
        End Set
        Get
            Return m_SearchResults
        End Get
    End Property

    Public Property SelectedItem() As ClinicSearchResultVM
        Set(ByVal value As ClinicSearchResultVM)
            ' Stored first so the stale check inside the background task compares against the
            ' newest selection.
            m_SelectedItem = value

            If m_SelectedItem IsNot Nothing Then
                ' Cleared before the fetch so OnEditClinic and the detail-dependent commands treat
                ' the clinic as not loaded until the new details arrive.
                m_ClinicWithAllDetails = Nothing
                m_SelectedClinicVM = Nothing
                ' Captured in a local so the lambda keeps the item that was asked for, even if the
                ' selection changes while the fetch runs.
                Dim requestedItem As ClinicSearchResultVM = m_SelectedItem
                StartAsynchronousTasksWithCallBack(New Action() {
                                                        Sub()
                                                            'get all details by making database call
                                                            Dim details As Tormevo.Model.Clinic = Tormevo.Model.Clinic.GetClinicDetailsByID(requestedItem.ID)
                                                            ' Selection changed during the fetch, so these
                                                            ' details are dropped. Example: select A, then B
                                                            ' before A's details arrive; A's task returns here
                                                            ' and only B's fetch writes the fields.
                                                            If requestedItem IsNot m_SelectedItem Then Return
                                                            m_ClinicWithAllDetails = details
                                                            ' Fields here are written directly, without change
                                                            ' notification, because this runs off the UI thread;
                                                            ' the callback announces them afterwards.
                                                            m_SelectedClinicVM = New CreateAndMaintainClinic(details, False, False)

                                                            ' IsMasterCalendarLinkEnabled
                                                            If Not AppUser.LocationContext = LocationContext.Clinic Then
                                                                'if not in clinic mode then disable the link 
                                                                m_IsMasterCalendarLinkEnabled = False
                                                            ElseIf requestedItem.ID = AppUser.SelectedClinicLocation.ID AndAlso
                                                                Not AppUser.SelectedClinicLocation.IsInactive Then
                                                                'if the selected clinic is logged in clinic and if it is active
                                                                m_IsMasterCalendarLinkEnabled = True
                                                            Else
                                                                ' Reached in clinic context when the selected result
                                                                ' is a different clinic than the logged-in one, or
                                                                ' the logged-in clinic is inactive.
                                                                m_IsMasterCalendarLinkEnabled = False
                                                            End If
                                                        End Sub},
                                                   New Action(
                                                       Sub()
                                                           ' Raises all three changes together once the
                                                           ' background work is done, so bound controls and
                                                           ' command states refresh in one step.
                                                           Me.RaisePropertyChanged("SelectedItem", "SelectedClinicVM", "IsMasterCalendarLinkEnabled")
                                                       End Sub)
                                                   )
            Else
                ' With no selection, the detail state is cleared and SelectedClinicVM is set
                ' through its property so the commands that depend on it re-evaluate.
                m_ClinicWithAllDetails = Nothing
                Me.SelectedClinicVM = Nothing
            End If

            ' Raised at once for the new selection; the detail-dependent properties follow later
            ' from the callback.
            Me.RaisePropertyChanged("SelectedItem")

        End Set
        Get
            Return m_SelectedItem
        End Get
    End Property

    Public Property SelectedClinicVM As CreateAndMaintainClinic
        Set(value As CreateAndMaintainClinic)
            m_SelectedClinicVM = value
            Me.RaisePropertyChanged("SelectedClinicVM")
        End Set
        Get
            Return m_SelectedClinicVM
        End Get
    End Property

    Public Property NoResultMessage() As String
        Set(ByVal value As String)
            m_NoResultMessage = value
            RaisePropertyChanged("NoResultMessage")
        End Set
        Get
            Return m_NoResultMessage
        End Get
    End Property

    Public Property IsSearchResultsVisible() As Boolean
        Set(ByVal value As Boolean)
            m_IsSearchResultsVisible = value
            RaisePropertyChanged("IsSearchResultsVisible")
        End Set
        Get
            Return m_IsSearchResultsVisible
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other properties, changes to this one are not announced.
    ''' </summary>
    Public Property SelectedIndex() As Integer
        Set(ByVal value As Integer)
            m_SelectedIndex = value
        End Set
        Get
            Return m_SelectedIndex
        End Get
    End Property

    Public Property AllClinicStatistics As List(Of ClinicStatistics)


    Public Property IsMasterCalendarLinkEnabled As Boolean
        Set(ByVal value As Boolean)
            m_IsMasterCalendarLinkEnabled = value
            RaisePropertyChanged("IsMasterCalendarLinkEnabled")
        End Set
        Get
            Return m_IsMasterCalendarLinkEnabled
        End Get
    End Property

    ''' <summary>
    ''' The getter always returns False, so the page reports itself editable whatever value the
    ''' setter passes to the base class.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Derived from SearchResults and without a setter, so OnExecuteSearchThread raises its change
    ''' explicitly.
    ''' </summary>
    Public ReadOnly Property ResultsCount As Integer
        Get
            If SearchResults IsNot Nothing Then Return SearchResults.Count
            Return 0
        End Get
    End Property

#End Region

#Region "Commands"
    ''' <summary>
    ''' Each read builds a new RelayCommand. The CanExecute predicate checks current security each
    ''' time it is evaluated.
    ''' </summary>
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSearch),
                                    Function() SecurityManager.HasAccess(SecurableItems.ClinicCRUD, True))
        End Get
    End Property

    Public ReadOnly Property AddClinicCommand As ICommand
        Get
            ' Adding is unavailable in clinic location context regardless of the user's update
            ' rights.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnAddClinic),
                                     Function() ((AppUser.LocationContext <> Model.LocationContext.Clinic) AndAlso (SecurityManager.HasUpdateAccess(SecurableItems.AddClinic, True))))
        End Get
    End Property
    Public ReadOnly Property EditCommand As ICommand
        Get
            ' Editing is gated on the AddClinic securable, not on ClinicCRUD.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditClinic), Function() SecurityManager.HasAccess(SecurableItems.AddClinic, True))

        End Get
    End Property
    Public ReadOnly Property ViewDetailStatisticsCommand As ICommand
        Get
            ' Enabled only after the background detail fetch has produced SelectedClinicVM.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnViewDetailedStatistics), Function() SelectedClinicVM IsNot Nothing AndAlso SecurityManager.HasAccess(SecurableItems.ClinicCRUD, True))
        End Get
    End Property

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnClear))
        End Get
    End Property
    Public ReadOnly Property SearchResultsDoubleClickCommand As ICommand
        Get
            ' Same action and gate as EditCommand, so a double-click on a result behaves like the
            ' edit button.
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditClinic), Function() SecurityManager.HasAccess(SecurableItems.AddClinic, True))
        End Get
    End Property
    Public ReadOnly Property PageLoadCommand As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnPageLoad))
        End Get
    End Property
    Public ReadOnly Property OpenClinicMasterCalendar As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnOpenClinicMasterCalendar), Function() SelectedClinicVM IsNot Nothing AndAlso SecurityManager.HasAccess(SecurableItems.MaintainStaffSchedule, True))
        End Get
    End Property
    Public ReadOnly Property ManageStaffTraining As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnManageStaffTraining), Function() SelectedClinicVM IsNot Nothing AndAlso SecurityManager.HasAccess(SecurableItems.MaintainStaffTraining, True))
        End Get
    End Property
#End Region

#Region "Methods"

    Private Sub OnSearch(ByVal param As Object)
        ExecuteSearchAndDisplayResultsCount()
    End Sub
    ''' <summary>
    ''' Posts a status message only when the search found no rows; the first branch is empty, so a
    ''' successful search posts nothing.
    ''' </summary>
    Private Sub DisplayResultsCount()
        'Display the records found with appropriate message
        'This should be a callback procedure

        If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
        Else
            PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If

    End Sub

    ''' <summary>
    ''' Executes the search call and displays the results
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExecuteSearch()
        ' Used for reloads: there is no callback, so no status message is posted. IsPageLoading is
        ' cleared inside OnExecuteSearchThread.
        IsPageLoading = True
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnExecuteSearchThread, Nothing)})
    End Sub

    ''' <summary>
    ''' Executes the search call and displays the results
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExecuteSearchAndDisplayResultsCount()
        ' The dispatcher Invoke inside OnExecuteSearchThread waits until SearchResults is
        ' assigned. The results are therefore in place when the background action returns and
        ' DisplayResultsCount checks them.
        IsPageLoading = True
        StartAsynchronousTasksWithCallBack(New Action() {Sub()
                                                             OnExecuteSearchThread(Nothing)
                                                         End Sub},
                                           Sub() DisplayResultsCount())
    End Sub

    Private Sub OnExecuteSearchThread(ByVal obj As Object)
        ' Runs on a background task. Cleared before the query so a previous no-results message
        ' does not linger during the new search.
        NoResultMessage = String.Empty

        'Get the search results from the server.
        m_ModelSearchResults = Tormevo.Model.Clinic.GetClinicBasicInfoByCriteria(ClinicName, ClinicID, AlternateId, If(SelectedLocalAgency IsNot Nothing, SelectedLocalAgency.ID, 0), SecurableItems.ClinicCRUD)
        ' The query above sends 0 as the agency when none is selected. Invoke moves result
        ' handling onto the UI thread and blocks until it is done, because bound collections and
        ' properties must change there.
        Shell.UIDispatcher.Invoke(Sub()
                                      If m_ModelSearchResults IsNot Nothing AndAlso m_ModelSearchResults.Count > 0 Then
                                          'Build the search result view model objects
                                          Me.SearchResults = New ObservableCollection(Of ClinicSearchResultVM)(m_ModelSearchResults.ConvertAll(Function(Item) New ClinicSearchResultVM(Item)))
                                      Else
                                          ' An empty collection rather than Nothing keeps
                                          ' ResultsCount at 0 and leaves the grid bound to a real
                                          ' list.
                                          Me.SearchResults = New ObservableCollection(Of ClinicSearchResultVM)
                                          NoResultMessage = StringTable.FamilySearch.NoResultsFound
                                      End If


                                      ' Cleared on the UI thread for both search paths, after the
                                      ' results or the no-results message are set.
                                      IsPageLoading = False
                                      Me.RaisePropertyChanged("ModelSearchResults", "ResultsCount")
                                  End Sub)
    End Sub

    Private Sub OnAddClinic(ByVal param As Object)
        ' Publishes only the view name, with no view model payload, unlike the edit path.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("CreateAndMaintainClinic")
    End Sub

    Private Sub OnEditClinic(ByVal param As Object)
        'Need to get the full details of the clinic
        If m_SelectedItem Is Nothing Then Exit Sub

        Dim selecteClinic As CreateAndMaintainClinic = Nothing

        StartAsynchronousTasksWithCallBack(
                New Action() {Sub()
                                  ' If the fetch started by SelectedItem has not finished, this
                                  ' background task loops until that fetch writes
                                  ' m_ClinicWithAllDetails or about two minutes pass. The
                                  ' stopwatch is paused and resumed around each check. If the wait
                                  ' runs out, the view model is built from a Nothing model.
                                  If m_ClinicWithAllDetails Is Nothing Then
                                      Dim endLoop As Stopwatch = New Stopwatch()
                                      endLoop.Start()

                                      While m_ClinicWithAllDetails Is Nothing
                                          endLoop.Stop()
                                          If (endLoop.Elapsed.TotalMinutes > 2) Then
                                              Exit While 'in case data is null
                                          End If
                                          endLoop.Start()
                                      End While
                                      selecteClinic = New CreateAndMaintainClinic(m_ClinicWithAllDetails, False, False)
                                  Else
                                      ' Details already cached from the selection, so the editor
                                      ' is built without waiting.
                                      selecteClinic = New CreateAndMaintainClinic(m_ClinicWithAllDetails, False, False)
                                  End If

                              End Sub},
                New Action(Sub()
                               ' Runs after the background task, so selecteClinic has been
                               ' assigned by the time it is sent with the navigation.
                               EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "CreateAndMaintainClinic", .ViewModel = selecteClinic})
                           End Sub))

    End Sub

    Private Sub OnViewDetailedStatistics(ByVal param As Object)
        ' Statistics are built from the model inside the loaded detail view model, so nothing
        ' happens until the detail fetch has finished.
        If SelectedClinicVM IsNot Nothing Then
            'Need to fetch clinic statistics
            Dim clinicStats As New ClinicStatistics(SelectedClinicVM.ClinicModel)
            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "ClinicStatistics", .ViewModel = clinicStats})
        End If
    End Sub

    Private Sub OnClear(ByVal ClearSearchobj As Object)
        ClinicName = String.Empty
        ' ClinicID is nullable, so Nothing removes the ID filter rather than searching for 0.
        ClinicID = Nothing
        AlternateId = Nothing
        SelectedLocalAgency = Nothing
    End Sub

    Private Sub OnPageLoad(e As Object)
        ' Reruns the search only when results were already shown, refreshing them when the page
        ' loads again. A page with no previous results stays empty.
        If SearchResults IsNot Nothing AndAlso SearchResults.Count > 0 Then
            ExecuteSearch()
        End If
    End Sub

    Private Sub OnManageStaffTraining(ByVal Param As Object)
        If SelectedItem IsNot Nothing Then
            ' Loads the clinic again by ID on the calling thread, independent of the cached detail
            ' model used by the edit path.
            Dim selectClinic As ClinicVM = New ClinicVM(Tormevo.Model.Clinic.GetClinicByID(SelectedItem.ID))


            Dim staffTrainingVM As ManageStaffTraining = New ManageStaffTraining(selectClinic, False)

            EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload() With {.View = "ManageStaffTraining", .ViewModel = staffTrainingVM})

        End If
    End Sub

    Private Sub OnOpenClinicMasterCalendar(ByVal Param As Object)
        ' Publishes only the view name; no clinic is passed with the navigation.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("ClinicMasterCalendar")
    End Sub


#End Region

#Region "IHelpLink Implementation"

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand

        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnCancel))
        End Get
    End Property

    Private Sub OnCancel(ByVal e As Object)

        ' Navigates back with no payload.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region

End Class
