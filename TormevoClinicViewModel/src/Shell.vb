Imports System.Transactions
Imports Tormevo.Model
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Events
''' <summary>
''' Top-level view model of the window. Its constructor subscribes handlers to application-wide
''' events. It picks which navigation manager handles back, forward and resume, and it hosts the
''' shell popups, the mask, the floating windows, the validation footer, help and Save. It also
''' turns a Phalcon URL request into a login followed by navigation.
''' </summary>
Public Class Shell
    Inherits ShellViewModelBase
#Region "Declarations"
    Private m_NavigationBarWidth As Double = 0.0
    Private m_ShowValidationsInFooter As Boolean
    ''' <summary>
    ''' Holds the sum of validation errors across the tracked pages. It is overwritten each time the
    ''' ErrorsCount getter runs.
    ''' </summary>
    Private m_ErrorsCount As Integer
    ''' <summary>
    ''' Receives the back, forward and resume requests. OnNavigate points it at the participant
    ''' services, vendor or base manager according to the payload's Shell. The switch raises no
    ''' property change, so the NavManager binding keeps showing the earlier value.
    ''' </summary>
    Private m_NavManager As NavigationManager
    ''' <summary>
    ''' Filled from NavigationManager.Current the first time SetBaseNavManager runs and kept from
    ''' then on. Later changes to NavigationManager.Current do not reach it.
    ''' </summary>
    Private m_BaseNavManager As NavigationManager
    Private m_NavigationModeImage As String
    ''' <summary>
    ''' Pages whose validation errors ErrorsCount sums. OnRelayErrorSummaryDataContext and
    ''' OnUpdateErrorsCount replace the whole list with filtered copies rather than editing it in
    ''' place.
    ''' </summary>
    Private m_ValidationssummaryDataContexts As New List(Of ViewModelBase)
    Private m_IsMaskElementVisible As Boolean = False
    ''' <summary>
    ''' Assigned by OnInitializeNavigationManager, but only when ParticipantFolderShell.Current is
    ''' set. Because it is a plain field, a change raises no notification.
    ''' </summary>
    Public ParticpantFolderShellVM As ParticipantFolderShell

    ''' <summary>
    ''' Dispatcher of the thread that ran the constructor. It is shared, so when more than one Shell
    ''' is built, the last one sets it.
    ''' </summary>
    Public Shared Property UIDispatcher As Windows.Threading.Dispatcher

    Private Shared m_PreviousOfflineServer As String
    ''' <summary>
    ''' Shared copy of the last payload that OnNavigate received, including payloads for LoginView.
    ''' CurrentPayLoad exposes it.
    ''' </summary>
    Private Shared m_navpayload As NavigationPayload
    ''' <summary>
    ''' Field initializers run before the constructor body, so the server name is read from the
    ''' login data service once, when the shell is created.
    ''' </summary>
    Private _svrName As String = Tormevo.Model.DataServicesFactory.GetLoginDataservice.GetServerName
    Public Shared ReadOnly Property CurrentPayLoad As NavigationPayload
        Get
            Return m_navpayload
        End Get
    End Property

    ''' <summary>
    ''' The getter reads DisconnectedParameters.Online on every call. HandleConnectivityChange only
    ''' has to raise the change for bindings to pick up the new mode.
    ''' </summary>
    Public ReadOnly Property CurrentSyncMode As String
        Get
            If DisconnectedParameters.Online Then
                Return "Online"
            Else
                Return "Offline"
            End If
        End Get
    End Property

    Public ReadOnly Property ClientType As String
        Get
            ' The app setting is read on every call. For example, "TRUE" gives "<client
            ' type>:<server name>", while a missing setting or "yes" gives an empty string.
            Dim ShowClientType As String = System.Configuration.ConfigurationManager.AppSettings.Item("ShowClientType")
            If (Not String.IsNullOrEmpty(ShowClientType) AndAlso ShowClientType.Equals("true", System.StringComparison.OrdinalIgnoreCase)) Then
                Return String.Concat(DataSyncMain.ClientType.ToString(), ":", _svrName)
            End If
            Return String.Empty
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Subscriptions that pass ThreadOption.UIThread run their handler on the UI thread whatever
    ''' thread publishes. Those without it run on the publishing thread, which is the Composite
    ''' event default.
    ''' </summary>
    Public Sub New()
        '- Blind subscription to specific events with
        '  application-wide context and impact.

        UIDispatcher = Windows.Threading.Dispatcher.CurrentDispatcher

        ' OnInitializeNavigationManager runs on the publisher's thread.
        ' NavigateToPhalconRequestedPage relies on this: the handler has finished before that
        ' method publishes its NavigateEvent.
        EventAggregatorservice.EventService.GetEvent(Of InitializeNavigationManager)() _
            .Subscribe(AddressOf OnInitializeNavigationManager)

        EventAggregatorservice.EventService.GetEvent(Of SetPageNameEvent)() _
            .Subscribe(AddressOf OnSetContentPageName, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetLoggedinUserNameEvent)() _
            .Subscribe(AddressOf OnSetLoggedinUserName, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetSelectedLocationNameEvent)() _
            .Subscribe(AddressOf OnSetSelectedLocationName, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetPageTitleEvent)() _
            .Subscribe(AddressOf OnSetContentPageTitle, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent)() _
            .Subscribe(AddressOf OnSetContentPageId, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetContentPageImageResourceEvent)() _
            .Subscribe(AddressOf OnSetContentPageImageResource, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetContentPageIsDirtyEvent)() _
            .Subscribe(AddressOf OnSetContentPageIsDirty, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        ' NavigateEvent goes to the OnNavigate override below. The override chooses the navigation
        ' manager before it calls the base navigation.
        EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)() _
            .Subscribe(AddressOf OnNavigate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)() _
            .Subscribe(AddressOf OnNavigationManagerNavigateBack, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateForwardEvent)() _
            .Subscribe(AddressOf OnNavigationManagerNavigateForward, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerResumeNavigateEvent)() _
            .Subscribe(AddressOf OnNavigationManagerResumeNavigate, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of SetNavigationMode)() _
            .Subscribe(AddressOf OnSetNavigationMode)

        EventAggregatorservice.EventService.GetEvent(Of UpdateErrorsCountInFooter)() _
            .Subscribe(AddressOf OnUpdateErrorsCount)

        EventAggregatorservice.EventService.GetEvent(Of RelayErrorSummaryDataContext)() _
            .Subscribe(AddressOf OnRelayErrorSummaryDataContext)

        EventAggregatorservice.EventService.GetEvent(Of SetShellPopupVisibilityEvent)() _
            .Subscribe(AddressOf OnShowPopup)

        EventAggregatorservice.EventService.GetEvent(Of SetShellMaskVisibilityEvent)() _
            .Subscribe(AddressOf OnTriggerShellMaskVisibility)

        ' HandleConnectivityChange takes no parameter. Visual Basic's relaxed delegate conversion
        ' drops the event payload.
        EventAggregatorservice.EventService.GetEvent(Of ConnectivityChangeEvent)() _
            .Subscribe(AddressOf HandleConnectivityChange)

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerFloatingWindowEvent)() _
          .Subscribe(AddressOf OnFloatingWindowOpen, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerFloatingWindowCloseEvent)() _
            .Subscribe(AddressOf OnFloatingWindowClose, Microsoft.Practices.Composite.Presentation.Events.ThreadOption.UIThread)

        EventAggregatorservice.EventService.GetEvent(Of LoginSuccessfull)() _
                     .Subscribe(AddressOf OnLoginSuccessful)
        ' Assigned through the property, so PropertyChanged for FloatingWindows is raised as soon
        ' as the collection exists.
        FloatingWindows = New Collections.ObjectModel.ObservableCollection(Of FloatingWindowWrapper)()

        ' The shell's own parts, made here so they hear their events from the start (and live as long
        ' as the shell): the menu (menu update events), the status line and its history
        ' (ShowStatusMessageBoxEvent, which PostStatusMessage publishes) and the help window.
        m_Menu = New Menu()
        m_StatusMessageBoxVM = New StatusMessageBoxViewModel()
        m_StatusMessageHistoryVM = New StatusMessageHistoryViewModel()
        m_HelpWindowVM = New WicHelpWindowVM()
        Updater.Start()

    End Sub

#End Region

#Region "Public Properties"


    Private m_HighRiskIndication As HighRiskIndication
    Private m_HighRiskRemoval As HighRiskRemoval
    Private m_EBTActivityHistory As EBTActivityHistory
    Private m_VendorAuthorizationPrintoutPopup As VendorAuthorizationPrintoutPopup

    ''' <summary>
    ''' A null or empty code selects the STD image. Otherwise the code is placed into the file name;
    ''' for example, "ERR" gives ".../Images/ERR KBMode Button.png".
    ''' </summary>
    Public Property NavigationModeImage As String
        Get
            If m_NavigationModeImage Is Nothing OrElse m_NavigationModeImage.Length = 0 Then
                Return "/Tormevo.Clinic.View;component/Resources/Images/STD KBMode Button.png"
            Else
                Return "/Tormevo.Clinic.View;component/Resources/Images/" & m_NavigationModeImage & " KBMode Button.png"
            End If
        End Get

        Set(value As String)
            ' Setting the same code again returns before any notification, so repeated
            ' SetNavigationMode events with one mode do not refresh the binding.
            If m_NavigationModeImage = value Then Return
            m_NavigationModeImage = value
            RaisePropertyChanged("NavigationModeImage")
        End Set
    End Property

    ''' <summary>
    ''' Reads the version of the assembly that contains this class, not the version of the entry
    ''' executable.
    ''' </summary>
    Public ReadOnly Property VersionNumber As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property

    Public ReadOnly Property CurrentDate() As DateTime
        Get
            ' .Date strips the time of day, so bindings receive midnight of the application's
            ' current date.
            Return TormevoDate.Today.Date
        End Get
    End Property

    ''' <summary>
    ''' NavigateTo is ignored. Every call builds a new SelectClinicVM in "SwitchClinic" mode and
    ''' publishes it to the navigation manager with SelectClinicView.
    ''' </summary>
    Public Sub OnSelectClinic(NavigateTo As Object)
        Dim navmgrEvent = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)()
        Dim NavPayLoad As New NavMgrNavigationPayload
        NavPayLoad.View = "SelectClinicView"
        NavPayLoad.ViewModel = New SelectClinicVM("SwitchClinic")
        navmgrEvent.Publish(NavPayLoad)

    End Sub

    ''' <summary>
    ''' Created when the shell is built. The setter raises no change, so a replacement instance does
    ''' not reach bindings already made.
    ''' </summary>
    Private m_DockingPanelVM As New DockingPanelVM

    Public Property DockingPanelVM As DockingPanelVM
        Get
            Return m_DockingPanelVM
        End Get
        Set(value As DockingPanelVM)
            m_DockingPanelVM = value
        End Set
    End Property

    Public ReadOnly Property NavManager As NavigationManager
        Get
            Return m_NavManager
        End Get
    End Property

    Public Property ShowValidationsInFooter As Boolean
        Get
            Return m_ShowValidationsInFooter
        End Get
        Set(value As Boolean)
            m_ShowValidationsInFooter = value
            RaisePropertyChanged("ShowValidationsInFooter")
        End Set
    End Property

    ''' <summary>
    ''' Sums ValidationErrors.Count over the tracked pages and, as a side effect, sets
    ''' ShowValidationsInFooter. For example, pages with 2 and 3 errors give 5 and the footer is
    ''' shown; an empty list gives 0 and the footer is hidden. Raising "ErrorsCount" therefore also
    ''' drives the footer when a binding rereads the getter.
    ''' </summary>
    Public ReadOnly Property ErrorsCount As Integer
        Get
            m_ErrorsCount = (From _Item As ViewModelBase In m_ValidationssummaryDataContexts
                             Select _Item.ValidationErrors.Count).Sum()
            If m_ErrorsCount = 0 Then
                ShowValidationsInFooter = False
            Else
                ShowValidationsInFooter = True
            End If
            Return m_ErrorsCount
        End Get
    End Property

    Private m_FloatingWindows As System.Collections.ObjectModel.ObservableCollection(Of FloatingWindowWrapper)
    Public Property FloatingWindows As Collections.ObjectModel.ObservableCollection(Of FloatingWindowWrapper)
        Get
            Return m_FloatingWindows
        End Get
        Set(value As Collections.ObjectModel.ObservableCollection(Of FloatingWindowWrapper))
            m_FloatingWindows = value
            RaisePropertyChanged("FloatingWindows")
        End Set
    End Property

    ''' <summary>
    ''' An auto-property with no notification of its own. OnHideValidationsInFooter raises its
    ''' change by hand.
    ''' </summary>
    Public Property ValidationSummaryButtonIsChecked As Boolean

    Public Property IsMaskElementVisible As Boolean
        Get
            Return m_IsMaskElementVisible
        End Get
        Set(value As Boolean)
            m_IsMaskElementVisible = value
            RaisePropertyChanged("IsMaskElementVisible")
        End Set
    End Property


    Private m_ReportingDeathInFamily As ReportingDeathInFamily

    Public Property ReportingDeathInFamilyVM As ReportingDeathInFamily
        Get
            Return m_ReportingDeathInFamily
        End Get
        Set(value As ReportingDeathInFamily)
            m_ReportingDeathInFamily = value
            RaisePropertyChanged("ReportingDeathInFamilyVM")
        End Set
    End Property

    Private m_CommunicationIndividualPopup As VendorCommunicationIndividualPopup
    ''' <summary>
    ''' Reads the popup view model's ShowPopup and gives False while no such popup exists. The
    ''' setter writes to m_ReportingDeathInFamily directly, so that popup must be assigned first;
    ''' OnShowPopup does this and ClosePopup checks for it.
    ''' </summary>
    Public Property IsReportingDeathInFamilyPopupVisible As Boolean
        Get
            If m_ReportingDeathInFamily Is Nothing Then
                Return False
            Else
                Return m_ReportingDeathInFamily.ShowPopup
            End If
        End Get
        Set(value As Boolean)
            m_ReportingDeathInFamily.ShowPopup = value
            RaisePropertyChanged("IsReportingDeathInFamilyPopupVisible")
        End Set
    End Property

    Public Property CommunicationIndividualPopup As VendorCommunicationIndividualPopup
        Get
            Return m_CommunicationIndividualPopup
        End Get
        Set(value As VendorCommunicationIndividualPopup)
            m_CommunicationIndividualPopup = value
            RaisePropertyChanged("CommunicationIndividualPopup")
        End Set
    End Property

    Public Property HighRisk As HighRiskIndication
        Get
            Return m_HighRiskIndication
        End Get
        Set(value As HighRiskIndication)
            m_HighRiskIndication = value
            RaisePropertyChanged("HighRisk")
        End Set
    End Property

    Public Property HighRiskRemoval As HighRiskRemoval
        Get
            Return m_HighRiskRemoval
        End Get
        Set(value As HighRiskRemoval)
            m_HighRiskRemoval = value
            RaisePropertyChanged("HighRiskRemoval")
        End Set
    End Property

    Public Property EBTActivityHistory As EBTActivityHistory
        Get
            Return m_EBTActivityHistory
        End Get
        Set(value As EBTActivityHistory)
            m_EBTActivityHistory = value
            RaisePropertyChanged("EBTActivityHistory")
        End Set
    End Property

    Public Property VendorAuthorizationPrintoutPopup As VendorAuthorizationPrintoutPopup
        Get
            Return m_VendorAuthorizationPrintoutPopup
        End Get
        Set(value As VendorAuthorizationPrintoutPopup)
            m_VendorAuthorizationPrintoutPopup = value
            RaisePropertyChanged("VendorAuthorizationPrintoutPopup")
        End Set
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each read returns a new RelayCommand. The command parameter reaches OnSelectClinic, which
    ''' does not use it.
    ''' </summary>
    Public ReadOnly Property SelectClinicNavigateCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSelectClinic)
        End Get
    End Property

    Public ReadOnly Property HideValidationsInFooterCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnHideValidationsInFooter)
        End Get
    End Property

    Public ReadOnly Property NavigationModeCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClickNavigationModeCommand)
        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Compares references and assigns only when the manager differs. No notification is raised
    ''' either way.
    ''' </summary>
    Private Sub SetParticipantServicesNavManager()
        If m_NavManager IsNot ParticipantServicesNavigationManager.Current Then
            m_NavManager = ParticipantServicesNavigationManager.Current
        End If
    End Sub

    Private Sub SetVendorNavManager()
        If m_NavManager IsNot VendorNavigationManager.Current Then
            m_NavManager = VendorNavigationManager.Current
        End If
    End Sub

    ''' <summary>
    ''' Captures the base manager lazily, then makes it the active manager. OnNavigate and the back,
    ''' forward and resume handlers use it as the fallback when no manager has been chosen yet.
    ''' </summary>
    Private Sub SetBaseNavManager()
        If m_BaseNavManager Is Nothing Then
            m_BaseNavManager = NavigationManager.Current
        End If
        If m_NavManager IsNot m_BaseNavManager Then
            m_NavManager = m_BaseNavManager
        End If
    End Sub

    Private Sub HandleConnectivityChange()
        RaisePropertyChanged("CurrentSyncMode")
    End Sub

    ''' <summary>
    ''' Logs in the Phalcon URL's user, chooses the work location, fills in the shell header,
    ''' readies the navigation managers and then opens the requested page. IsPageLoading is cleared
    ''' in the Finally block, so it is also reset on the early exit and on any exception.
    ''' </summary>
    Public Sub NavigateToPhalconRequestedPage(Param As PhalconURLParser)
        Dim returnCode As AppUser.ReturnCode
        Dim locationStatus As AssociatedLocationStatus
        Dim ICMS_CLinic As Tormevo.Model.Clinic
        Dim ICMS_LocalAgency As LocalAgency
        Dim ICMS_StateAgency As StateAgency
        IsPageLoading = True
        Try
        ' PhalconUrlAuthentication is given returnCode and locationStatus. The branch below is
        ' chosen from locationStatus; returnCode is not examined in this method.
        Dim user = AppUser.PhalconUrlAuthentication(Param.UserName, returnCode, locationStatus)
        ' Or evaluates both sides, so AppUser.LoggedInUser is read even when the status alone
        ' decides. If the user has a default clinic, the stored work location is used and
        ' Param.ClinicID is ignored.
        If locationStatus = AssociatedLocationStatus.OneAssociatedLocation Or AppUser.LoggedInUser.DefaultClinicID.HasValue Then
            AppUser.GetWorkLocation()
        ElseIf locationStatus = AssociatedLocationStatus.MultipleAssociatedLocations Then
            ' SingleOrDefault returns Nothing when no clinic of the user matches Param.ClinicID.
            ' It throws when more than one matches.
            ICMS_CLinic = user.Clinics.SingleOrDefault(Function(_C) _C.ID = Param.ClinicID)
            ' A clinic that is not among the user's clinics is not opened.
            If ICMS_CLinic Is Nothing Then PostStatusMessage("The requested clinic is not one of your clinics.", StatusMessageTypeEnum.Warning) : Exit Sub
            ' The agencies are found through a chain: the clinic's LocalAgencyID, then that
            ' agency's StateAgencyID. This keeps the three selections consistent with each other.
            ICMS_LocalAgency = user.LocalAgencies.SingleOrDefault(Function(_L) _L.ID = ICMS_CLinic.LocalAgencyID)
            ICMS_StateAgency = user.StateAgencies.SingleOrDefault(Function(_S) _S.ID = ICMS_LocalAgency.StateAgencyID)
            user.SetSelectedWorkLocation(ICMS_CLinic, ICMS_LocalAgency, ICMS_StateAgency)

        End If
        AppUser.LoggedInUser.SetAppUserLocationType(LocationContext.ParticipantServices)
        ' The header shows "First Last", with one space between the two names.
        Me.LoggedinUserName = AppUser.LoggedInUser.Person.FirstName & " " & AppUser.LoggedInUser.Person.LastName

        Me.SelectedLocationName = AppUser.SelectedClinicLocation.ClinicName
        SelectClinicVM.UpdateAppUserPermissions()
        PostStatusMessage("You have logged in successfully.")
        ' The True payload is ignored by OnInitializeNavigationManager. Because that handler runs
        ' on this thread, the menus are built and the participant services manager is active
        ' before any NavigateEvent below.
        Dim navmgrEvent = EventAggregatorservice.EventService.GetEvent(Of InitializeNavigationManager)()
        navmgrEvent.Publish(True)
        ' ToLower makes the match case-insensitive, so "Family" and "FAMILY" both open the family
        ' page. Any other value reaches Case Else, and the user is left logged in without
        ' navigation.
        Select Case Param.RequestedPage.ToLower()
            Case "dashboard"
                Dim navEvent = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)
                Dim payload As New NavigationPayload With {.Destination = "Dashboard", .DataContext = New Dashboard}
                navEvent.Publish(payload)
                ' Page ids are published as strings.
                EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent).Publish(10000.ToString)

            Case "demographic"
                Dim svc As ICommonDataService = DataServicesFactory.GetCommonDataservice
                Dim phalconMessageString As String
                ' When no message has a Source that upper-cases to "PHALCON", phalconMessageString
                ' stays Nothing and is still passed to CallSavePhalconData. More than one such
                ' message makes SingleOrDefault throw. This branch saves data but does not
                ' navigate.
                Dim msgList As List(Of PhalconMessage) = svc.GetPhalconMessages(Param.MessageControlID)
                Dim msg As PhalconMessage = (From m In msgList Where m.Source.ToUpper = "PHALCON").SingleOrDefault
                If msg IsNot Nothing Then
                    phalconMessageString = msg.Text
                End If
                Dim VMRtrnMsg As String = svc.CallSavePhalconData(phalconMessageString)

            Case "family"
                Dim destination As String = "FamilyView"
                ' An unknown participant id leaves the user logged in on the current page.
                Dim applicant As Individual = Tormevo.Model.Family.GetIndividualByParticipantID(Param.TormevoID)
                If applicant IsNot Nothing Then
                    ' The applicant is published as current before the family page is shown, so
                    ' that page opens with this applicant set.
                    EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(applicant)
                    Dim dataContext As New FamilyVM(applicant.Family)
                    Dim eventParticipant = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)
                    ' Shell = ParticipantShell makes OnNavigate switch to the participant services
                    ' manager for this page.
                    Dim payload As New NavigationPayload With {.Destination = destination, .DataContext = dataContext, .Shell = Shells.ParticipantShell}

                    eventParticipant.Publish(payload)
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent).Publish(10002.ToString)
                    EventAggregatorservice.EventService.GetEvent(Of SetPhalconURLDataEvent).Publish(Param)
                    ' The page is pushed onto the participant services manager and its entry in
                    ' the left menu is selected. This path publishes NavigateEvent rather than
                    ' navigating through that manager.
                    ParticipantServicesNavigationManager.Current.PushCurrentPageToNavStackAndUpdate(True, destination, dataContext, , False)
                    ParticipantServicesNavigationManager.Current.SelectNavPageItemInLeftNavMenus(destination)
                End If

            Case "appointment"
                Dim destination As String = "FamilyQuickAppointmentScheduling"
                ' A missing id, or an id that matches no individual, falls back to the clinic
                ' master calendar.
                If Not String.IsNullOrEmpty(Param.TormevoID) Then
                    Dim applicant As Individual = Tormevo.Model.Family.GetIndividualByParticipantID(Param.TormevoID)
                    If applicant IsNot Nothing Then
                        EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(applicant)
                        ' The scheduler is opened for the applicant's family, with Nothing and 0
                        ' for its other two arguments.
                        Dim dataContext As New FamilyQuickAppointmentScheduling(applicant.Family, Nothing, 0)
                        Dim eventParticipant = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)
                        Dim payload As New NavigationPayload With {.Destination = destination, .DataContext = dataContext, .Shell = Shells.ParticipantShell}

                        eventParticipant.Publish(payload)
                        EventAggregatorservice.EventService.GetEvent(Of SetPhalconURLDataEvent).Publish(Param)
                        EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent).Publish(10119.ToString)
                        ParticipantServicesNavigationManager.Current.PushCurrentPageToNavStackAndUpdate(True, destination, dataContext, , False)
                        ParticipantServicesNavigationManager.Current.SelectNavPageItemInLeftNavMenus(destination)
                        'Preventing the dialog to ask you to save when leaving the appointment manager 
                        'because it is being saved right away. The records are populated from the messaging 
                        'table and this is the reason I need to prevent it from poping up the dialog.
                        EventAggregatorservice.EventService.GetEvent(Of SetContentPageIsDirtyEvent).Publish(False)

                    Else
                        Dim dataContext As New ClinicMasterCalendarVM
                        Dim eventParticipant = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)
                        ' Shell is left at its default here, unlike the branch for a found
                        ' applicant, so OnNavigate selects the manager for that default.
                        Dim payload As New NavigationPayload With {.Destination = "ClinicMasterCalendar", .DataContext = dataContext}
                        eventParticipant.Publish(payload)
                        EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent).Publish(30020.ToString)
                    End If
                Else
                    Dim dataContext As New ClinicMasterCalendarVM
                    Dim eventParticipant = EventAggregatorservice.EventService.GetEvent(Of NavigateEvent)
                    Dim payload As New NavigationPayload With {.Destination = "ClinicMasterCalendar", .DataContext = dataContext}
                    eventParticipant.Publish(payload)
                    EventAggregatorservice.EventService.GetEvent(Of SetPageIdEvent).Publish(30020.ToString)
                End If
            Case Else


        End Select
        Finally
            IsPageLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Makes the base manager active and builds each menu only if it is still Nothing, so a later
    ''' login does not rebuild menus that already exist. It then publishes
    ''' LoginSuccessfullHandledProceed with False.
    ''' </summary>
    Public Sub OnLoginSuccessful(param As Boolean)
        SetBaseNavManager()
        If ParticipantServicesNavigationManager.Current.TopMenuItems Is Nothing Then
            ParticipantServicesNavigationManager.Current.PopulateTopMenuItems()
        End If
        If VendorNavigationManager.Current.TopMenuItems Is Nothing Then
            VendorNavigationManager.Current.PopulateTopMenuItems()
        End If
        If NavigationManager.Current.StaticMenuItems Is Nothing Then
            NavigationManager.Current.UpdateStaticMenuItemsAccessibility()
        End If
        'set to true to handle the load info
        EventAggregatorservice.EventService.GetEvent(Of LoginSuccessfullHandledProceed)().Publish(False)
    End Sub

    ''' <summary>
    ''' value is ignored. The button image changes only when a SetNavigationMode event reaches
    ''' OnSetNavigationMode.
    ''' </summary>
    Public Sub OnClickNavigationModeCommand(value As [Object])
        EventAggregatorservice.EventService.GetEvent(Of SetNavigationModeNext)().Publish(True)
    End Sub

    ''' <summary>
    ''' Every navigation enters here from NavigateEvent. Exceptions are logged and shown through
    ''' ErrorVM and do not reach the publisher.
    ''' </summary>
    Protected Overrides Sub OnNavigate(ByVal NavigationPayload As NavigationPayload)


#Region "Try-Catch"
        Try
#End Region

#Region "Determine which Navigation Manager to set as current"
            ' Recorded before the LoginView check, so CurrentPayLoad also reflects a navigation to
            ' the login view.
            m_navpayload = NavigationPayload

            ' A navigation to the login view uses the base navigation only. It does not reset the
            ' logoff timer, switch the manager or build menus.
            If NavigationPayload.Destination = "LoginView" Then

                MyBase.OnNavigate(NavigationPayload)
                EventAggregatorservice.EventService.GetEvent(Of UserLogingInEvent).Publish(False)
                Exit Sub
            End If

            ' Every navigation except to LoginView restarts the automatic logoff countdown.
            AutoLogOffHelper.ResetLogoffTimer()

            If NavigationPayload.Shell = Shells.ParticipantShell Then
                SetParticipantServicesNavManager()
            ElseIf NavigationPayload.Shell = Shells.VendorShell Then
                SetVendorNavManager()
            Else
                SetBaseNavManager()
            End If


            ' The same lazy menu building appears in OnLoginSuccessful and
            ' OnInitializeNavigationManager, so the menus exist whichever of the three runs first.
            If ParticipantServicesNavigationManager.Current.TopMenuItems Is Nothing Then
                ParticipantServicesNavigationManager.Current.PopulateTopMenuItems()
            End If
            If VendorNavigationManager.Current.TopMenuItems Is Nothing Then
                VendorNavigationManager.Current.PopulateTopMenuItems()
            End If
            If NavigationManager.Current.StaticMenuItems Is Nothing Then
                NavigationManager.Current.UpdateStaticMenuItemsAccessibility()
            End If

            MyBase.OnNavigate(NavigationPayload)

            ' When the footer is shown, passing True empties the tracked list. The filter then
            ' leaves nothing, and rereading ErrorsCount gives 0, which hides the footer. When the
            ' footer is hidden, nothing changes.
            OnUpdateErrorsCount(True)


#End Region

#Region "Catch/All exceptions"
        Catch ex As Exception
            ' The value returned by Log is passed to DisplayException together with the message
            ' and the exception.
            ErrorVM.DisplayException(ex.Message, Tormevo.Logging.Logs.TormevoUnhandledException.Log(ex, Tormevo.Logging.NavModules.None), ex)
        End Try
#End Region

    End Sub

    ''' <summary>
    ''' Param is ignored. The base manager is captured and the menus are built, then the active
    ''' manager is switched to participant services, so that manager, not the base one, is active
    ''' afterwards.
    ''' </summary>
    Protected Sub OnInitializeNavigationManager(ByVal Param As Boolean)
        SetBaseNavManager()
        If ParticipantServicesNavigationManager.Current.TopMenuItems Is Nothing Then
            ParticipantServicesNavigationManager.Current.PopulateTopMenuItems()
        End If
        If VendorNavigationManager.Current.TopMenuItems Is Nothing Then
            VendorNavigationManager.Current.PopulateTopMenuItems()
        End If
        If NavigationManager.Current.StaticMenuItems Is Nothing Then
            NavigationManager.Current.UpdateStaticMenuItemsAccessibility()
        End If

        'Now get the Participant Shells VM as it is now set.
        SetParticipantServicesNavManager()

        ' A Nothing value for ParticipantFolderShell.Current keeps the earlier view model rather
        ' than clearing it.
        If ParticipantFolderShell.Current IsNot Nothing Then
            Me.ParticpantFolderShellVM = ParticipantFolderShell.Current
        End If

    End Sub

    Private Sub OnNavigationManagerNavigateBack(ByVal e As Object)
        If m_NavManager Is Nothing Then
            SetBaseNavManager()
        End If

        ' e must be a ViewModelBase or Nothing, otherwise DirectCast throws InvalidCastException.
        ' That exception propagates to the publisher, because this handler has no Catch.
        m_NavManager.NavigateBack(DirectCast(e, ViewModelBase))
    End Sub

    Private Sub OnNavigationManagerNavigateForward(ByVal e As Object)
        If m_NavManager Is Nothing Then
            SetBaseNavManager()
        End If

        m_NavManager.NavigateForward()
    End Sub

    Private Sub OnNavigationManagerResumeNavigate(ByVal e As Object)
        If m_NavManager Is Nothing Then
            SetBaseNavManager()
        End If

        ' Resuming can land on a different page, so the error count is recomputed the same way as
        ' after a navigation.
        m_NavManager.ResumeNavigate()

        OnUpdateErrorsCount(True)
    End Sub

    ''' <summary>
    ''' Maps the mode to the image code used by NavigationModeImage. For example, RequiredFields
    ''' gives "REQ", which gives ".../REQ KBMode Button.png". Normal and any unknown mode give
    ''' "STD".
    ''' </summary>
    Private Sub OnSetNavigationMode(Mode As Events.NavigationModes)
        Select Case Mode
            Case Events.NavigationModes.InErrorFields
                NavigationModeImage = "ERR"
            Case Events.NavigationModes.RequiredFields
                NavigationModeImage = "REQ"
            Case Events.NavigationModes.Normal
                NavigationModeImage = "STD"
            Case Else
                NavigationModeImage = "STD"
        End Select
    End Sub

    ''' <summary>
    ''' Hides the footer and unchecks the summary button. Each tracked page whose summary is visible
    ''' then shows its own summary popup. The next OnRelayErrorSummaryDataContext drops those pages,
    ''' because their popup flag is now True.
    ''' </summary>
    Private Sub OnHideValidationsInFooter(e As Object)
        ShowValidationsInFooter = False
        ValidationSummaryButtonIsChecked = False
        RaisePropertyChanged("ValidationSummaryButtonIsChecked")
        For Each _Error As ViewModelBase In m_ValidationssummaryDataContexts
            If _Error.IsValidationErrorSummaryVisible Then
                _Error.ShowValidationErrorSummaryPopup = True
            End If

        Next

    End Sub

    ''' <summary>
    ''' First drops pages whose summary is hidden or whose popup is already shown, then adds obj
    ''' once; Contains uses Equals. obj is added without checking its own flags. For example, [A
    ''' visible, B popup shown] plus C gives [A, C], and ErrorsCount is raised. When the list ends
    ''' up empty, the footer is hidden.
    ''' </summary>
    Private Sub OnRelayErrorSummaryDataContext(obj As ViewModelBase)
        m_ValidationssummaryDataContexts = (From _Item In m_ValidationssummaryDataContexts
                                            Where _Item.IsValidationErrorSummaryVisible = True AndAlso _Item.ShowValidationErrorSummaryPopup = False).ToList
        If obj IsNot Nothing Then
            If Not m_ValidationssummaryDataContexts.Contains(obj) Then
                m_ValidationssummaryDataContexts.Add(obj)
            End If
        End If
        If m_ValidationssummaryDataContexts.Count > 0 Then
            RaisePropertyChanged("ErrorsCount")
        Else
            ShowValidationsInFooter = False
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while the footer is hidden. Otherwise True first empties the list, and in all
    ''' cases only pages that have errors and are dirty are kept before ErrorsCount is raised.
    ''' </summary>
    Private Sub OnUpdateErrorsCount(obj As Boolean)
        If ShowValidationsInFooter Then
            If obj Then m_ValidationssummaryDataContexts = New List(Of ViewModelBase)()


            m_ValidationssummaryDataContexts = (From _Item In (From Item In m_ValidationssummaryDataContexts Select Item)
                                                Where _Item.ValidationErrors.Count > 0 AndAlso _Item.PageIsDirty = True).ToList

            RaisePropertyChanged("ErrorsCount")
        End If
    End Sub

    ''' <summary>
    ''' Chooses the popup by the exact runtime type of the view model, so a subclass of a listed
    ''' type matches no Case. An unmatched type assigns nothing, but the mask still follows
    ''' ShowPopup. A Nothing payload closes every popup.
    ''' </summary>
    Protected Sub OnShowPopup(PopupPayload As ShellPopupPayload)
        If PopupPayload IsNot Nothing Then
            Select Case PopupPayload.ViewModel.GetType
                Case GetType(ReportingDeathInFamily)
                    Me.ReportingDeathInFamilyVM = PopupPayload.ViewModel
                    Me.IsReportingDeathInFamilyPopupVisible = PopupPayload.ShowPopup

                    'resharper disable HandlerSignatureDoesntMatchEventDelegate
                    RemoveHandler m_ReportingDeathInFamily.PopupClosed, AddressOf ClosePopup
                    ' Removing the handler before adding it means that showing the same view model
                    ' again leaves a single ClosePopup subscription rather than two. Removing a
                    ' handler that is not attached does nothing.
                    AddHandler m_ReportingDeathInFamily.PopupClosed, AddressOf ClosePopup

                Case GetType(VendorCommunicationIndividualPopup)
                    Me.CommunicationIndividualPopup = PopupPayload.ViewModel
                    Me.CommunicationIndividualPopup.ShowPopup = PopupPayload.ShowPopup

                    'resharper disable HandlerSignatureDoesntMatchEventDelegate
                    RemoveHandler m_CommunicationIndividualPopup.PopupClosed, AddressOf ClosePopup
                    AddHandler m_CommunicationIndividualPopup.PopupClosed, AddressOf ClosePopup
                Case GetType(HighRiskIndication)
                    Me.HighRisk = PopupPayload.ViewModel
                    Me.HighRisk.ShowPopup = PopupPayload.ShowPopup

                    'resharper disable HandlerSignatureDoesntMatchEventDelegate
                    RemoveHandler m_HighRiskIndication.PopupClosed, AddressOf ClosePopup
                    AddHandler m_HighRiskIndication.PopupClosed, AddressOf ClosePopup
                Case GetType(HighRiskRemoval)
                    Me.HighRiskRemoval = PopupPayload.ViewModel
                    Me.HighRiskRemoval.ShowPopup = PopupPayload.ShowPopup

                    'resharper disable HandlerSignatureDoesntMatchEventDelegate
                    RemoveHandler m_HighRiskRemoval.PopupClosed, AddressOf ClosePopup
                    AddHandler m_HighRiskRemoval.PopupClosed, AddressOf ClosePopup
                Case GetType(EBTActivityHistory)
                    Me.EBTActivityHistory = PopupPayload.ViewModel
                    Me.EBTActivityHistory.ShowPopup = PopupPayload.ShowPopup

                    'resharper disable HandlerSignatureDoesntMatchEventDelegate
                    RemoveHandler m_EBTActivityHistory.PopupClosed, AddressOf ClosePopup
                    AddHandler m_EBTActivityHistory.PopupClosed, AddressOf ClosePopup
                Case GetType(VendorAuthorizationPrintoutPopup)
                    Me.VendorAuthorizationPrintoutPopup = PopupPayload.ViewModel
                    Me.VendorAuthorizationPrintoutPopup.ShowPopup = PopupPayload.ShowPopup

                    'resharper disable HandlerSignatureDoesntMatchEventDelegate
                    RemoveHandler Me.VendorAuthorizationPrintoutPopup.PopupClosed, AddressOf ClosePopup
                    AddHandler Me.VendorAuthorizationPrintoutPopup.PopupClosed, AddressOf ClosePopup
                    RemoveHandler Me.VendorAuthorizationPrintoutPopup.PopupCancelled, AddressOf ClosePopup
                    ' This popup also closes the shell popups when it is cancelled, not only when
                    ' it is closed.
                    AddHandler Me.VendorAuthorizationPrintoutPopup.PopupCancelled, AddressOf ClosePopup
            End Select
            OnTriggerShellMaskVisibility(PopupPayload.ShowPopup)
        Else
            ClosePopup()
        End If
    End Sub

  
    ''' <summary>
    ''' Hides each popup that is open and then removes the mask. Nothing is assigned to the
    ''' Function's Boolean result, so it returns False.
    ''' </summary>
    Private Function ClosePopup() As Boolean
        If Me.ReportingDeathInFamilyVM IsNot Nothing Then
            Me.IsReportingDeathInFamilyPopupVisible = False
        End If

        If Me.CommunicationIndividualPopup IsNot Nothing AndAlso Me.CommunicationIndividualPopup.ShowPopup Then
            Me.CommunicationIndividualPopup.ShowPopup = False
        End If

        If Me.HighRisk IsNot Nothing AndAlso Me.HighRisk.ShowPopup Then
            Me.HighRisk.ShowPopup = False
        End If

        If Me.HighRiskRemoval IsNot Nothing AndAlso Me.HighRiskRemoval.ShowPopup Then
            Me.HighRiskRemoval.ShowPopup = False
        End If

        ' On the first close a visible history popup is only hidden. A later close, when it is
        ' already hidden, sets the view model to Nothing.
        If Me.EBTActivityHistory IsNot Nothing Then
            If Me.EBTActivityHistory.ShowPopup Then
                Me.EBTActivityHistory.ShowPopup = False
            Else
                Me.EBTActivityHistory = Nothing
            End If

            ' Restores the page title saved in m_lastContentPageTitle, unless that saved title is
            ' the history popup's own title.
            If m_lastContentPageTitle <> "EBT Activity History" Then
                ContentPageTitle = m_lastContentPageTitle
            End If
        End If

        OnTriggerShellMaskVisibility(False)
    End Function

    ''' <summary>
    ''' The flag is copied, and the property setter raises its change even when the value is
    ''' unchanged.
    ''' </summary>
    Protected Sub OnTriggerShellMaskVisibility(ShowMaskElement As Boolean)
        If ShowMaskElement Then
            IsMaskElementVisible = True
        Else
            IsMaskElementVisible = False
        End If
    End Sub

    Private Sub OnFloatingWindowOpen(flw As FloatingWindowWrapper)
        ' Keys are compared case-sensitively with String.Compare. A window whose key is already
        ' open keeps its wrapper and only gets the new view name and data context, so keys in the
        ' collection stay unique and SingleOrDefault finds at most one.
        Dim mflw = FloatingWindows.Where(Function(f) String.Compare(f.Key, flw.Key) = 0).SingleOrDefault()
        If (mflw Is Nothing) Then
            FloatingWindows.Add(flw)
        Else
            mflw.SetViewNameAndDataContext(flw.ViewName, flw.DataContext)
        End If
    End Sub

    Private Sub OnFloatingWindowClose(key As String)
        ' A key that matches no open window is ignored.
        Dim mflw = FloatingWindows.Where(Function(f) String.Compare(f.Key, key) = 0).SingleOrDefault()
        If (Not mflw Is Nothing) Then
            FloatingWindows.Remove(mflw)
        End If
    End Sub

#End Region

#Region "Menu, status messages, help and Save"

    Private ReadOnly m_Menu As Menu
    Private ReadOnly m_StatusMessageBoxVM As StatusMessageBoxViewModel
    Private ReadOnly m_StatusMessageHistoryVM As StatusMessageHistoryViewModel
    Private ReadOnly m_HelpWindowVM As WicHelpWindowVM
    Private m_IsHelpWindowVisible As Boolean

    ''' <summary>
    ''' The main menu: the pages the user may open (StaticMenuItems), the participant services and
    ''' vendor menus, Logout and the help link.
    ''' </summary>
    Public ReadOnly Property Menu As Menu
        Get
            Return m_Menu
        End Get
    End Property

    ''' <summary>The status line: the latest message posted.</summary>
    Public ReadOnly Property StatusMessageBoxVM As StatusMessageBoxViewModel
        Get
            Return m_StatusMessageBoxVM
        End Get
    End Property

    ''' <summary>Every status message posted since the start (or the last clear).</summary>
    Public ReadOnly Property StatusMessageHistoryVM As StatusMessageHistoryViewModel
        Get
            Return m_StatusMessageHistoryVM
        End Get
    End Property

    Public ReadOnly Property HelpWindowVM As WicHelpWindowVM
        Get
            Return m_HelpWindowVM
        End Get
    End Property

    Public Property IsHelpWindowVisible As Boolean
        Get
            Return m_IsHelpWindowVisible
        End Get
        Set(value As Boolean)
            m_IsHelpWindowVisible = value
            RaisePropertyChanged("IsHelpWindowVisible")
        End Set
    End Property

    ''' <summary>The view model of the page the shell shows.</summary>
    Public ReadOnly Property ContentViewModel As ViewModelBase
        Get
            ' Nothing before the first navigation. It is also Nothing when the current data
            ' context is not a ViewModelBase, which disables Save and sends Help to the menu's
            ' index.
            If ShellNavigationPayload Is Nothing Then Return Nothing
            Return TryCast(ShellNavigationPayload.DataContext, ViewModelBase)
        End Get
    End Property

    ''' <summary>Opens the help of the current page (its HelpLink), else the help index of the menu.</summary>
    Public ReadOnly Property HelpCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnHelp)
        End Get
    End Property

    Public ReadOnly Property CloseHelpCommand As System.Windows.Input.ICommand
        Get
            ' Only hides the window. WicHelpUri keeps its last value until OnHelp sets a new one.
            Return New RelayCommand(Sub(_P) IsHelpWindowVisible = False)
        End Get
    End Property

    ''' <summary>
    ''' Validates and saves the current page through ISavable, as NavigationManager does on leaving a
    ''' dirty page; only a page that is ISavable can be saved here.
    ''' </summary>
    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' CanExecute is evaluated on each query, so Save is enabled only while the current
            ' page implements ISavable.
            Return New RelayCommand(AddressOf OnSave, Function(_P) TypeOf ContentViewModel Is ISavable)
        End Get
    End Property

    Private Sub OnHelp(Param As Object)
        Dim Page As ViewModelBase = ContentViewModel
        ' A page whose HelpLink is Nothing or empty falls back to the menu's HelpLink. For
        ' example, a page with HelpLink "" opens the menu's help index.
        Dim HelpPage As String = If(Page IsNot Nothing AndAlso Not String.IsNullOrEmpty(Page.HelpLink), Page.HelpLink, m_Menu.HelpLink)
        ' The URI is set before the window is shown, so the window opens on the new page rather
        ' than the previous one.
        m_HelpWindowVM.WicHelpUri = WrapperHelper.GetOfflineHelpServerURI(HelpPage)
        IsHelpWindowVisible = True
    End Sub

    Private Sub OnSave(Param As Object)
        Dim Savable = TryCast(ContentViewModel, ISavable)
        ' AndAlso keeps Validate from being called on Nothing. A page that fails Validate is not
        ' saved, and no message is posted here.
        If Savable IsNot Nothing AndAlso Savable.Validate() Then Savable.Save()
    End Sub

#End Region

End Class
