' Backs a telehealth dashboard that lists upcoming telehealth appointments and new, reschedule and
' cancel requests for the clinics in the user's location context, and opens family screens for a
' selected row. Construction calls Initialize, which runs the same path as RefreshDataCommand:
' clinics are read from cache first, then OnThreadedRefreshData is handed to
' StartAsynchronousTasks and fills the four lists through LoadTelehealthData. Each list and
' selection setter raises PropertyChanged, so bound views update when the load assigns them. The
' action commands read the matching Selected property without a null check, so a row must be
' selected before they run.
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class TelehealthPortalDashboard
    Inherits ViewModelBase

    ' Private Fields
    Private m_UpcomingApptList As List(Of TelehealthAppointment)
    Private m_SelectedUpcomingAppt As TelehealthAppointment

    Private m_NewApptRequestList As List(Of TelehealthApptRequest)
    Private m_SelectedNewApptRequest As TelehealthApptRequest

    ''' <summary>
    ''' Filled from the clinic cache on every refresh and filtered by GetAppUserClinicIDs, so it
    ''' must be assigned before the load reads it.
    ''' </summary>
    Private m_AllClinics As List(Of Model.Clinic)
    ''' <summary>
    ''' Written by GetAppUserClinicIDs on every load rather than by the view.
    ''' </summary>
    Private m_IsClinicLocation As Boolean

    Private m_RescheduleApptRequestList As List(Of TelehealthApptRequest)
    Private m_SelectedRescheduleApptRequest As TelehealthApptRequest

    Private m_CancelApptList As List(Of TelehealthApptCancel)
    Private m_SelectedCancelAppt As TelehealthApptCancel

    ' Public Constructor
    Public Sub New()
        Me.HelpLink = Help.Clinic_Telehealth_Dashboard
        Initialize()
    End Sub

    Public Sub Initialize()
        ' Passes Nothing because OnRefreshData ignores its command parameter.
        OnRefreshData(Nothing)
    End Sub

    ' Public Properties
    Public Property NewApptRequestList As List(Of TelehealthApptRequest)
        Get
            Return m_NewApptRequestList
        End Get
        Set(value As List(Of TelehealthApptRequest))
            m_NewApptRequestList = value
            RaisePropertyChanged("NewApptRequestList")
        End Set
    End Property

    Public Property UpcomingApptList As List(Of TelehealthAppointment)
        Get
            Return m_UpcomingApptList
        End Get
        Set(value As List(Of TelehealthAppointment))
            m_UpcomingApptList = value
            RaisePropertyChanged("UpcomingApptList")
        End Set
    End Property

    Public Property SelectedUpcomingAppt As TelehealthAppointment
        Get
            Return m_SelectedUpcomingAppt
        End Get
        Set(value As TelehealthAppointment)
            m_SelectedUpcomingAppt = value
            RaisePropertyChanged("SelectedUpcomingAppt")
        End Set
    End Property

    Public Property SelectedNewApptRequest As TelehealthApptRequest
        Get
            Return m_SelectedNewApptRequest
        End Get
        Set(value As TelehealthApptRequest)
            m_SelectedNewApptRequest = value
            RaisePropertyChanged("SelectedNewApptRequest")
        End Set
    End Property

    Public Property CancelApptList As List(Of TelehealthApptCancel)
        Get
            Return m_CancelApptList
        End Get
        Set(value As List(Of TelehealthApptCancel))
            m_CancelApptList = value
            RaisePropertyChanged("CancelApptList")
        End Set
    End Property
    Public Property SelectedCancelAppt As TelehealthApptCancel
        Get
            Return m_SelectedCancelAppt
        End Get
        Set(value As TelehealthApptCancel)
            m_SelectedCancelAppt = value
            RaisePropertyChanged("SelectedCancelAppt")
        End Set
    End Property
    Public Property RescheduleApptRequestList As List(Of TelehealthApptRequest)
        Get
            Return m_RescheduleApptRequestList
        End Get
        Set(value As List(Of TelehealthApptRequest))
            m_RescheduleApptRequestList = value
            RaisePropertyChanged("RescheduleApptRequestList")
        End Set
    End Property
    Public Property SelectedRescheduleApptRequest As TelehealthApptRequest
        Get
            Return m_SelectedRescheduleApptRequest
        End Get
        Set(value As TelehealthApptRequest)
            m_SelectedRescheduleApptRequest = value
            RaisePropertyChanged("SelectedRescheduleApptRequest")
        End Set
    End Property

#Region "Filters"
    ''' <summary>
    ''' The setter raises no PropertyChanged, so views bound here are not told when a refresh
    ''' replaces the list.
    ''' </summary>
    Public Property AllClinics As List(Of Model.Clinic)
        Get
            Return m_AllClinics
        End Get
        Set(value As List(Of Model.Clinic))
            m_AllClinics = value
        End Set
    End Property

    ''' <summary>
    ''' True only when the location context is neither State nor Local, meaning the lists cover a
    ''' single clinic.
    ''' </summary>
    Public Property IsClinicLocation As Boolean
        Get
            Return m_IsClinicLocation
        End Get
        Set(value As Boolean)
            m_IsClinicLocation = value
            RaisePropertyChanged("IsClinicLocation")
        End Set
    End Property

#End Region

#Region "Command Bindings"
    Public ReadOnly Property RefreshDataCommand As ICommand
        Get
            ' A new RelayCommand is built on each get, and refresh is enabled only while
            ' SecurityManager.HasAccess returns True for AppointmentView.
            Return New RelayCommand(AddressOf OnRefreshData, Function() SecurityManager.HasAccess(SecurityActionEnum.AppointmentView, True))
        End Get
    End Property
    Public ReadOnly Property CancelCommand As ICommand
        Get
            ' Publishes a navigate-back event with no payload, so the navigation manager decides
            ' which screen is shown.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Public ReadOnly Property UpcomingAppointmentCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnUpcomingAppointmentRequest)
        End Get
    End Property
    Public ReadOnly Property NewAppointmentRequestCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnNewAppointmentRequest)
        End Get
    End Property
    Public ReadOnly Property CancelAppointmentRequestCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelAppointmentRequest)
        End Get
    End Property
    Public ReadOnly Property RescheduleAppointmentRequestCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRescheduleAppointmentRequest)
        End Get
    End Property
#End Region

#Region "Command Methods"
    ''' <summary>
    ''' Clinic IDs are resolved once and the same list goes to all four queries, so every list
    ''' covers the same clinics, and each assignment raises its own change notification.
    ''' </summary>
    Private Sub LoadTelehealthData()
        Dim clinicIDs As List(Of Integer) = GetAppUserClinicIDs()
        UpcomingApptList = AppointmentModule.GetUpcomingTelehealthAppointments(clinicIDs)
        NewApptRequestList = AppointmentModule.GetNewTelehealthAppointmentRequestList(clinicIDs)
        RescheduleApptRequestList = AppointmentModule.GetRescheduleTelehealthAppointmentRequestList(clinicIDs)
        CancelApptList = AppointmentModule.GetCancelTelehealthAppointmentRequestList(clinicIDs)
    End Sub

    Private Sub OnRefreshData(param As Object)
        ' Set before the work is handed off and cleared in OnThreadedRefreshData once all four
        ' lists are assigned.
        IsPageLoading = True

        ' Read before the task starts so that GetAppUserClinicIDs, which runs inside the task,
        ' already has the clinics to filter.
        AllClinics = Model.Clinic.GetClinicsFromCache
        StartAsynchronousTasks(New Action() {AddressOf OnThreadedRefreshData})
    End Sub
    Private Sub OnThreadedRefreshData()
        LoadTelehealthData()

        IsPageLoading = False
    End Sub

    Private Sub OnCancel(param As Object)
        ' Navigate back to the previous screen
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Get the IDs of the clinics in the user's location context.
    ''' </summary>
    Private Function GetAppUserClinicIDs() As List(Of Integer)
        Dim clinicIDsList As New List(Of Integer)
        ' Reset on each call so the flag matches the context used for this load.
        IsClinicLocation = False

        ' For example, with clinics 4 and 7 under local agency 2 and the user in Local context
        ' with agency 2 selected, the result is {4, 7}; State context matches through each
        ' clinic's LocalAgency.StateAgencyID, and any other context yields the one selected
        ' clinic. A context with no matching clinics gives an empty list.
        Select Case AppUser.LocationContext
            Case LocationContext.State
                clinicIDsList = AllClinics.Where(Function(x) x.LocalAgency.StateAgencyID = AppUser.SelectedStateAgency.ID).Select(Function(x) x.ID).ToList
                Exit Select
            Case LocationContext.Local
                clinicIDsList = AllClinics.Where(Function(x) x.LocalAgencyID = AppUser.SelectedLocalAgency.ID).Select(Function(x) x.ID).ToList
                Exit Select
            Case Else
                clinicIDsList.Add(AppUser.SelectedClinicLocation.ID)
                IsClinicLocation = True
                Exit Select
        End Select

        Return clinicIDsList
    End Function

    Private Sub OnUpcomingAppointmentRequest(param As Object)
        ' The family is taken from cache by the appointment's individual FamilyID and published as
        ' the current family before navigating, while the FamilyVM below is built from
        ' Individual.Family instead.
        Dim currentFamily As Family = Cache.Retrieve(Of Family)(SelectedUpcomingAppt.Appointment.Individual.FamilyID)
        ' Runs before either event is published, passing the selected appointment's ID to
        ' AppointmentModule.
        AppointmentModule.UpdateTelehealthAppointmentUpdateStatus(SelectedUpcomingAppt.AppointmentID)

        EventAggregatorservice.EventService.GetEvent(Of UpdateCurrentFamilyEvent).Publish(currentFamily)

        Dim familyNavPayload As New NavMgrNavigationPayload With {
        .View = "FamilyView",
        .ViewModel = New FamilyVM(SelectedUpcomingAppt.Appointment.Individual.Family)
        }
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(familyNavPayload)
    End Sub

    Private Sub OnNewAppointmentRequest(param As Object)
        ' Loads the requesting family from cache so the scheduling screen opens for it.
        Dim currentFamily As Family = Cache.Retrieve(Of Family)(SelectedNewApptRequest.FamilyID)

        Dim familyNavPayload As New NavMgrNavigationPayload With {
        .View = "FamilyQuickAppointmentScheduling",
        .ViewModel = New FamilyQuickAppointmentScheduling(currentFamily, Nothing, SelectedNewApptRequest.ID)
        }
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(familyNavPayload)
    End Sub

    Private Sub OnCancelAppointmentRequest(param As Object)
        ' Opens the family's appointment list so staff can act on the cancel request there.
        NavigateToFamilyAppointments(SelectedCancelAppt.FamilyID)
    End Sub
    ''' <summary>
    ''' Shared navigation that retrieves the cached family by ID and shows its FamilyAppointments
    ''' view.
    ''' </summary>
    Private Sub NavigateToFamilyAppointments(FamilyID As Integer)
        Dim currentFamily As Family = Cache.Retrieve(Of Family)(FamilyID)

        Dim familyNavPayload As New NavMgrNavigationPayload With {
           .View = "FamilyAppointments",
           .ViewModel = New FamilyAppointments(currentFamily)
           }
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(familyNavPayload)
    End Sub

    Private Sub OnRescheduleAppointmentRequest(param As Object)
        ' Builds the same FamilyAppointments payload as NavigateToFamilyAppointments, but inline,
        ' using the reschedule request's FamilyID.
        Dim currentFamily As Family = Cache.Retrieve(Of Family)(SelectedRescheduleApptRequest.FamilyID)

        Dim familyNavPayload As New NavMgrNavigationPayload With {
           .View = "FamilyAppointments",
           .ViewModel = New FamilyAppointments(currentFamily)
           }
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(familyNavPayload)
    End Sub

#End Region

End Class
