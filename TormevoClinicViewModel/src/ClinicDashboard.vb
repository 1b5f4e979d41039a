' Runs a clinic's family workflow dashboard. A timer drives RefreshData, which reloads the room
' contents and the appointment counts, regroups each room's rows into one entry per family, and
' raises change notifications for every derived list and count. The rooms named Appointments and
' Waiting Room are picked out by name, and the rest form ClinicRooms. Check-in and check-out ask
' for confirmation in a message box, then save and refresh. Walk-ins pass from the
' FamilyWalkInAppointment selector through AddWalkIn, which either saves them or first opens a
' duplicate-appointment dialog whose choices trim the selection. Pop-ups for new families, family
' search and added participants report back through handlers wired when each pop-up is created.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports System.Windows
Imports System.Windows.Input
Imports System.Threading
Imports System.Linq
Imports System.Collections.ObjectModel

Public Class ClinicDashboard
    Inherits ViewModelBase

    ''' <summary>
    ''' Clinic whose data the page loads. Either constructor sets it before Initialize runs, because
    ''' every query below filters on it.
    ''' </summary>
    Private m_ClinicID As Integer
    ''' <summary>
    ''' Every room from the latest refresh. It is Nothing until the first refresh, so the room
    ''' properties return Nothing until then. RefreshData replaces it as a whole and never edits it
    ''' in place, so the derived properties always read a complete list.
    ''' </summary>
    Private m_Rooms As List(Of Room)
    ''' <summary>
    ''' Maps an appointment type ID to a list of nav page IDs for this clinic. It is loaded once in
    ''' Initialize, handed to each Room, and read by DetermineNavPageID for families in the waiting
    ''' room.
    ''' </summary>
    Private m_AppointmentTypeToNavPages As Dictionary(Of Integer, List(Of Integer))
    ''' <summary>
    ''' Latest appointment counts. It is Nothing before the first refresh, and the four count
    ''' properties report 0 while it is.
    ''' </summary>
    Private m_AppointmentSummary As ClinicAppointmentSummary
    ''' <summary>
    ''' Drives the periodic RefreshData calls and is disposed in Unload.
    ''' </summary>
    Private m_RefreshTimer As Timer
    ''' <summary>
    ''' Starts True, and the parameterless constructor leaves it that way. The clinic-ID constructor
    ''' sets it False when the user's selected clinic is a different one, which hides the check-in
    ''' buttons.
    ''' </summary>
    Private m_LoggedIntoClinic As Boolean = True
    ''' <summary>
    ''' Keyboard navigation mode saved when the new-family pop-up opens, so the IsNewFamilyVisible
    ''' setter can restore it when the pop-up closes.
    ''' </summary>
    Private m_CurrrentKeyboardTabNavigationMode As Integer
    ''' <summary>
    ''' Backing field for ShowAll. False means ClinicAppointments applies its one-hour cut-off.
    ''' </summary>
    Private m_ShowAll As Boolean

#Region "Clinic Room Info"

    ''' <summary>
    ''' Check-in buttons need both a writable page and a dashboard clinic that is the one the user
    ''' is logged into.
    ''' </summary>
    Public ReadOnly Property ShowCheckInButtons() As Boolean
        Get
            Return Not PageIsReadOnly And m_LoggedIntoClinic
        End Get
    End Property

    ''' <summary>
    ''' Each of the four counts comes straight from the latest summary and reads 0 before any
    ''' summary has loaded.
    ''' </summary>
    Public ReadOnly Property Appointments() As Integer
        Get
            If Not m_AppointmentSummary Is Nothing Then
                Return m_AppointmentSummary.Appointments
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property CheckedIn() As Integer
        Get
            If Not m_AppointmentSummary Is Nothing Then
                Return m_AppointmentSummary.CheckedIn
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property InProgress() As Integer
        Get
            If Not m_AppointmentSummary Is Nothing Then
                Return m_AppointmentSummary.InProgress
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property Completed() As Integer
        Get
            If Not m_AppointmentSummary Is Nothing Then
                Return m_AppointmentSummary.Completed
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Every room except the two special ones, which have their own properties. The names are
    ''' compared exactly, so a room renamed in the data would move into this list. Each read builds
    ''' a new list from m_Rooms.
    ''' </summary>
    Public ReadOnly Property ClinicRooms() As List(Of Room)
        Get
            If Not m_Rooms Is Nothing Then
                Return (From _Room In m_Rooms
                        Where _Room.RoomName <> "Appointments" And _Room.RoomName <> "Waiting Room").ToList()
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rows of the Appointments room. Unless ShowAll is set, only rows whose AppointmentTime is
    ''' later than one hour before the current time are kept. For example, at 14:20 a 13:15 row is
    ''' dropped and a 13:30 row is kept. Returns Nothing when there is no Appointments room.
    ''' </summary>
    Public ReadOnly Property ClinicAppointments() As List(Of FamilyWorkflowDetail)
        Get
            If Not AppointmentRoom Is Nothing Then
                If m_ShowAll Then
                    Return AppointmentRoom.FamilyWorkflowDetails
                Else
                    Return (From CAP As FamilyWorkflowDetail In AppointmentRoom.FamilyWorkflowDetails
                            Where CAP.AppointmentTime > TormevoDateTime.AddHours(-1)).ToList()
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' First room named exactly "Appointments". Returns Nothing before the first refresh or when no
    ''' room has that name.
    ''' </summary>
    Public ReadOnly Property AppointmentRoom() As Room
        Get
            If Not m_Rooms Is Nothing Then
                Return (From _Room In m_Rooms
                        Where _Room.RoomName = "Appointments").FirstOrDefault()
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' First room named exactly "Waiting Room", with the same Nothing cases as AppointmentRoom.
    ''' </summary>
    Public ReadOnly Property WaitingRoom() As Room
        Get
            If Not m_Rooms Is Nothing Then
                Return (From _Room In m_Rooms
                        Where _Room.RoomName = "Waiting Room").FirstOrDefault()
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Opens the dashboard for the user's selected clinic. With no clinic context, it shows a
    ''' message whose OK handler navigates back and skips Initialize, so the timer, the nav page map
    ''' and the walk-in selector are never created.
    ''' </summary>
    Public Sub New()

        If AppUser.LocationContext = LocationContext.Clinic AndAlso Not AppUser.SelectedClinicLocation Is Nothing Then
            m_ClinicID = AppUser.SelectedClinicLocation.ID
            Initialize()
        Else
            ShowMessageBox("You are not logged into a clinic.", "No Clinic Selected", MessageBoxButton.OK, MessageBoxImage.Exclamation, AddressOf OnOk, False)
        End If

    End Sub

    ''' <summary>
    ''' Opens any clinic by ID. m_LoggedIntoClinic stays True only when the user is in clinic
    ''' context with this same clinic selected, and otherwise the check-in buttons are hidden.
    ''' </summary>
    Public Sub New(ByVal clinicID As Integer)
        m_ClinicID = clinicID
        m_LoggedIntoClinic = AppUser.LocationContext = LocationContext.Clinic AndAlso Not AppUser.SelectedClinicLocation Is Nothing AndAlso AppUser.SelectedClinicLocation.ID = clinicID

        Initialize()
    End Sub

    ''' <summary>
    ''' Loads the nav page map before starting the timer, because the first tick builds Room objects
    ''' from that map. It wires the walk-in selector's pop-up requests to this page's handlers and
    ''' resolves the clinic's display name.
    ''' </summary>
    Private Sub Initialize()
        m_AppointmentTypeToNavPages = AppointmentTypeToNavPage.GetByClinicID(m_ClinicID)
        HelpLink = Help.Clinic_Family_Workflow_Dashboard

        ' Initialize the Family Appointment Selection View Model.
        FamilyAppointmentSelectorVM = New FamilyWalkInAppointment(m_ClinicID)

        ' Add Add Appointment handlers to the Selection View Model, so we can pass the requests back to the pop up. 
        AddHandler FamilyAppointmentSelectorVM.ShowAddParticipant, AddressOf OnShowAddParticipant
        AddHandler FamilyAppointmentSelectorVM.ShowNewFamily, AddressOf OnShowNewFamily
        AddHandler FamilyAppointmentSelectorVM.ShowSearchFamily, AddressOf OnShowFamilySearch
        ' Whenever the selector's grid loads, the dirty flag follows the walk-in panel, so an
        ' expanded panel counts as unsaved work.
        AddHandler FamilyAppointmentSelectorVM.AppointmentGridLoaded, Sub()
                                                                          PageIsDirty = IsWalkInExpanded
                                                                      End Sub

        ' A due time of 0 runs RefreshData at once, then every ClinicDashboardRefreshSeconds
        ' seconds. For example, a setting of 30 gives a period of 30000 ms. System.Threading.Timer
        ' calls back on thread pool threads, not the UI thread.
        m_RefreshTimer = New Timer(Sub(state) RefreshData(), Nothing, 0, SystemConfiguration.Current.ClinicDashboardRefreshSeconds * 1000)

        ' Raised right after the timer starts, possibly before the first refresh has filled
        ' m_Rooms. RefreshData raises both names again once rooms exist.
        Me.RaisePropertyChanged("AppointmentRoom")
        Me.RaisePropertyChanged("ClinicAppointments")

        Dim ClinicNamesAndAlternateIds = AppUserSearch.ClinicNamesAndAlternateIds
        ' Display name is "AlternateId - ClinicName" from the entry whose ID matches this clinic.
        ' For example, alternate ID 12 with the name Northside gives "12 - Northside".
        Dim _Clinic = (From x In ClinicNamesAndAlternateIds Where x.ID = m_ClinicID Select x).FirstOrDefault()
        m_ClinicName = _Clinic.AlternateId & " - " & _Clinic.ClinicName

    End Sub

#Region "Workflow Dashboard Tab"

    ''' <summary>
    ''' Loads today's summary counts, then the clinic's rooms with details for a window from one
    ''' hour before to one hour after the current time. It wraps each room in a Room, which regroups
    ''' the rows per family. The timer, RefreshCommand and both check-in and check-out confirmations
    ''' all call it.
    ''' </summary>
    Private Sub RefreshData()

        ' Load data for summary information
        m_AppointmentSummary = ClinicAppointmentSummary.GetByClinicID(m_ClinicID, TormevoDate.Today.Date)

        ' Built locally and assigned to m_Rooms only once complete, so bound properties never see
        ' a partly filled list.
        Dim _Rooms As New List(Of Room)

        ' Load data for individual rooms
        Dim _RoomList As List(Of ClinicRoom) = ClinicRoom.GetByClinicIDWithDetails(m_ClinicID,
            TormevoDateTime.AddHours(-1), TormevoDateTime.AddHours(1))

        For Each _Clinic As ClinicRoom In _RoomList
            _Rooms.Add(New Room(_Clinic, m_AppointmentTypeToNavPages))
        Next

        m_Rooms = _Rooms

        ' Every property derived from m_Rooms or m_AppointmentSummary has to be named here. A new
        ' derived property left out would not update when the data refreshes.
        Me.RaisePropertyChanged("ClinicRooms", "AppointmentRoom", "ClinicAppointments", "WaitingRoom",
                                "Appointments", "CheckedIn", "InProgress", "Completed")

    End Sub

    ''' <summary>
    ''' Takes the family name from the first matching row across all rooms for the confirmation
    ''' text. The family ID travels through ShowMessageBox and comes back as PassedParameter in
    ''' OnCheckInFamilyConfirmed.
    ''' </summary>
    Private Sub CheckInFamily(ByVal familyID As Integer)

        Dim _FamilyName As String = (From _Room In m_Rooms
                                     From _Detail In _Room.FamilyWorkflowDetails
                                     Where _Detail.FamilyID = familyID
                                     Select _Detail.FamilyName).First()
        ShowMessageBox("Are you sure you want to check-in the " & _FamilyName & " family?", "Confirm Check-In", MessageBoxButton.YesNo, MessageBoxImage.Question, familyID, AddressOf OnCheckInFamilyConfirmed, True, False)

    End Sub

    ''' <summary>
    ''' Same lookup as CheckInFamily, with the confirmed result going to OnCheckOutFamilyConfirmed.
    ''' </summary>
    Private Sub CheckOutFamily(ByVal familyID As Integer)

        Dim _FamilyName As String = (From _Room In m_Rooms
                                     From _Detail In _Room.FamilyWorkflowDetails
                                     Where _Detail.FamilyID = familyID
                                     Select _Detail.FamilyName).First()
        ShowMessageBox("Are you sure you want to check-out the " & _FamilyName & " family?", "Confirm Check-Out", MessageBoxButton.YesNo, MessageBoxImage.Question, familyID, AddressOf OnCheckOutFamilyConfirmed, True, False)

    End Sub

    ''' <summary>
    ''' Acts only on Yes. It checks in every member appointment of the family with the current time,
    ''' then refreshes so the family moves on screen.
    ''' </summary>
    Private Sub OnCheckInFamilyConfirmed(ByVal arg As MessageBoxButtonPressedEventArgs)
        If arg.Result = MessageBoxResult.Yes Then

            ' Get all of the appointments for the family
            Dim _FamilyID As Integer = arg.PassedParameter
            ' Only the Appointments room is searched, so members listed in other rooms are not
            ' part of this check-in.
            Dim _CAppointmentIDs As List(Of Integer) = (From _D As FamilyWorkflowDetail In AppointmentRoom.FamilyWorkflowDetails
                                                        Where _D.FamilyID = _FamilyID
                                                        From _M As FamilyMember In _D.FamilyMembers
                                                        Select _M.AppointmentID).ToList

            ' Check in the appointments
            AppointmentTiming.CheckInFamily(m_ClinicID, _CAppointmentIDs, _FamilyID, TormevoDateTime.Now)

            ' Refresh the data so that it is updated on the screen
            RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Acts only on Yes. It gathers the family's member appointments from the waiting room and from
    ''' every ordinary room, but not from the Appointments room, checks them out with the current
    ''' time, and refreshes.
    ''' </summary>
    Private Sub OnCheckOutFamilyConfirmed(ByVal arg As MessageBoxButtonPressedEventArgs)
        If arg.Result = MessageBoxResult.Yes Then

            ' Get all of the appointments for the family
            Dim _FamilyID As Integer = arg.PassedParameter
            Dim _AIDs1 As IEnumerable(Of Integer) = (From _D In WaitingRoom.FamilyWorkflowDetails
                                                    Where _D.FamilyID = _FamilyID
                                                    From _M In _D.FamilyMembers
                                                    Select _M.AppointmentID)
            Dim _AIDs2 As IEnumerable(Of Integer) = (From _Room In ClinicRooms
                                                    From _D In _Room.FamilyWorkflowDetails
                                                    Where _D.FamilyID = _FamilyID
                                                    From _M In _D.FamilyMembers
                                                    Select _M.AppointmentID)
            ' Merges the two ID sets with duplicates removed, so a member listed in two rooms is
            ' checked out once. For example, {4, 5} and {5, 9} give {4, 5, 9}.
            Dim _CAppointmentIDs As List(Of Integer) = (From _A In _AIDs1.Union(_AIDs2)
                                                        Distinct).ToList

            ' Check out the appointments
            AppointmentTiming.CheckOutFamily(m_ClinicID, _CAppointmentIDs, TormevoDateTime.Now)

            ' Refresh the data so that it is updated on the screen
            RefreshData()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Disposing the timer stops further refreshes after the page unloads. The timer is Nothing
    ''' when the parameterless constructor skipped Initialize, hence the check.
    ''' </summary>
    Public Overrides Sub Unload()
        MyBase.Unload()
        If Not m_RefreshTimer Is Nothing Then
            m_RefreshTimer.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' OK handler for the no-clinic message. It leaves the page by publishing a navigate-back
    ''' event.
    ''' </summary>
    Private Sub OnOk(ByVal e As MessageBoxButtonPressedEventArgs)
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#Region "Overridde"

    ''' <summary>
    ''' Validates the selected walk-ins, checks for duplicate future appointments for the same
    ''' people, and then either saves them or opens the duplicate dialog.
    ''' </summary>
    Private Sub AddWalkIn()

        ' Clears the selector's previous error before revalidating. The error summary is hidden
        ' only when no other errors remain.
        ClearValidationErrors("FamilyAppointmentSelectorVM")

        If ValidationErrors.Count = 0 Then
            IsValidationErrorSummaryVisible = False
        End If

        ' Does nothing without at least one selected appointment. AddWalkInCommand's CanExecute
        ' applies the same test.
        If (Not FamilyAppointmentSelectorVM Is Nothing AndAlso Not FamilyAppointmentSelectorVM.SelectedAppointments Is Nothing AndAlso
            FamilyAppointmentSelectorVM.SelectedAppointments.Count > 0) Then

            Dim _ErrorMessage As String = Nothing

            ' First validate that everything is filled in and then save the walk in appointmens. 
            If (FamilyAppointmentSelectorVM.Validate(_ErrorMessage)) Then
                Dim _WalkInAppointments As New List(Of Tormevo.Model.Appointment)
                ' Start the walk in appointment at the closest 15 minute interval
                Dim _StartTime As TimeSpan = TormevoDateTime.TimeOfDay
                Dim _TimeUnit As New TimeSpan(0, 1, 0)
                ' Rounds the current time down to a quarter hour by stepping back one minute at a
                ' time, leaving the seconds as they are. For example, 10:37:42 becomes 10:30:42. A
                ' selected duration of 30 minutes then gives an end time of 11:00:42.
                While (_StartTime.Minutes Mod 15 <> 0)
                    _StartTime = _StartTime.Subtract(_TimeUnit)
                End While

                ' Check if there are any duplicate future appointments.
                Dim startDate As Date = TormevoDate.Today.Date
                ' The duplicate search covers today through today plus
                ' DuplicateAppointmentsRestrictionNumberOfDays days. For example, a setting of 30
                ' ends the window 30 days from today.
                Dim endDate As Date = startDate.AddDays(SystemConfiguration.Current.DuplicateAppointmentsRestrictionNumberOfDays)

                'for each appointment chosen, create the walk in appointment object. 
                For Each _Appointment As AppointmentTypeSearchFilter In FamilyAppointmentSelectorVM.SelectedAppointments
                    ' Every selection becomes a pending walk-in for today at this clinic. All of
                    ' them share the same rounded start time, and each is marked as made at
                    ' check-in.
                    Dim _WalkInAppointment As Tormevo.Model.Appointment = New Tormevo.Model.Appointment() With {
                        .IsWalkIn = True,
                        .LanguageSpokenID = 1,
                        .FamilyID = _Appointment.SelectedIndividual.FamilyID(),
                        .IndividualID = _Appointment.SelectedIndividual.ID(),
                        .ClinicID = m_ClinicID,
                        .ScheduledDate = TormevoDate.Today,
                        .ScheduledStartTime = _StartTime,
                        .ScheduledEndTime = _StartTime.Add(New TimeSpan(0, _Appointment.SelectedAppointmentTime.TimeValue(), 0)),
                        .AppointmentTypeID = _Appointment.SelectedAppointmentType.ID(),
                        .AppointmentStatusID = AppointmentStatus.Pending,
                        .IsHighRisk = _Appointment.IsHighRisk,
                        .AppointmentMadeTypeID = AppointmentmadeType.CheckIn
                    }
                    _WalkInAppointments.Add(_WalkInAppointment)

                Next

                'At this point, we have a list of walk in appointments to save
                'get the list of people we'll be searching for
                Dim _DuplicateClientAppointments As New Dictionary(Of Integer, List(Of String))
                ' Builds a map from individual ID to the type names of that person's new walk-ins.
                ' A second selection for the same person appends to the existing list. For
                ' example, two selections for individual 5 give key 5 with two names.
                For Each _Appointment In _WalkInAppointments
                    Dim _ClientId As Integer = _Appointment.IndividualID
                    If _DuplicateClientAppointments.Count > 0 AndAlso
                        _DuplicateClientAppointments.Any(Function(_I) _I.Key = _ClientId) Then
                        _DuplicateClientAppointments.Where(Function(_IA) _IA.Key = _ClientId).Single().Value.Add(_Appointment.AppointmentType.Name)
                    Else
                        Dim _StringList As New List(Of String)
                        _StringList.Add(_Appointment.AppointmentType.Name)
                        _DuplicateClientAppointments.Add(_ClientId, _StringList)
                    End If
                Next

                ' Check to see if we need to raise an error message and popup.
                Dim _FamilyId As Integer = _WalkInAppointments.First().FamilyID()
                ' GET list of future duplicate appointments
                Dim _FutureDuplicateAppointments As List(Of Tormevo.Model.Appointment) = AppointmentModule.FindFutureDuplicateAppointments(startDate, endDate, _FamilyId, _DuplicateClientAppointments)

                ' The family of the first walk-in is used for the whole duplicate search. The list
                ' shown in the dialog is rebuilt on each call, so the choices made there match
                ' only this attempt's duplicates.
                m_DuplicateAppointmentsList = New List(Of Appointment)

                ' When duplicates are found, nothing is saved on this path, because saving happens
                ' only in the Else branch. After the dialog trims the selection, the walk-ins are
                ' saved only if AddWalkIn runs again.
                If Not _FutureDuplicateAppointments Is Nothing AndAlso _FutureDuplicateAppointments.Count > 0 Then
                    For Each _Appointment In _FutureDuplicateAppointments
                        ' Each model appointment is wrapped in an Appointment view model for
                        ' display in the dialog.
                        Dim _DuplicateAppointmentVM As New Appointment(_Appointment)
                        m_DuplicateAppointmentsList.Add(_DuplicateAppointmentVM)
                    Next

                    ' Create duplicate appointment dialog

                    m_DuplicateAppointments = New ManageDuplicateAppointments(m_DuplicateAppointmentsList)

                    m_DuplicateAppointments.ShowPopup = True

                    ' Handlers are attached to the newly created dialog each time, so a previous
                    ' dialog's handlers do not affect this one.
                    AddHandler m_DuplicateAppointments.SelectedToKeepDuplicateAppointments, AddressOf OnSelectedToKeepDuplicateAppointmentsInManageDuplicateAppointments
                    AddHandler m_DuplicateAppointments.ClosePopup, AddressOf OnManageDuplicateAppointmentsPopupClosed

                    RaisePropertyChanged("DuplicateAppointments")
                    Me.IsDuplicateAppointmentsPopupVisible = True
                Else
                    ' No duplicates, so the walk-ins are saved. The method then clears the
                    ' selector, collapses the walk-in panel, sets the dirty flag from whether a
                    ' family is still selected, and refreshes the rooms.
                    Tormevo.Model.Appointment.CheckInWalkInAppointments(_WalkInAppointments)
                    FamilyAppointmentSelectorVM.Clear()
                    IsWalkInExpanded = False
                    PageIsDirty() = IsWalkInFamilySelected
                    RefreshData()
                End If
            Else
                ' Validate's message is stored under the selector key, and the next call clears it
                ' at the top.
                AddValidationError("FamilyAppointmentSelectorVM", _ErrorMessage, MessageType.Erratum)
                IsValidationErrorSummaryVisible = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Fetches the meeting link for the appointment. A blank link only posts a status message.
    ''' Otherwise the link goes to Process.Start, and any exception becomes a warning status
    ''' message.
    ''' </summary>
    Private Sub OnTelehealthMeeting(ByVal AppointmentID As Integer)
        Dim _MeetingLink As String = TelehealthPortalData.GetTelehealthGoogleMeetLink(AppointmentID)

        If String.IsNullOrWhiteSpace(_MeetingLink) Then
            PostStatusMessage("No video link available.")
            Return
        End If

        Try
            Dim p As Process = Process.Start(_MeetingLink)
        Catch ex As Exception
            PostStatusMessage("Google Meeting Link error.", StatusMessageTypeEnum.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Leaves the dashboard by publishing a navigate-back event.
    ''' </summary>
    Private Sub Cancel()
        EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

#End Region


#Region "New Family Pop up"

    ''' <summary>
    ''' New-family pop-up view model, replaced each time OnShowNewFamily runs.
    ''' </summary>
    Public Property NewFamily() As ApplicantVM

    ''' <summary>
    ''' Get/set Flag that determines whether the dashboard should only show "current" ciients appointments or whether it should show "current" and future appointments.
    ''' </summary>
    Public Property ShowAll() As Boolean
        Get
            Return m_ShowAll
        End Get
        Set(ByVal value As Boolean)
            m_ShowAll = value
            ' Raising ClinicAppointments as well makes the view read the list again with or
            ' without the one-hour cut-off.
            RaisePropertyChanged("ShowAll", "ClinicAppointments")
        End Set
    End Property

    ''' <summary>
    ''' Dialog from the latest AddWalkIn that found duplicates. It is Nothing until one has.
    ''' </summary>
    Private m_DuplicateAppointments As ManageDuplicateAppointments

    Public ReadOnly Property DuplicateAppointments() As ManageDuplicateAppointments
        Get
            Return m_DuplicateAppointments
        End Get
    End Property

    Private m_IsDuplicateAppointmentsPopupVisible As Boolean
    Public Property IsDuplicateAppointmentsPopupVisible As Boolean
        Get
            Return m_IsDuplicateAppointmentsPopupVisible
        End Get
        Set(value As Boolean)
            m_IsDuplicateAppointmentsPopupVisible = value
            RaisePropertyChanged("IsDuplicateAppointmentsPopupVisible")
        End Set
    End Property

    ''' <summary>
    ''' View models shown in the duplicate dialog.
    ''' OnSelectedToKeepDuplicateAppointmentsInManageDuplicateAppointments resolves the IDs it
    ''' receives against this list.
    ''' </summary>
    Private m_DuplicateAppointmentsList As List(Of Appointment)

    Private m_ClinicName As String
    Public ReadOnly Property ClinicName() As String
        Get
            Return m_ClinicName
        End Get
    End Property

    ''' <summary>
    ''' Read from ClinicConfiguration.Current on every access rather than from m_ClinicID.
    ''' </summary>
    Public ReadOnly Property IsClinicResourceBased As Boolean
        Get
            Return ClinicConfiguration.Current.UsesResourceBasedTemplates
        End Get
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Each command getter returns a new RelayCommand on every read. Adding a walk-in needs the
    ''' new-family pop-up closed, a writable page, and at least one selected appointment.
    ''' </summary>
    Public ReadOnly Property AddWalkInCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) AddWalkIn(), Function() Not Me.IsNewFamilyVisible And Not Me.PageIsReadOnly AndAlso
                                        (Not FamilyAppointmentSelectorVM Is Nothing AndAlso Not FamilyAppointmentSelectorVM.SelectedAppointments Is Nothing AndAlso
                                            FamilyAppointmentSelectorVM.SelectedAppointments.Any()))
        End Get
    End Property

    ''' <summary>
    ''' The command parameter is the family ID, forwarded to CheckInFamily for confirmation. The
    ''' command is disabled on a read-only page or while the new-family pop-up is open.
    ''' </summary>
    Public ReadOnly Property CheckInFamilyCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) CheckInFamily(o), Function() Not Me.IsNewFamilyVisible And Not Me.PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' The command parameter is the family ID, and the command has the same enable rule as
    ''' check-in.
    ''' </summary>
    Public ReadOnly Property CheckOutFamilyCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) CheckOutFamily(o), Function() Not Me.IsNewFamilyVisible And Not Me.PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Manual refresh outside the timer, blocked only while the new-family pop-up is open.
    ''' </summary>
    Public ReadOnly Property RefreshCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) RefreshData(), Function() Not Me.IsNewFamilyVisible)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) Cancel(), Function() Not Me.IsNewFamilyVisible)
        End Get
    End Property

    ''' <summary>
    ''' Needs BeginApplication access and takes the family ID as its parameter. Unlike most commands
    ''' here, the new-family pop-up does not block it.
    ''' </summary>
    Public ReadOnly Property OpenFamilyCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) NavigateToFamily(o), Function() SecurityManager.HasAccess(TormevoFeature.BeginApplication))
        End Get
    End Property

    ''' <summary>
    ''' Same access rule as OpenFamilyCommand, but it opens the applicant view for an online family.
    ''' </summary>
    Public ReadOnly Property OpenOnlineFamilyCommand As ICommand
        Get
            Return New RelayCommand(Sub(o) NavigateToOnlineFamily(o), Function() SecurityManager.HasAccess(TormevoFeature.BeginApplication))
        End Get
    End Property

    Public ReadOnly Property TelehealthMeetingCommand As ICommand
        Get
            ' The command parameter is the appointment ID whose meeting link is opened.
            Return New RelayCommand(Sub(o) OnTelehealthMeeting(o), Function() Not Me.IsNewFamilyVisible)
        End Get
    End Property

#End Region


#Region "Show Family vs Individual Options"

    Private m_IsNewFamilyVisible As Boolean = False

    ''' <summary>
    ''' The setter detects only a change from True to False. On that close, it restores the mode
    ''' saved by OnShowNewFamily: 3 maps to Normal, 1 maps to InErrorFields, and any other value
    ''' maps to RequiredFields.
    ''' </summary>
    Public Property IsNewFamilyVisible() As Boolean
        Get
            Return m_IsNewFamilyVisible
        End Get
        Set(ByVal value As Boolean)
            Dim _HasClosed As Boolean = m_IsNewFamilyVisible AndAlso Not value
            m_IsNewFamilyVisible = value

            If _HasClosed Then
                Select Case m_CurrrentKeyboardTabNavigationMode
                    Case 3
                        EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.Normal)
                    Case 1
                        EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.InErrorFields)
                    Case Else
                        EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.RequiredFields)
                End Select
            End If

            RaisePropertyChanged("IsNewFamilyVisible")
        End Set
    End Property

    ''' <summary>
    ''' Saves the current navigation mode, switches to required-field navigation and builds a fresh
    ''' ApplicantVM with its handlers attached. A successful save goes to OnFamilySelected, and the
    ''' pop-up's hide request closes it through IsNewFamilyVisible.
    ''' </summary>
    Public Sub OnShowNewFamily()
        m_CurrrentKeyboardTabNavigationMode = CurrentNavigationMode
        EventService.GetEvent(Of SetNavigationMode).Publish(NavigationModes.RequiredFields)
        NewFamily = New ApplicantVM(Me)
        AddHandler NewFamily.FamilySaveSuccessful, AddressOf OnFamilySelected
        AddHandler NewFamily.ApplicantControlVM.OnDuplicateParticipantResultsShowOrHide, Sub(visible)
                                                                                             IsNewFamilyDuplicateSearchResultsPopupVisible = visible
                                                                                         End Sub
        AddHandler NewFamily.HidePopup, Sub() IsNewFamilyVisible = False
        RaisePropertyChanged("NewFamily")

        ' Set last, after the new view model is wired and announced.
        IsNewFamilyVisible = True

    End Sub

#End Region

    Private m_IsNewFamilyDuplicateSearchResultsPopupVisible As Boolean
    Public Property IsNewFamilyDuplicateSearchResultsPopupVisible() As Boolean
        Get
            Return m_IsNewFamilyDuplicateSearchResultsPopupVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsNewFamilyDuplicateSearchResultsPopupVisible = value
            RaisePropertyChanged("IsNewFamilyDuplicateSearchResultsPopupVisible")
        End Set
    End Property

#Region "Select Family"
    ''' <summary>
    ''' Shared by the new-family save and the family search pop-up. It hands the selection to the
    ''' walk-in selector and closes the new-family pop-up, which restores the navigation mode
    ''' through the setter. It then marks the page dirty while a family is selected.
    ''' </summary>
    Public Sub OnFamilySelected(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
        FamilyAppointmentSelectorVM.OnFamilySelected(sender, e)
        Me.IsNewFamilyVisible = False

        PageIsDirty = IsWalkInFamilySelected

    End Sub

    Public Property SelectFamilyVM As SelectFamily
    ''' <summary>
    ''' The search view model is created once and reused. Its handler is attached only at creation,
    ''' so one selection calls OnFamilySelected once. When the pop-up is reopened with earlier
    ''' results, the search is reloaded.
    ''' </summary>
    Private Sub OnShowFamilySearch()
        If (SelectFamilyVM Is Nothing) Then
            SelectFamilyVM = New SelectFamily()
            SelectFamilyVM.FamilySearchVM.IsOnlineApplicantOnlyFilterAvailable = True
            AddHandler SelectFamilyVM.FamilySelected, AddressOf OnFamilySelected
        End If

        SelectFamilyVM.ShowPopup = True
        If Not SelectFamilyVM.FamilySearchVM.SearchResults Is Nothing AndAlso
            SelectFamilyVM.FamilySearchVM.SearchResults.Count > 0 Then
            SelectFamilyVM.ReloadFamilySearch()
        End If
        RaisePropertyChanged("SelectFamilyVM")

    End Sub

    Private m_IsWalkInExpanded As Boolean
    Public Property IsWalkInExpanded() As Boolean
        Get
            Return m_IsWalkInExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsWalkInExpanded = value
            RaisePropertyChanged("IsWalkInExpanded")
        End Set
    End Property

    ''' <summary>
    ''' False when the selector was never created, as on the no-clinic path.
    ''' </summary>
    Public ReadOnly Property IsWalkInFamilySelected() As Boolean
        Get
            Return Not FamilyAppointmentSelectorVM Is Nothing AndAlso FamilyAppointmentSelectorVM.IsFamilySelected
        End Get
    End Property

#End Region


#Region "Add Participant Pop up"

    ''' <summary>
    ''' Add-participant pop-up view model, replaced each time OnShowAddParticipant runs.
    ''' </summary>
    Public Property AddParticipant() As ApplicantControl
    Public Property FamilyAppointmentSelectorVM() As FamilyWalkInAppointment

    Private m_IsAddParticipantDuplicateSearchResultsPopupVisible As Boolean
    Public Property IsAddParticipantDuplicateSearchResultsPopupVisible() As Boolean
        Get
            Return m_IsAddParticipantDuplicateSearchResultsPopupVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsAddParticipantDuplicateSearchResultsPopupVisible = value
            RaisePropertyChanged("IsAddParticipantDuplicateSearchResultsPopupVisible")
        End Set
    End Property

    ''' <summary>
    ''' Ignores a Nothing family. Foster families use the overload that also passes IsFoster. The
    ''' pop-up shares this page's MessageBoxVM, which is created here if it does not exist yet.
    ''' </summary>
    Private Sub OnShowAddParticipant(ByVal selectedFamily As Family)

        If Not selectedFamily Is Nothing Then
            Dim individuals As ObservableCollection(Of ApplicantListMemberVM)
            individuals = New ObservableCollection(Of ApplicantListMemberVM)(selectedFamily.AllIndividuals.Select(Function(e) New ApplicantListMemberVM(e)))

            If selectedFamily.IsFoster Then
                AddParticipant = New ApplicantControl(selectedFamily, individuals, selectedFamily.IsFoster, selectedFamily.PhysicalAddress)
            Else
                AddParticipant = New ApplicantControl(selectedFamily, individuals, selectedFamily.PhysicalAddress)
            End If

            If MessageBoxVM Is Nothing Then
                MessageBoxVM = New MessageBoxVM()
            End If
            AddParticipant.MessageBoxVM = MessageBoxVM

            AddParticipant.ShowPopup = True

            ' Closing the pop-up through its OK event goes to OnAddParticipantPopupClosed.
            AddHandler AddParticipant.OKCommand, AddressOf OnAddParticipantPopupClosed
            AddHandler AddParticipant.OnDuplicateParticipantResultsShowOrHide, Sub(visible)
                                                                                   IsAddParticipantDuplicateSearchResultsPopupVisible = visible
                                                                               End Sub
            RaisePropertyChanged("AddParticipant")
        End If

    End Sub

    ''' <summary>
    ''' Hides the pop-up and reloads the selector's family so the new participant can be chosen for
    ''' a walk-in, then updates the dirty flag.
    ''' </summary>
    Private Sub OnAddParticipantPopupClosed()
        AddParticipant.ShowPopup = False
        FamilyAppointmentSelectorVM.ReloadFamily()

        RaisePropertyChanged("AddParticipant")

        PageIsDirty = IsWalkInFamilySelected
    End Sub

    ''' <summary>
    ''' Makes the family current, picks its selected individual, works out which page to open from
    ''' the dashboard rows, and navigates there. The loading indicator wraps the whole sequence.
    ''' </summary>
    Private Sub NavigateToFamily(ByVal familyID As Integer)

        ' Turned on here and turned off at the end whether or not the family was found.
        EventService.GetEvent(Of PageLoading).Publish(True)

        ' The family comes from the cache by ID. A Nothing result skips everything except turning
        ' the loading indicator off.
        Dim _Family As Family = Cache.Retrieve(Of Family)(familyID)

        If Not _Family Is Nothing Then
            ' The family is the current family of the participant pages opened below.
            EventService.GetEvent(Of UpdateCurrentFamilyEvent).Publish(_Family)

            Dim _SelectedIndividual As Individual = Nothing
            ' Publishes the family's selected individual as the current applicant when the family
            ' has members.
            If _Family.AllIndividuals.Count > 0 Then
                _SelectedIndividual = _Family.SetSelectedIndividual(True)
                If Not _SelectedIndividual Is Nothing Then
                    EventService.GetEvent(Of UpdateCurrentApplicantEvent).Publish(_SelectedIndividual)
                End If
            End If

            Dim _NavPageID As Integer = DetermineNavPageID(familyID)

            ' Determine Next/Current Page for Application
            Select Case _NavPageID
                ' Either page of this pair is resolved by the selected individual. A child gets
                ' ChildEnrollment, a woman gets WomensHealthExam, and anyone else or no individual
                ' gets ReportCard. For example, a next page of WomensHealthExam with a child
                ' selected opens ChildEnrollment.
                Case NavPages.ChildEnrollment, NavPages.WomensHealthExam
                    If _SelectedIndividual Is Nothing Then
                        _NavPageID = NavPages.ReportCard
                    ElseIf _SelectedIndividual.IsChild Then
                        _NavPageID = NavPages.ChildEnrollment
                    ElseIf _SelectedIndividual.IsWoman Then
                        _NavPageID = NavPages.WomensHealthExam
                    Else
                        _NavPageID = NavPages.ReportCard
                    End If
                ' Same resolution for the diagnostic pages, with DiagnosticIDQuestionnaire as the
                ' fallback.
                Case NavPages.DiagnosticIDChild, NavPages.DiagnosticIDWoman
                    If _SelectedIndividual Is Nothing Then
                        _NavPageID = NavPages.DiagnosticIDQuestionnaire
                    ElseIf _SelectedIndividual.IsChild Then
                        _NavPageID = NavPages.DiagnosticIDChild
                    ElseIf _SelectedIndividual.IsWoman Then
                        _NavPageID = NavPages.DiagnosticIDWoman
                    Else
                        _NavPageID = NavPages.DiagnosticIDQuestionnaire
                    End If
            End Select

            ' The chosen ID is matched against the full nav page list, and when no page matches,
            ' no navigation happens.
            Dim _NavPages As IList(Of NavPage) = NavPage.GetNavPages()
            Dim _NewPage As NavPage = (From _Page In _NavPages Where _Page.ID = _NavPageID).SingleOrDefault()

            If Not _NewPage Is Nothing Then
                EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(_NewPage.View)
            End If

        End If

        EventService.GetEvent(Of PageLoading).Publish(False)

    End Sub

    ''' <summary>
    ''' Searches the ordinary rooms first and returns the NextNavPageID of the first row for the
    ''' family. Failing that, it takes the first nav page mapped to the family's waiting-room
    ''' appointment type. Everything else gives ReportCard.
    ''' </summary>
    Private Function DetermineNavPageID(ByVal familyID As Integer) As Integer

        For Each _Room As Room In ClinicRooms
            Dim _WorkflowDetail As FamilyWorkflowDetail = (From _Detail As FamilyWorkflowDetail In _Room.FamilyWorkflowDetails
                                                           Where _Detail.FamilyID = familyID).FirstOrDefault()
            If Not _WorkflowDetail Is Nothing Then
                Return _WorkflowDetail.NextNavPageID
            End If
        Next

        Dim _WaitingWorkflowDetail As FamilyWorkflowDetail =
            (From _Detail As FamilyWorkflowDetail In WaitingRoom.FamilyWorkflowDetails
             Where _Detail.FamilyID = familyID).FirstOrDefault()
        If Not _WaitingWorkflowDetail Is Nothing Then
            ' For example, appointment type 7 mapped to [12, 15] gives 12. A type with no entry,
            ' or with an empty list, gives 0, which falls back to ReportCard.
            Dim _NavPageID As Integer = If(m_AppointmentTypeToNavPages.ContainsKey(_WaitingWorkflowDetail.AppointmentTypeID),
                                           m_AppointmentTypeToNavPages(_WaitingWorkflowDetail.AppointmentTypeID).FirstOrDefault(),
                                           0)
            Return If(_NavPageID > 0, _NavPageID, NavPages.ReportCard)
        End If

        Return NavPages.ReportCard

    End Function

    ''' <summary>
    ''' Loads the family with Family.GetFamily rather than from the cache and opens ApplicantView
    ''' with a new ApplicantVM built for it.
    ''' </summary>
    Private Sub NavigateToOnlineFamily(ByVal familyID As Integer)
        Dim _Family As Family = Family.GetFamily(familyID)

        If Not _Family Is Nothing Then

            Dim _NewPage As New NavMgrNavigationPayload With {
              .View = "ApplicantView",
              .ViewModel = New ApplicantVM(_Family, Nothing)
          }
            EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(_NewPage)

        End If

    End Sub

    ''' <summary>
    ''' Receives the IDs of the existing appointments the user chose to keep. For each one, it
    ''' removes the first selected walk-in with the same type name and individual through the
    ''' selector's remove command, so the existing appointment is kept instead. For example, keeping
    ''' individual 5's existing appointment of type A removes the new type A walk-in for individual
    ''' 5.
    ''' </summary>
    Private Sub OnSelectedToKeepDuplicateAppointmentsInManageDuplicateAppointments(ByVal DuplicateAppointmentIDs As List(Of Integer))

        If Not m_DuplicateAppointmentsList Is Nothing AndAlso m_DuplicateAppointmentsList.Count > 0 Then
            For Each _AppointmentID In DuplicateAppointmentIDs
                Dim _Appointment As Appointment = (From _A In m_DuplicateAppointmentsList Where _A.ID = _AppointmentID).SingleOrDefault()

                If Not _Appointment Is Nothing Then
                    Dim _ApppointmentToRemove As AppointmentTypeSearchFilter = (From _A In Me.FamilyAppointmentSelectorVM.SelectedAppointments
                                                                                Where _A.SelectedAppointmentType.Name = _Appointment.AppointmentType.Name AndAlso
                                                                            _A.SelectedIndividual.ID = _Appointment.Individual.ID).FirstOrDefault()

                    If Not _ApppointmentToRemove Is Nothing Then
                        Me.FamilyAppointmentSelectorVM.RemoveAppointmentCommand.Execute(_ApppointmentToRemove)

                        ' Break out if all of the appointments were removed.
                        If FamilyAppointmentSelectorVM.SelectedAppointments Is Nothing OrElse
                            FamilyAppointmentSelectorVM.SelectedAppointments.Count = 0 Then
                            ' Stops early once the selection is empty, since nothing is left to
                            ' match.
                            Exit For
                        End If
                    End If
                End If
            Next

            RaisePropertyChanged("FamilyAppointmentSelectorVM")
        End If

    End Sub

    ''' <summary>
    ''' Hides the dialog and clears the page flag that shows it.
    ''' </summary>
    Private Sub OnManageDuplicateAppointmentsPopupClosed()
        m_DuplicateAppointments.ShowPopup = False
        IsDuplicateAppointmentsPopupVisible = False
    End Sub

#End Region

#Region "Room"

    ''' <summary>
    ''' One room's contents, regrouped into one entry per family.
    ''' </summary>
    Public Class Room

        Public Property RoomName As String
        Public Property FamilyWorkflowDetails As List(Of FamilyWorkflowDetail)

        Public Sub New(ByVal room As ClinicRoom, ByVal apptTypeToNavPages As Dictionary(Of Integer, List(Of Integer)))
            RoomName = room.ClinicRoomName
            FamilyWorkflowDetails = New List(Of FamilyWorkflowDetail)

            If Not room.ClinicRoomDetails Is Nothing Then
                ' Groups the rows by family. The earliest row supplies the family-level fields,
                ' including FamilyName from ParentGuardian1Name, and every row becomes a member.
                ' For example, rows at 9:00, 9:15 and 9:30 give one entry timed 9:00 with three
                ' members.
                Dim _FamilyGroups = room.ClinicRoomDetails.GroupBy(Function(_D) _D.FamilyID)

                For Each _FamilyGroup In _FamilyGroups
                    Dim _FirstDetail As ClinicRoom.ClinicRoomDetail = _FamilyGroup.OrderBy(Function(_D) _D.AppointmentTime).First()

                    Dim _WorkflowDetail As New FamilyWorkflowDetail With {
                        .AppointmentID = _FirstDetail.AppointmentID,
                        .FamilyID = _FirstDetail.FamilyID,
                        .FamilyName = _FirstDetail.ParentGuardian1Name,
                        .OnlineApplicantStatusID = _FirstDetail.OnlineApplicantStatusID,
                        .IsOnlineApplicant = _FirstDetail.IsOnlineApplicant,
                        .NextNavPageID = _FirstDetail.NextNavPageID,
                        .AppointmentTypeID = _FirstDetail.AppointmentTypeID,
                        .AppointmentType = _FirstDetail.AppointmentType,
                        .AppointmentTime = _FirstDetail.AppointmentTime,
                        .CheckInTime = _FirstDetail.CheckInTime,
                        .WicStaffName = _FirstDetail.WicStaffName
                    }

                    For Each _Detail As ClinicRoom.ClinicRoomDetail In _FamilyGroup
                        ' Made-type ID 3 is what this code treats as a telehealth appointment, and
                        ' FamilyWorkflowDetail.IsTelehealthAppointment uses the same test.
                        _WorkflowDetail.FamilyMembers.Add(New FamilyMember With {
                            .IndividualID = _Detail.IndividualID,
                            .Name = _Detail.Name,
                            .IsWalkIn = _Detail.IsWalkIn,
                            .AppointmentType = _Detail.AppointmentType,
                            .AppointmentTime = _Detail.AppointmentTime,
                            .AppointmentID = _Detail.AppointmentID,
                            .SpecialNeed = _Detail.SpecialNeed,
                            .WicStaffName = _Detail.WicStaffName,
                            .AppointmentMadeTypeName = _Detail.AppointmentMadeTypeName,
                            .AppointmentMadeTypeID = _Detail.AppointmentMadeTypeID,
                            .IsTelehealthAppointment = _Detail.AppointmentMadeTypeID = 3
                        })
                    Next

                    FamilyWorkflowDetails.Add(_WorkflowDetail)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Room is not a view model, so its meeting handler posts status messages to
        ''' NavigationManager.CurrentViewModel. Otherwise it follows the same link and Process.Start
        ''' steps as OnTelehealthMeeting.
        ''' </summary>
        Public ReadOnly Property TelehealthMeetingRoomCommand As ICommand
            Get
                Return New RelayCommand(Sub(o) OnTelehealthMeetingRoom(o))
            End Get
        End Property

        Private Sub OnTelehealthMeetingRoom(ByVal AppointmentID As Integer)
            Dim _MeetingLink As String = TelehealthPortalData.GetTelehealthGoogleMeetLink(AppointmentID)
            Dim _CurrentViewModel As ViewModelBase = NavigationManager.CurrentViewModel

            If String.IsNullOrWhiteSpace(_MeetingLink) Then
                _CurrentViewModel?.PostStatusMessage("No video link available.")
            Else
                Try
                    Dim p As Process = Process.Start(_MeetingLink)
                Catch ex As Exception
                    _CurrentViewModel.PostStatusMessage("Google Meeting Link error.", StatusMessageTypeEnum.Warning)
                End Try
            End If
        End Sub

    End Class

#End Region

#Region "Family Workflow Detail"

    ''' <summary>
    ''' One family's entry in a room. Most fields are copied from the family's earliest row, and the
    ''' member-based flags are computed on each read.
    ''' </summary>
    Public Class FamilyWorkflowDetail

        ''' <summary>
        ''' Raw flag as set. The IsOnlineApplicant getter combines it with the status.
        ''' </summary>
        Private m_IsOnlineApplicant As Boolean

        ''' <summary>
        ''' FamilyMembers is created here so the Room constructor can add members straight away.
        ''' </summary>
        Public Sub New()
            FamilyMembers = New List(Of FamilyMember)
        End Sub

        Public Property IsExpanded As Boolean
        Public Property AppointmentID As Integer
        Public Property FamilyID As Integer
        Public Property FamilyName As String
        Public Property OnlineApplicantStatusID As Integer?
        Public Property NextNavPageID As Integer
        Public Property AppointmentTypeID As Integer
        Public Property AppointmentType As String
        Public Property AppointmentTime As DateTime
        Public Property CheckInTime As DateTime?
        Public Property FamilyMembers As List(Of FamilyMember)
        Public Property WicStaffName As String

        ''' <summary>
        ''' True when any member's appointment is a walk-in.
        ''' </summary>
        Public ReadOnly Property IsWalkIn As Boolean
            Get
                If Not FamilyMembers Is Nothing Then
                    Return FamilyMembers.Where(Function(_M) _M.IsWalkIn).Count() > 0
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' True when any member has a non-empty SpecialNeed.
        ''' </summary>
        Public ReadOnly Property SpecialNeed As Boolean
            Get
                If Not FamilyMembers Is Nothing Then
                    Return FamilyMembers.Where(Function(_M) Not String.IsNullOrEmpty(_M.SpecialNeed)).Count() > 0
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Takes the first member's value and needs at least one member. Each entry built by Room
        ''' has one, because every group contains a row.
        ''' </summary>
        Public ReadOnly Property AppointmentMadeTypeName As String
            Get
                Return FamilyMembers.Select(Function(_M) _M.AppointmentMadeTypeName).First()
            End Get
        End Property

        ''' <summary>
        ''' True only when the raw flag is set and the status has a value other than 2. With no
        ''' status, it is False.
        ''' </summary>
        Public Property IsOnlineApplicant As Boolean
            Get
                If m_IsOnlineApplicant AndAlso OnlineApplicantStatusID.HasValue Then
                    Return Not (OnlineApplicantStatusID.Value = 2)
                Else
                    Return False
                End If
            End Get
            Set(value As Boolean)
                m_IsOnlineApplicant = value
            End Set
        End Property

        ''' <summary>
        ''' True when any member has made-type ID 3.
        ''' </summary>
        Public ReadOnly Property IsTelehealthAppointment As Boolean
            Get
                If Not FamilyMembers Is Nothing Then
                    Return FamilyMembers.Any(Function(_M) _M.AppointmentMadeTypeID = 3)
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property TelehealthMeetingInnerCommand As ICommand
            Get
                Return New RelayCommand(Sub(o) OnTelehealthMeetingInner(o))
            End Get
        End Property

        ''' <summary>
        ''' Same steps as Room's meeting handler, posting to the current view model.
        ''' </summary>
        Private Sub OnTelehealthMeetingInner(ByVal AppointmentID As Integer)
            Dim _MeetingLink As String = TelehealthPortalData.GetTelehealthGoogleMeetLink(AppointmentID)
            Dim _CurrentViewModel As ViewModelBase = NavigationManager.CurrentViewModel

            If String.IsNullOrWhiteSpace(_MeetingLink) Then
                _CurrentViewModel?.PostStatusMessage("No video link available.")
            Else
                Try
                    Dim p As Process = Process.Start(_MeetingLink)
                Catch ex As Exception
                    _CurrentViewModel.PostStatusMessage("Google Meeting Link error.", StatusMessageTypeEnum.Warning)
                End Try
            End If
        End Sub

    End Class

#End Region

#Region "Family Member"

    ''' <summary>
    ''' Being a Structure, each element read from FamilyMembers is a copy. Changing a property on
    ''' that copy leaves the stored element unchanged.
    ''' </summary>
    Public Structure FamilyMember
        Public Property IndividualID As Integer
        Public Property Name As String
        Public Property AppointmentID As Integer
        Public Property AppointmentType As String
        Public Property AppointmentTime As DateTime
        Public Property IsWalkIn As Boolean
        Public Property SpecialNeed As String
        Public Property WicStaffName As String
        Public Property AppointmentMadeTypeName As String
        Public Property AppointmentMadeTypeID As Integer
        Public Property IsTelehealthAppointment As Boolean
    End Structure

#End Region

End Class
