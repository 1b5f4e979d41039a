' Backs a vendor folder screen. It shows the current vendor's event history for a date range and
' event type, along with its alerts, sanction points, a count of unique participants served and a
' comment thread, and it turns button clicks into navigation events or detail popups. The
' constructor queues Initialize, which copies the vendor from VendorShell and seeds the one-year
' range and other panels while m_IsInitializing is raised, then loads history once. After that,
' each change to StartDate, EndDate or SelectedEventType refetches history through
' UpdateVendorHistory, which also wires each loaded row's click events to the popup handlers.
' Navigation is done by publishing events on EventAggregatorservice.EventService, either with a
' view name or with a payload that carries a prebuilt view model.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework
Imports Tormevo.Model

''' <summary>
''' Setters call RaisePropertyChanged with the property name typed as a string, so renaming a
''' property means changing that literal too, or bound views stop refreshing. Many vendor reads go
''' through VendorShell.CurrentVendor directly, while the cached m_SelectedVendor supplies the ID
''' for the queries that Initialize and the lazy getters run.
''' </summary>
Public Class VendorFolder
    Inherits ViewModelBase

    Private m_AlertsFlowVM As VendorAlertsFlow
    Private m_ShowPopup As Boolean
    Private m_AlertsList As ObservableCollection(Of Alert)

    ''' <summary>
    ''' Starts as an empty Vendor instead of Nothing, so members that read it before Initialize
    ''' finishes, such as the TotalCurrentSantionPoints getter, do not dereference Nothing.
    ''' Initialize replaces it with VendorShell.CurrentVendor.
    ''' </summary>
    Private m_SelectedVendor As New Model.Vendor

    Private m_VendorEvents As ObservableCollection(Of VendorEvent)
    Private m_SelectedVendorEvent As VendorEvent

    Private m_DockingPanelVM As DockingPanelVM

    ''' <summary>
    ''' Nullable bounds passed unchanged to GetVendorEventHistory; the two setters below keep the
    ''' start no later than the end whenever both have values.
    ''' </summary>
    Private m_StartDate As Date?
    Private m_EndDate As Date?

    Private m_ShowMenu As Boolean = False

    ''' <summary>
    ''' Filled once by the AvailableEventTypes getter and reused on every later read.
    ''' </summary>
    Private m_VendorEventTypes As ThreadSafeObservableCollection(Of String)
    Private m_SelectedEventType As String

    ''' <summary>
    ''' Nothing means not loaded yet; the getter fills it on demand when sanction points are enabled
    ''' in SystemConfiguration.
    ''' </summary>
    Private m_TotalCurrentSantionPoints As Integer?

    ''' <summary>
    ''' Raw value, seeded from the vendor's IsHighRisk in Initialize; the getter masks it with a
    ''' permission check before the view sees it.
    ''' </summary>
    Private m_AllowRemoveHighRisk As Boolean

    Private m_VendorViolationDetailPopup As VendorViolationDetail
    Private m_VendorAuthorizationDetailPopup As AuthorizationDetail
    Private m_VendorCommunicationStatusUpdate As VendorCommunicationStatusUpdate
    Private m_CommunicationIndividualPopup As VendorCommunicationIndividualPopup
    Private m_RiskReasonPopup As RiskReasonPopup
    Private m_VendorToVendorRiskAnalysisPopup As VendorToVendorRiskAnalysisPopup

    Private m_UniqueParticipantsServed As String
    Private m_UniqueParticipantsServedVisibility As Boolean = False

    Private m_IsCurrentlyRunning As Boolean

    Private m_VendorApplicationAuthorizationPopup As VendorApplicationAuthorizationPopup

    ''' <summary>
    ''' While True, UpdateVendorHistory returns without querying. This lets Initialize set EndDate
    ''' and StartDate, whose setters both call it, and still load history only once at its end.
    ''' </summary>
    Private m_IsInitializing As Boolean
    ''' <summary>
    ''' Built either in Initialize, with the hide-button handler attached, or lazily by the
    ''' ThreadedCommentsVM getter.
    ''' </summary>
    Private m_ThreadedCommentsVM As ThreadedComments

    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set
            m_StartDate = Value

            ' When an end exists, a start after it is pulled back to the end, so picking a start
            ' two days past the end leaves a one-day range on the end date. A cleared start
            ' compares as Nothing, which If treats as false, so it stays cleared and history is
            ' refetched with an open start.
            If m_EndDate.HasValue Then
                If m_StartDate > m_EndDate Then
                    m_StartDate = m_EndDate
                End If
                Call UpdateVendorHistory()
            End If

            ' With both bounds cleared, history is refetched unbounded. A start set while the end
            ' is still Nothing triggers no refetch from this setter.
            If (Not m_EndDate.HasValue) AndAlso (Not m_StartDate.HasValue) Then
                Call UpdateVendorHistory()
            End If

            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set
            ' Future end dates are cut to today first; a Nothing value compares as Nothing and
            ' passes through unchanged.
            If Value > Date.Today.Date Then
                Value = Date.Today.Date

            End If
            m_EndDate = Value
            ' The start clamp runs after the today clamp, so an end below the start is raised to
            ' the start even when that start lies after today. As in StartDate, refetching happens
            ' when a start exists or both bounds are empty, not when only the end is set.
            If m_StartDate.HasValue Then
                If m_EndDate < m_StartDate Then
                    m_EndDate = m_StartDate
                End If
                Call UpdateVendorHistory()
            End If

            If (Not m_EndDate.HasValue) AndAlso (Not m_StartDate.HasValue) Then
                Call UpdateVendorHistory()
            End If
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    Public ReadOnly Property IsCheckListEnabled As Boolean
        Get
            ' True when the current authorization's status ID is 3 or the vendor is reauthorizing.
            ' It is read from VendorShell on each access and never announced, so the view sees a
            ' change only when its binding re-reads it.
            If VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = 3 _
                OrElse VendorShell.CurrentVendor.IsReAuthorizing Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Property ShowMenu() As Boolean
        Get
            Return m_ShowMenu
        End Get
        Set(ByVal value As Boolean)
            m_ShowMenu = value
            RaisePropertyChanged("ShowMenu")
        End Set
    End Property

    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property AlertsFlowVM As VendorAlertsFlow
        Get
            Return m_AlertsFlowVM
        End Get
        Set(value As VendorAlertsFlow)
            m_AlertsFlowVM = value
            RaisePropertyChanged("AlertsFlowVM")
        End Set
    End Property

    Public Property AlertsList As ObservableCollection(Of Alert)
        Get
            ' Created on first read, so PopulateAlerts can Clear and Add without a null check and
            ' bindings always get a collection.
            If m_AlertsList Is Nothing Then
                m_AlertsList = New ObservableCollection(Of Alert)
            End If
            Return m_AlertsList
        End Get
        Set(value As ObservableCollection(Of Alert))
            m_AlertsList = value
            RaisePropertyChanged("AlertsList")
        End Set
    End Property


    Public Property VendorEvents As ObservableCollection(Of VendorEvent)
        Get
            Return m_VendorEvents
        End Get
        Set(value As ObservableCollection(Of VendorEvent))
            m_VendorEvents = value
            RaisePropertyChanged("VendorEvents")
        End Set
    End Property

    ''' <summary>
    ''' Builds a new collection from the current rows ordered by EventDate rather than sorting in
    ''' place, so one PropertyChanged refreshes the grid. The rows are the same VendorEvent objects,
    ''' so the click handlers attached in UpdateVendorHistory stay attached. LINQ ordering is
    ''' stable, so rows with equal dates keep their present relative order.
    ''' </summary>
    Public Sub SortGrid(ByVal Ascending As Boolean)


        If Ascending Then
            Me.VendorEvents = New ObservableCollection(Of VendorEvent)(From E In Me.VendorEvents Order By E.EventDate)
        Else
            Me.VendorEvents = New ObservableCollection(Of VendorEvent)(From E In Me.VendorEvents Order By E.EventDate Descending)
        End If

    End Sub

    Public Property SelectedVendorEvent As VendorEvent
        Get
            Return m_SelectedVendorEvent
        End Get
        Set(value As VendorEvent)
            m_SelectedVendorEvent = value
            RaisePropertyChanged("SelectedVendorEvent")
        End Set
    End Property


    Public ReadOnly Property Status As String
        Get
            ' Reads through VendorShell on each access, so it follows the shell's current vendor
            ' rather than m_SelectedVendor.
            Return VendorShell.CurrentVendor.CurrentVendorAuthorization.VendorAuthorizationStatus.Name
        End Get
    End Property

    Public ReadOnly Property HasInvestigationPermission As Boolean
        Get
            ' Access check for code 23000. Without it, Note, UpdatePayee and InventorySurvey are
            ' removed both from the event type list and from loaded history, so those two filters
            ' must name the same types.
            Return SecurityManager.HasAccess(23000, True)
        End Get
    End Property


    Public Property AvailableEventTypes As ThreadSafeObservableCollection(Of String)
        Set(value As ThreadSafeObservableCollection(Of String))
        End Set
        Get
            ' Built once and cached, so a permission change after the first read does not alter
            ' the list. "All" is inserted first, and UpdateVendorHistory treats it as no type
            ' filter.
            If m_VendorEventTypes Is Nothing Then
                Dim l_VendorEventTypes As List(Of String) = Model.VendorEvent.VendorEventTypesAsStrings
                If Not HasInvestigationPermission Then
                    l_VendorEventTypes = l_VendorEventTypes.Where(Function(_Item) _Item <> VendorEventType.Note.StringValue() And
                        _Item <> VendorEventType.UpdatePayee.StringValue() And
                        _Item <> VendorEventType.InventorySurvey.StringValue()).ToList()
                End If

                m_VendorEventTypes = New ThreadSafeObservableCollection(Of String)
                m_VendorEventTypes.Add("All")
                For Each l_VendorEventType As String In l_VendorEventTypes
                    m_VendorEventTypes.Add(l_VendorEventType)
                Next
            End If
            Return m_VendorEventTypes
        End Get
    End Property

    Public Property SelectedEventType As String
        Get
            Return m_SelectedEventType
        End Get
        Set(value As String)
            ' Every assignment refetches, even of the same value. A string that matches none of
            ' the cases in UpdateVendorHistory leaves the result Nothing and the grid empty.
            m_SelectedEventType = value
            UpdateVendorHistory()
            RaisePropertyChanged("SelectedEventType")
        End Set
    End Property

    Public Property TotalCurrentSantionPoints As Integer?
        Get
            ' Loads only when nothing is cached and sanction points are enabled; when the setting
            ' is off it stays Nothing. Assigning Nothing forces a reload on the next read when the
            ' setting is on.
            If Not m_TotalCurrentSantionPoints.HasValue AndAlso
            SystemConfiguration.Current.IsSanctionPoints Then
                m_TotalCurrentSantionPoints =
                    Model.VendorViolation.GetTotalCurrentSantionPoints(m_SelectedVendor.ID)
            End If
            Return m_TotalCurrentSantionPoints
        End Get
        Set(value As Integer?)
            m_TotalCurrentSantionPoints = value
            RaisePropertyChanged("TotalCurrentSantionPoints")
        End Set
    End Property


    ''' <summary>
    ''' USed to bind the visibility of the remove high risk checkbox to the permissions being there
    ''' </summary>
    Public Property AllowRemoveHighRisk As Boolean
        Get
            ' Returns False for users lacking access code 20090 whatever was stored, so the
            ' checkbox stays hidden even for a high-risk vendor.
            If Not SecurityManager.HasAccess(20090, True) Then
                Return False
            End If
            Return m_AllowRemoveHighRisk
        End Get
        Set(value As Boolean)
            m_AllowRemoveHighRisk = value
            RaisePropertyChanged("AllowRemoveHighRisk")
        End Set
    End Property

    ''' <summary>
    ''' Used to bind the visibility of the total current sanction points to a system setting of if the setting for the system exists and is enabled
    ''' </summary>
    Public ReadOnly Property TotalCurrentSantionPointsVisibility As Visibility
        Get
            ' Hidden rather than Collapsed, so the element keeps its layout space when sanction
            ' points are off. It is evaluated on each read and raises no change notification.
            If SystemConfiguration.Current.IsSanctionPoints Then
                Return Visibility.Visible
            End If
            Return Visibility.Hidden
        End Get
    End Property

    ''' <summary>
    ''' Each popup property holds a fresh view model per click. The handlers below first assign a
    ''' new instance, which raises the change so the view binds to it, and then set that instance's
    ''' ShowPopup.
    ''' </summary>
    Public Property VendorViolationDetailPopup() As VendorViolationDetail
        Get
            Return m_VendorViolationDetailPopup
        End Get
        Set(value As VendorViolationDetail)
            m_VendorViolationDetailPopup = value
            RaisePropertyChanged("VendorViolationDetailPopup")
        End Set
    End Property

    Public Property VendorAuthorizationDetailPopup() As AuthorizationDetail
        Get
            Return m_VendorAuthorizationDetailPopup
        End Get
        Set(value As AuthorizationDetail)
            m_VendorAuthorizationDetailPopup = value
            RaisePropertyChanged("VendorAuthorizationDetailPopup")
        End Set
    End Property

    Public Property VendorCommunicationStatusUpdate() As VendorCommunicationStatusUpdate
        Get
            Return m_VendorCommunicationStatusUpdate
        End Get
        Set(value As VendorCommunicationStatusUpdate)
            m_VendorCommunicationStatusUpdate = value
            RaisePropertyChanged("VendorCommunicationStatusUpdate")
        End Set
    End Property

    Public Property CommunicationIndividualPopup() As VendorCommunicationIndividualPopup
        Get
            Return m_CommunicationIndividualPopup
        End Get
        Set(value As VendorCommunicationIndividualPopup)
            m_CommunicationIndividualPopup = value
            RaisePropertyChanged("CommunicationIndividualPopup")
        End Set
    End Property

    Public Property RiskReasonPopup() As RiskReasonPopup
        Get
            Return m_RiskReasonPopup
        End Get
        Set(value As RiskReasonPopup)
            m_RiskReasonPopup = value
            RaisePropertyChanged("RiskReasonPopup")
        End Set
    End Property

    Public Property VendorToVendorRiskAnalysisPopup() As VendorToVendorRiskAnalysisPopup
        Get
            Return m_VendorToVendorRiskAnalysisPopup
        End Get
        Set(value As VendorToVendorRiskAnalysisPopup)
            m_VendorToVendorRiskAnalysisPopup = value
            RaisePropertyChanged("VendorToVendorRiskAnalysisPopup")
        End Set
    End Property


    Public Property DockingPanelVM As DockingPanelVM
        Get
            Return m_DockingPanelVM
        End Get
        Set(value As DockingPanelVM)
            ' Initialize assigns the field directly and this setter raises no change, so a view
            ' sees only a value that is present when its binding reads the property.
            m_DockingPanelVM = value
        End Set
    End Property


    ''' <summary>
    ''' Kept as a string so it can show the "Calculating..." placeholder until the background count
    ''' replaces it with the number.
    ''' </summary>
    Public Property UniqueParticipantsServed() As String
        Get
            Return m_UniqueParticipantsServed
        End Get
        Set(ByVal value As String)
            m_UniqueParticipantsServed = value
            RaisePropertyChanged("UniqueParticipantsServed")
        End Set
    End Property

    Public Property UniqueParticipantsServedVisibility() As Boolean
        Get
            Return m_UniqueParticipantsServedVisibility
        End Get
        Set(ByVal value As Boolean)
            m_UniqueParticipantsServedVisibility = value
            RaisePropertyChanged("UniqueParticipantsServedVisibility")
        End Set
    End Property

    Public Property IsCurrentlyRunning() As Boolean
        Get
            Return m_IsCurrentlyRunning
        End Get
        Private Set(ByVal value As Boolean)
            ' True from just before the background participant count is queued until its
            ' completion callback; only this class can change it.
            m_IsCurrentlyRunning = value
            RaisePropertyChanged("IsCurrentlyRunning")
        End Set
    End Property

    ''' <summary>The folder's left panel (VendorShell.AuthorizationNavigationBar): each item opens its page.</summary>
    Public ReadOnly Property NavigationBar As VendorAuthorizationNavigationBarGroupVM
        Get
            Return VendorShell.AuthorizationNavigationBar
        End Get
    End Property

    Public Property VendorApplicationAuthorizationPopup As VendorApplicationAuthorizationPopup
        Get
            Return m_VendorApplicationAuthorizationPopup
        End Get
        Set(ByVal value As VendorApplicationAuthorizationPopup)
            ' Reassigning the same instance is ignored, which avoids a redundant change
            ' notification.
            If value Is m_VendorApplicationAuthorizationPopup Then Return
            m_VendorApplicationAuthorizationPopup = value
            RaisePropertyChanged("VendorApplicationAuthorizationPopup")
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' IsPageLoading stays True until Initialize ends. Because Initialize is handed to
        ' StartAsynchronousTasks, the constructor returns before vendor data loads, and reads made
        ' in between see the empty m_SelectedVendor and a Nothing VendorEvents.
        Me.IsPageLoading = True
        StartAsynchronousTasks(New Action() {
            AddressOf Initialize
        })

        HelpLink = Help.Vendor_Folder
    End Sub


    Private Sub Initialize()
        ' Without a current vendor there is nothing to show, so it navigates to vendor search with
        ' a new search view model and stops.
        If IsNothing(VendorShell.CurrentVendor) Then
            Dim l_vm As New Clinic.ViewModel.VendorSearch
            EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateEvent).Publish(New Clinic.ViewModel.Events.NavMgrNavigationPayload With {.View = "VendorSearch", .ViewModel = l_vm})
            Return
        End If

        m_SelectedVendor = VendorShell.CurrentVendor
        m_DockingPanelVM = New DockingPanelVM
        ' Set through the field so the SelectedEventType setter, which would refetch, is bypassed;
        ' the grid starts on "All".
        m_SelectedEventType = "All"

        m_IsInitializing = True

        ' Seeds the raw value; the getter still applies its permission check.
        AllowRemoveHighRisk = m_SelectedVendor.IsHighRisk

        ' The alerts popup opens only when the vendor has alerts; closing it reloads AlertsList
        ' through OnPopupClosed and PopulateAlerts.
        AlertsFlowVM = New VendorAlertsFlow(m_SelectedVendor.ID)
        If AlertsFlowVM.AlertsList.Count > 0 Then
            AddHandler AlertsFlowVM.PopupClosed, AddressOf OnPopupClosed
            AlertsFlowVM.ShowPopup = True
        End If

        'the start and end date should encompass 1 year of information the end date is today and the start date is a year from that.
        EndDate = TormevoDate.Today.Date
        ' EndDate is set first, so the StartDate setter clamps against a known end, and a start
        ' one year back is never after it. m_IsInitializing keeps both setters from fetching.
        StartDate = DateAdd(DateInterval.Year, -1, TormevoDate.Today.Date)

        ' The null-conditional yields a nullable Boolean, and Nothing counts as false, so this
        ' block is skipped when either the vendor or its thread ID is missing. Only this path
        ' attaches HideButtonClicked, whose handler saves the thread.
        If m_SelectedVendor?.CommentThreadID.HasValue Then
            m_ThreadedCommentsVM = New ThreadedComments(New CommentThread With {.ID = m_SelectedVendor.CommentThreadID.Value})
            AddHandler m_ThreadedCommentsVM.HideButtonClicked, AddressOf NotifyThreadedHideButtonClicked
            AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
            AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
            AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated

            RaisePropertyChanged("ThreadedCommentsVM")
        End If

        ' Loads the points eagerly here, so the lazy getter normally finds a cached value.
        If SystemConfiguration.Current.IsSanctionPoints Then
            TotalCurrentSantionPoints =
                Model.VendorViolation.GetTotalCurrentSantionPoints(m_SelectedVendor.ID)
        End If

        ' The placeholder and busy flag are set before the count is queued;
        ' DoneCountingUniqueParticipants clears the flag and re-raises the text once the count
        ' finishes.
        UniqueParticipantsServed = "Calculating..."
        Me.IsCurrentlyRunning = True
        UniqueParticipantsServedVisibility = True
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub() CountUniqueParticipants()
        }, AddressOf DoneCountingUniqueParticipants)

        ' Lowered before the single load, so UpdateVendorHistory actually runs with the "All" type
        ' and the one-year range set above.
        m_IsInitializing = False

        UpdateVendorHistory()
        Me.IsPageLoading = False
    End Sub

    Public Sub OnPageLoaded()
    End Sub

    Private Sub CountUniqueParticipants()
        ' Runs as a background task; the count from the model replaces the placeholder as text.
        UniqueParticipantsServed = Model.Vendor.GetUniqueParticipantsServed(m_SelectedVendor.ID).ToString()
    End Sub

    Private Sub DoneCountingUniqueParticipants()
        Me.IsCurrentlyRunning = False

        ' Raised again from the completion callback so the view picks up the finished value.
        RaisePropertyChanged("UniqueParticipantsServed")
    End Sub

    Public ReadOnly Property CheckListCommand As ICommand
        Get
            ' Each command property returns a new RelayCommand on every read; nothing is cached,
            ' so a binding keeps whichever instance it read.
            Return New RelayCommand(AddressOf OnCheckListCommand)
        End Get
    End Property

    Public ReadOnly Property ApplicationInfoCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnApplicationInfo)
        End Get
    End Property

    Public ReadOnly Property BackClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBackClicked)
        End Get
    End Property
    Public ReadOnly Property HideMenuCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnHideMenu)
        End Get
    End Property

    Public ReadOnly Property ReauthorizationCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnReauthorizationClicked)
        End Get
    End Property

    Public ReadOnly Property AppealCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAppealCommand)
        End Get
    End Property

    Public ReadOnly Property DisqualifyCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDisqualifyCommand)
        End Get
    End Property

    Public ReadOnly Property AlertManagementCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAlertManagementCommand)
        End Get
    End Property

    Public ReadOnly Property EducationalBuyCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnEducationalBuyCommand)
        End Get
    End Property
    Public ReadOnly Property PriceSurveysCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPriceSurveysCommand)
        End Get
    End Property

    Private Sub OnBackClicked(param As Object)
        ' Publishes the back event with no payload; OnCancel below does the same.
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Public ReadOnly Property MonitoringVisitCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMonitoringVisitCommand)
        End Get
    End Property

    Public ReadOnly Property NotifyVendor As ICommand
        Get
            Return New RelayCommand(AddressOf OnNotifyVendor)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnNotifyVendor(param As Object)
        ' Only the vendor and the Individual template type are supplied; the ten other arguments
        ' are Nothing. The permission code 20085 is set on the popup before it is shown.
        CommunicationIndividualPopup = New VendorCommunicationIndividualPopup(VendorShell.CurrentVendor, CommunicationTemplateType.Individual, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        CommunicationIndividualPopup.AppPermissionCode = 20085
        CommunicationIndividualPopup.ShowPopup = True
        RaisePropertyChanged("CommunicationIndividualPopup")
    End Sub

    Public ReadOnly Property InventorySurveyCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnInventorySurveyCommand)
        End Get
    End Property

    Private Sub OnMonitoringVisitCommand(param As Object)
        ' Only one monitoring visit may be open at a time, so the user is told and no navigation
        ' happens.
        If VendorShell.CurrentVendor.HasExistingOpenMonitoringVisit Then
            ShowMessageBox("There is already an open monitoring visit. You cannot create a new one until that one has been closed.", "Monitoring Visit", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, True)
            Exit Sub
        End If
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateAndForwardBackEvent).Publish("VendorMonitoringVisit")
    End Sub

    Private Sub OnInventorySurveyCommand(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorInventorySurveyManagement")
    End Sub

    Public ReadOnly Property SearchResultsDoubleClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchResultsDoubleClick)
        End Get
    End Property

    Private Sub OnSearchResultsDoubleClick(ByVal e As Object)
        ' Navigates only when a row is selected and that row allows navigation; the command
        ' argument passes through to the row.
        If Me.SelectedVendorEvent IsNot Nothing AndAlso Me.SelectedVendorEvent.CanNavigate Then
            Me.SelectedVendorEvent.OnNavigate(e)
        End If
    End Sub

    Private Sub OnHideMenu(ByVal Param As Object)
        ShowMenu = False
    End Sub
    Private Sub UpdateVendorHistory()
        ' Runs only after Initialize. Each known type string maps to its enum value and is passed
        ' to GetVendorEventHistory with the current bounds, while "All" passes Nothing as the
        ' type. Rows are then filtered by permission, wrapped as VendorEvent, ordered newest first
        ' and given click handlers matching their type. A new event type needs its own Case here,
        ' or selecting it shows an empty grid.
        If Not m_IsInitializing Then

            Dim _VendorHistory As List(Of Model.VendorEvent) = Nothing

            Select Case m_SelectedEventType
                Case VendorEventType.Application.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Application, StartDate, EndDate)
                Case VendorEventType.Authorization.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Authorization, StartDate, EndDate)
                Case VendorEventType.BankingPaymentInfo.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.BankingPaymentInfo, StartDate, EndDate)
                Case VendorEventType.Communication.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Communication, StartDate, EndDate)
                Case VendorEventType.UpdatePayee.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.UpdatePayee, StartDate, EndDate)
                Case VendorEventType.Disqualification.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Disqualification, StartDate, EndDate)
                Case VendorEventType.InventorySurvey.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.InventorySurvey, StartDate, EndDate)
                Case VendorEventType.Monitoring.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Monitoring, StartDate, EndDate)
                Case VendorEventType.Note.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Note, StartDate, EndDate)
                Case VendorEventType.Purchase.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Purchase, StartDate, EndDate)
                Case VendorEventType.PurchaseDesignatedProduct.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.PurchaseDesignatedProduct, StartDate, EndDate)
                Case VendorEventType.Risk.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Risk, StartDate, EndDate)
                Case VendorEventType.Violation.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.Violation, StartDate, EndDate)
                Case VendorEventType.VendorContract.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.VendorContract, StartDate, EndDate)
                Case VendorEventType.CommunicationLog.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.CommunicationLog, StartDate, EndDate)
                Case VendorEventType.PriceSurveys.StringValue
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(VendorEventType.PriceSurveys, StartDate, EndDate)
                Case "All"
                    _VendorHistory = VendorShell.CurrentVendor.GetVendorEventHistory(Nothing, StartDate, EndDate)
            End Select

            ' A Nothing result (no matching case) and an empty result both fall to the Else
            ' branch, which yields an empty collection, never Nothing.
            If _VendorHistory IsNot Nothing AndAlso _VendorHistory.Count > 0 Then
                If Not HasInvestigationPermission Then
                    _VendorHistory = _VendorHistory.Where(Function(_Item) _Item.EventType <> VendorEventType.Note And
                        _Item.EventType <> VendorEventType.UpdatePayee And
                        _Item.EventType <> VendorEventType.InventorySurvey).ToList()
                End If
                ' Newest first by default; SortGrid can flip the order later. Each reload creates
                ' new VendorEvent objects, so handlers must be attached again in the loop below.
                VendorEvents = New ObservableCollection(Of VendorEvent)(_VendorHistory.ConvertAll(Function(V) New VendorEvent(V)).OrderByDescending(Function(E) E.EventDate))
                For Each l_Event As VendorEvent In VendorEvents
                    ' Handlers are chosen by type string. Authorization rows get both the
                    ' authorization-detail and termination-detail handlers, and types not listed
                    ' here get none.
                    If l_Event.EventTypeString = VendorEventType.Violation.StringValue Then
                        AddHandler l_Event.VendorViolationDetailClicked, AddressOf OnVendorViolationDetailClicked
                    ElseIf l_Event.EventTypeString = VendorEventType.Authorization.StringValue Then
                        AddHandler l_Event.VendorAuthorizationDetailClicked, AddressOf OnVendorAuthorizationDetailClicked
                        AddHandler l_Event.VendorTerminationDetailClicked, AddressOf OnVendorTerminationDetailClicked
                    ElseIf l_Event.EventTypeString = VendorEventType.Communication.StringValue Then
                        AddHandler l_Event.VendorCommunicationStatusClicked, AddressOf OnVendorCommunicationStatusClicked

                    ElseIf l_Event.EventTypeString = VendorEventType.Risk.StringValue Then
                        AddHandler l_Event.VendorToVendorRiskAnalysisClicked, AddressOf OnVendorToVendorRiskAnalysisClicked
                    End If
                Next
            Else
                VendorEvents = New ObservableCollection(Of VendorEvent)
            End If
        End If
    End Sub


    Private Sub OnPopupClosed()
        ' Reloads alerts after the alerts popup closes.
        PopulateAlerts()
    End Sub

    Private Sub OnCheckListCommand(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
    End Sub

    Private Sub OnApplicationInfo(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorApplication")
    End Sub

    Private Sub PopulateAlerts()
        Dim _loadList As New List(Of AlertVendor)
        _loadList = AlertVendor.GetActiveAlertsforVendor(m_SelectedVendor.ID)
        ' Clears and refills the existing collection instead of replacing it, so bindings to
        ' AlertsList keep the same instance; each AlertVendor is wrapped in a new Alert.
        AlertsList.Clear()
        For Each a In _loadList
            Dim alrt As New Alert(a)
            AlertsList.Add(alrt)
        Next
        RaisePropertyChanged("AlertsList")

    End Sub

    Private Sub OnAlertManagementCommand(param As Object)
    End Sub

    Private Sub OnDisqualifyCommand(param As Object)
        ' Unlike the string-only navigations, this passes a payload with a prebuilt view model
        ' built from the current vendor's ID.
        Dim l_vdmvm As New VendorDisqualificationManagement(VendorShell.CurrentVendor.ID, True)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish(New Clinic.ViewModel.Events.NavMgrNavigationPayload With {.View = "VendorDisqualificationManagement", .ViewModel = l_vdmvm})
    End Sub

    Private Sub OnEducationalBuyCommand(param As Object)

        ' Same payload style, built from the current vendor object.
        Dim l_ViewModel As New VendorFoodInstrumentGeneration(VendorShell.CurrentVendor, True)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish(New Clinic.ViewModel.Events.NavMgrNavigationPayload With {.View = "VendorFoodInstrumentGeneration", .ViewModel = l_ViewModel})

    End Sub

    Private Sub OnPriceSurveysCommand(value As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorPriceSurveys")

    End Sub

    Private Sub OnReauthorizationClicked(param As Object)
        ' Reauthorization is started only once; clicking again while it is underway just
        ' republishes the vendor and navigates.
        If Not VendorShell.CurrentVendor.IsReAuthorizing Then
            VendorShell.CurrentVendor.BeginReauthorization()
        End If


        Dim l_CurrentVendor As Model.Vendor = New Model.Vendor
        ' The vendor is refetched after BeginReauthorization and published through
        ' CurrentVendorChangedEvent before navigating, so listeners receive a copy that was read
        ' after that call.
        l_CurrentVendor = Model.Vendor.GetVendor(VendorShell.CurrentVendor.ID)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.Vendor.CurrentVendorChangedEvent).Publish(l_CurrentVendor)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
    End Sub

    Private Sub OnAppealCommand(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorAppeal")
    End Sub

    Private Sub OnVendorViolationDetailClicked(VendorViolationId As Integer)
        ' Loads the violation by the ID the row raised, wraps it in the violation view model and
        ' shows it in a new popup.
        Dim l_vendorViolation As Model.VendorViolation = Model.VendorViolation.GetVendorViolation(VendorViolationId)
        Dim l_vendorViolationVM As New ViewModel.VendorViolation(l_vendorViolation)
        Me.VendorViolationDetailPopup = New VendorViolationDetail(l_vendorViolationVM)
        Me.VendorViolationDetailPopup.ShowPopup = True
        AddHandler Me.VendorViolationDetailPopup.OkButtonPressed, AddressOf OnVendorViolationDetailsOkPressed
    End Sub

    Private Sub OnVendorCommunicationStatusClicked(VendorCommunicationID As Integer)
        Dim L_VendorCommunication As Model.VendorCommunication = Model.VendorCommunication.GetVendorCommunication(VendorCommunicationID)
        Me.VendorCommunicationStatusUpdate = New VendorCommunicationStatusUpdate(L_VendorCommunication)
        Me.VendorCommunicationStatusUpdate.ShowPopup = True
        ' Confirming the status update reloads history through
        ' OnVendorCommunicationStatusUpdateOkPressed, so the grid shows the new status.
        AddHandler Me.VendorCommunicationStatusUpdate.OkButtonPressed, AddressOf OnVendorCommunicationStatusUpdateOkPressed
    End Sub

    ''' <summary>
    ''' Maps the selected row's Status by lowercase prefix. "Denied" gives "Deny", "Withdrawn" gives
    ''' "Withdraw" and "Pending review" gives "Pending"; anything else, an empty status, or no
    ''' selection gives "Approval". It reads the grid's selected row rather than the clicked ID, so
    ''' it assumes the clicked row is the selected one.
    ''' </summary>
    Private Function GetVendorAuthorizationStatusString() As String
        Dim l_Result As String = Nothing
        If SelectedVendorEvent IsNot Nothing Then
            ' Concatenating with String.Empty turns a Nothing status into an empty string before
            ' ToLower is called.
            Dim l_Lower As String = (String.Empty & SelectedVendorEvent.Status).ToLower
            If l_Lower.StartsWith("den") Then
                l_Result = "Deny"
            ElseIf l_Lower.StartsWith("withd") Then
                l_Result = "Withdraw"
            ElseIf l_Lower.StartsWith("pend") Then
                l_Result = "Pending"
            End If
        End If
        Return If(l_Result, "Approval")
    End Function

    Private Sub OnVendorAuthorizationDetailClicked(VendorAuthorizationID As Integer)
        Dim l_Step As String = GetVendorAuthorizationStatusString()
        ' Pending authorizations open the authorization page instead of a popup.
        If l_Step = "Pending" Then
            EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
        Else
            ' Other states load fresh copies of the vendor, the authorization and its steps, and
            ' open them in a read-only popup labelled with the step string.
            Dim l_Vendor As Model.Vendor = Model.Vendor.GetVendor(VendorShell.CurrentVendor.ID)

            Dim l_VendorAuthorization As Model.VendorAuthorization = Model.VendorAuthorization.GetVendorAuthorization(VendorAuthorizationID)
            Dim l_VendorAuthorizationSteps As List(Of Model.VendorAuthorizationStep) = Model.VendorAuthorization.GetVendorAuthorizationSteps(VendorAuthorizationID)

            Dim signStep As Model.VendorAuthorizationStep = l_VendorAuthorizationSteps.FirstOrDefault(Function(AuthStep) AuthStep.SystemDefinedVendorAuthorizationStepID.GetValueOrDefault = 15)
            Me.VendorApplicationAuthorizationPopup = New VendorApplicationAuthorizationPopup(l_VendorAuthorization, l_Step, l_Vendor, l_VendorAuthorizationSteps)
            Me.VendorApplicationAuthorizationPopup.PageIsReadOnly = True
            Me.VendorApplicationAuthorizationPopup.ShowPopup = True
        End If
    End Sub

    Private Sub OnVendorTerminationDetailClicked(VendorTerminationID As Integer)
        ' The row raises a termination ID. Only the termination's comment is shown, as notes in a
        ' fresh AuthorizationDetail popup.
        Dim L_VendorTermination As VendorTermination = VendorTermination.GetVendorTermination(VendorTerminationID)
        VendorAuthorizationDetailPopup = New AuthorizationDetail()
        VendorAuthorizationDetailPopup.Notes = L_VendorTermination.Comment
        VendorAuthorizationDetailPopup.ShowPopup = True
    End Sub

    Public Sub OnVendorViolationDetailsOkPressed()

    End Sub

    Public Sub OnVendorCommunicationStatusUpdateOkPressed()
        ' Refetches with the current type and range, so a changed communication status appears in
        ' the grid.
        UpdateVendorHistory()
    End Sub

    Private Sub OnVendorToVendorRiskAnalysisClicked(VendorRiskAnalysisID As Integer)
        ' Opens the analysis for the clicked ID against the current vendor.
        Me.VendorToVendorRiskAnalysisPopup = New VendorToVendorRiskAnalysisPopup(VendorRiskAnalysisID, VendorShell.CurrentVendor.ID, True)
        Me.VendorToVendorRiskAnalysisPopup.ShowPopup = True
    End Sub

    Private Sub OnCancel(NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' Initialize normally builds this when the vendor has a thread. This path covers reads
            ' that happen before that, or vendors without a thread, and it attaches the edit
            ' handlers but not HideButtonClicked.
            If m_ThreadedCommentsVM Is Nothing Then
                'The threaded comments control exists but hasn't been initialized.
                If m_SelectedVendor?.CommentThreadID.HasValue Then
                    'The object has an existing comment thread

                    'This creates a new instance of the the threaded comments, filling in the model object for the selected vendor
                    m_ThreadedCommentsVM = New ThreadedComments(New CommentThread() With {.ID = m_SelectedVendor.CommentThreadID.Value})
                Else
                    'The object does not have an existing comment thread
                    m_ThreadedCommentsVM = New ThreadedComments
                End If

                'Add a handlers for when the threaded comments sets its conversation to dirty
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property

    Private Sub NotifyThreadedCommentsUpdated(CommentItem As CommentItem)
        ' Only raises the page's dirty flag and never clears it, and does so only when the
        ' comments view model reports itself dirty.
        If m_ThreadedCommentsVM IsNot Nothing Then
            If m_ThreadedCommentsVM.PageIsDirty Then
                Me.PageIsDirty = True
            End If
        End If
    End Sub

    Private Sub NotifyThreadedHideButtonClicked()
        ' Saves the thread first. Only on success is the resulting thread ID copied to the cached
        ' vendor and stored through UpdateVendorCommentThreadID, so the next load finds the
        ' thread.
        Dim l_CommentThreadSaveSuccess As Boolean = m_ThreadedCommentsVM.SaveCommentThread(False)
        'Call Model to set vendor CommentThreadID
        If l_CommentThreadSaveSuccess Then
            m_SelectedVendor.CommentThreadID = ThreadedCommentsVM.CommentThreadID
            Model.Vendor.UpdateVendorCommentThreadID(m_SelectedVendor.ID, m_SelectedVendor.CommentThreadID)
        End If

    End Sub

End Class
