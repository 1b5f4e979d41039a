' Holds the state and rules of an appointment availability search form, which is used from the
' clinic master calendar panel, from family quick scheduling, and from manage-appointments and
' rescheduling flows. The calling context is captured by whichever constructor runs, and
' Initialize then fills defaults, the clinic and provider lists and, when a family is given, the
' per-individual appointment-type rows. Searching runs Validate, builds criteria with
' GetSearchCritera, and either creates a QuickAppointmentScheduling child view model, raises
' SearchClicked for the calendar host, or does both. Child outcomes come back through handlers
' that call ReInitialize or raise events outward. Error changes are published as
' UpdateErrorSummary to the calendar or the family screen, depending on the view.
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Lookup

Imports Microsoft.Practices.Composite.Presentation.Events


''' <summary>
''' Validation storage, RaisePropertyChanged, MessageBoxVM, PostStatusMessage and
''' StartAsynchronousTasks are used here but not declared in this class. The class relies on them
''' coming from the ViewModelBase side.
''' </summary>
Public Class AppointmentAvailabilitySearch
    Inherits ViewModelBase

#Region "Fields"

    ''' <summary>
    ''' Only the calendar constructor sets this, so IsClinicCalendarAppointmentAvailabilityView is
    ''' true exactly when it is non-Nothing.
    ''' </summary>
    Private m_ClinicMasterCalendar As ClinicMasterCalendarVM
    ''' <summary>
    ''' The family list holds one checkable row per individual and appointment type. The other list
    ''' holds free rows, each with a count, and is used when no family is selected. Initialize and
    ''' ReInitialize replace both with new instances, and only the second one gets a
    ''' CollectionChanged handler.
    ''' </summary>
    Private m_AppointmentTypesFilterForFamily, m_AppointmentTypesFilter As ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)
    ''' <summary>
    ''' This is a copy taken once in Initialize and used to find the clinic's default language.
    ''' LanguagesSpoken reads the live list instead.
    ''' </summary>
    Private m_Languages As List(Of Lookup.LanguageSpoken)
    ''' <summary>
    ''' The first entry is the default preference on every initialize and reset, so the list must
    ''' not be empty.
    ''' </summary>
    Private m_TimePreferences As List(Of Model.TimePreference)
    ''' <summary>
    ''' This is built once in Initialize from the user's clinics, filtered by online state.
    ''' ReInitialize reuses it.
    ''' </summary>
    Private m_Clinics As List(Of ClinicVM)
    ''' <summary>
    ''' This list stays empty for clinics that do not use resource-based templates. See
    ''' LoadProviders.
    ''' </summary>
    Private m_Providers As List(Of AppointmentModule.WICStaffOrGenericStaff)
    Private m_SelectedLanguage As Lookup.LanguageSpoken
    Private m_SelectedProvider As AppointmentModule.WICStaffOrGenericStaff
    Private m_SelectedTimePreference As Model.TimePreference
    Private m_SelectedClinic As ClinicVM
    ''' <summary>
    ''' These are nullable so the UI can clear a date. Both setters and Validate treat Nothing and
    ''' Date.MinValue alike, as a missing date.
    ''' </summary>
    Private m_StartDate, m_EndDate As Date?
    ''' <summary>
    ''' Initialize and ReInitialize turn on Monday through Friday. Saturday and Sunday start off,
    ''' and GetSearchCritera turns each true flag into a DayOfWeek.
    ''' </summary>
    Private m_AllowOverbooking, m_IsSunday, m_IsMonday, m_IsTuesday, m_IsWednesday, m_IsThursday, m_IsFriday, m_IsSaturday As Boolean
    ''' <summary>
    ''' The remove handlers set these just before RemoveAt, so they hold the position of the last
    ''' row removed.
    ''' </summary>
    Private m_SelectedAppointmentTypesFilterIndex, m_SelectedFamilyAppointmentTypesFilterIndex As Integer
    ''' <summary>
    ''' This is a snapshot of EligibleIndividuals, taken when a family is loaded or selected.
    ''' </summary>
    Private m_Individuals As List(Of Model.Individual)
    Private m_SelectedFamily As Model.Family
    ''' <summary>
    ''' This is the WIC ID typed by the user. OnFamilySearch looks it up, and the SelectedFamily
    ''' setter may blank it.
    ''' </summary>
    Private m_WICID As String
    Private m_IsSelectAllFamilyAppointmentTypeFilter As Boolean
    ''' <summary>
    ''' This is the child that shows and books the results. It is created by the manage-appointments
    ''' constructor or by DoQuickAppointmentSchedulingSearch, and both wire its events to the
    ''' handlers below.
    ''' </summary>
    Private m_QuickAppointmentSchedulingVM As QuickAppointmentScheduling
    Private m_IsQuickAppointmentSchedulingResultsAvailable As Boolean = False
    ''' <summary>
    ''' While either flag is set, OnAppointmentTypeChanged and OnAppointmentTypeFilterValueChanged
    ''' skip revalidation and the error-summary publishing, so that rows added during setup do not
    ''' raise errors.
    ''' </summary>
    Private m_IsInitializing, m_IsReInitializing As Boolean
    ''' <summary>
    ''' This holds the last combined result of the ValidationErrors override.
    ''' </summary>
    Private m_Errors As IEnumerable(Of Tuple(Of String, MessageType))

    ''' <summary>
    ''' Only the manage-appointments constructor sets this. When it is non-empty, the family rows
    ''' are built from these appointments instead of from system suggestions.
    ''' </summary>
    Private m_AppointmentsToBeScheduled As List(Of Model.Appointment)

    'this is to store the appointments that need to be rescheduled
    Private m_AppointmentsToBeRescheduled As List(Of Model.Appointment)
    ''' <summary>
    ''' This is pushed to the child view model whenever either one is created or the property
    ''' changes.
    ''' </summary>
    Private m_ShowFamilyID As Boolean = True

    'this is to determine whether the search options panel needs to be expanded or not when invoked from the manage appointments screen.
    'Otherwise, it is always expanded when comes from the appointments availability search view on clinic master calendar screen
    Private m_IsSearchOptionsExpanded As Boolean = True
    ''' <summary>
    ''' This becomes False when Initialize builds rows from appointments to schedule without a
    ''' family. Selecting a family turns it back on.
    ''' </summary>
    Private m_CanUseSearchOptions As Boolean = True

    'this determines which screen the appointment availability search panel is launched from
    Private m_CallingType As String

    'this is to determine whether the view is a family associated view. When it is true, we need to do some filtering for the contextant appointment types for the selected family.
    Private m_IsFamilyAppointmentAvailabilityView As Boolean

    'this holds the selected context clinic's all appointments on a specific day when the user click on the manage appointments not completed appointments link from the header of clinic master calendar
    Private m_ClinicMasterCalendarData As SummaryDaySummary

    'this holds all the living individuals who are eligible, i.e. child under 5 y/o or woman for appointment scheduling
    Private m_EligibleIndividuals As List(Of Model.Individual)

    'this ID determines if the family is a new family and which staging New Family table the record came from
    Private m_NewRequestID As Integer?

#End Region

#Region "Events"
    ''' <summary>
    ''' This is raised after OnFamilySearch resolves a typed WIC ID to a family.
    ''' </summary>
    Public Event FamilySelected(Family As Model.Family)
    ''' <summary>
    ''' The show/hide events carry m_CallingType, so a host can tell which screen the panel belongs
    ''' to.
    ''' </summary>
    Public Event ShowOrHideManageDuplicateAppointments(CallingType As String, ShowOrHideOption As Boolean)
    Public Event ShowOrHideManagePendingListAppointmentsConfirmation(CallingType As String, ShowOrHideOption As Boolean)
    Public Event ShowOrHideAddAssetsToAppointment(CallingType As String, ShowOrHideOption As Boolean)
    ''' <summary>
    ''' This is raised only outside the calendar view. In the calendar view, completion resets the
    ''' panel and refreshes the calendar instead.
    ''' </summary>
    Public Event QuickAppointmentSchedulingCompleted(BookedAppointments As List(Of Model.Appointment))
    Public Event QuickAppointmentSchedulingAborted()
    ''' <summary>
    ''' This is raised at the end of ReInitialize, after the properties have been re-announced.
    ''' </summary>
    Public Event Reloaded()
#End Region

#Region "Constructors and Initializers"
    ''' <summary>
    ''' m_ClinicMasterCalendar must be assigned before Initialize, because Initialize reads
    ''' ActiveContextClinic from it to pick the clinic. m_IsFamilyAppointmentAvailabilityView stays
    ''' False, so this instance publishes the calendar's error summary.
    ''' </summary>
    Sub New(ClinicMasterCalendar As ClinicMasterCalendarVM)
        m_ClinicMasterCalendar = ClinicMasterCalendar
        ' Family picks made on the calendar flow into SelectedFamily through OnFamilySelected.
        AddHandler m_ClinicMasterCalendar.FamilySelected, AddressOf OnFamilySelected
        Me.MessageBoxVM = m_ClinicMasterCalendar.MessageBoxVM
        Me.Initialize(ClinicMasterCalendar.SelectedFamily)
        ' The calling type is assigned after Initialize. This works because Initialize never reads
        ' it, but it is Nothing while Initialize runs.
        m_CallingType = "ClinicMasterCalendarAppointmentAvailabilitySearchPanel"
    End Sub

    ''' <summary>
    ''' A call with exactly two arguments binds to this overload, not to the next one, so
    ''' m_NewRequestID stays Nothing either way.
    ''' </summary>
    Sub New(FamilyObj As Model.Family, CallingType As String)
        m_CallingType = CallingType
        ' String.Equals here is an ordinal, case-sensitive match. Only the exact
        ' "FamilyQuickAppointmentScheduling" value makes this a family view, and that switches
        ' error publishing to the family screen's summary event.
        m_IsFamilyAppointmentAvailabilityView = String.Equals(CallingType, "FamilyQuickAppointmentScheduling")
        Me.Initialize(FamilyObj)
    End Sub

    Sub New(FamilyObj As Model.Family, CallingType As String, Optional NewRequestID As Integer? = Nothing)
        m_CallingType = CallingType
        ' DoQuickAppointmentSchedulingSearch later passes this ID to the
        ' QuickAppointmentScheduling it creates.
        m_NewRequestID = NewRequestID
        m_IsFamilyAppointmentAvailabilityView = String.Equals(CallingType, "FamilyQuickAppointmentScheduling")
        Me.Initialize(FamilyObj)
    End Sub

    ''' <summary>
    ''' The list must be set before Initialize, which narrows the clinics to the first appointment's
    ''' clinic and lets LoadFamily build one fixed row per appointment.
    ''' </summary>
    Sub New(FamilyObj As Model.Family, AppointmentsToBeRescheduled As List(Of Model.Appointment), CallingType As String)
        m_CallingType = CallingType
        m_IsFamilyAppointmentAvailabilityView = String.Equals(CallingType, "FamilyQuickAppointmentScheduling")
        m_AppointmentsToBeRescheduled = AppointmentsToBeRescheduled
        Me.Initialize(FamilyObj)
    End Sub

    ''' <summary>
    ''' For the manage-appointments flow, the list and the calendar data are set before Initialize,
    ''' which uses the data to choose the clinic and the list to build rows. A child view model is
    ''' then built at once and the results flag set, so the booking view shows without any search.
    ''' </summary>
    Sub New(FamilyObj As Model.Family, AppointmentsToBeScheduled As List(Of Model.Appointment), ClinicCalendarData As SummaryDaySummary)
        m_IsFamilyAppointmentAvailabilityView = False
        m_AppointmentsToBeScheduled = AppointmentsToBeScheduled
        m_ClinicMasterCalendarData = ClinicCalendarData
        m_CallingType = "ManageAppointments"
        Me.Initialize(FamilyObj)
        ' Me.SelectedFamily is whatever LoadFamily set during Initialize. It is Nothing when
        ' FamilyObj was Nothing.
        m_QuickAppointmentSchedulingVM = New QuickAppointmentScheduling(Me.SelectedFamily, m_AppointmentsToBeScheduled, ClinicCalendarData)
        m_QuickAppointmentSchedulingVM.MessageBoxVM = Me.MessageBoxVM
        m_IsQuickAppointmentSchedulingResultsAvailable = True
        m_QuickAppointmentSchedulingVM.IsCancelCommandNeeded = False 'we only need the scheduling confirmation button
        ' This wiring is the same as in DoQuickAppointmentSchedulingSearch. Each child event is
        ' either handled here or relayed outward with m_CallingType.
        AddHandler m_QuickAppointmentSchedulingVM.BookAppointmentsCompleted, AddressOf OnQuickAppointmentSchedulingCompleted
        AddHandler m_QuickAppointmentSchedulingVM.ShowOrHideValidationError, AddressOf OnShowOrHideQuickAppointmentValidationError
        AddHandler m_QuickAppointmentSchedulingVM.ShowOrHideManageDuplicateAppointments, AddressOf OnQuickAppointmentSchedulingShowOrHideDuplicateAppointments
        AddHandler m_QuickAppointmentSchedulingVM.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnQuickAppointmentSchedulingShowOrHidePendingListConfirmation
        AddHandler m_QuickAppointmentSchedulingVM.ShowOrHideAddAssetsToAppointment, AddressOf OnQuickAppointmentSchedulingShowOrHideAddAssetsToAppointment
        AddHandler m_QuickAppointmentSchedulingVM.AbortSchedulingAppointment, AddressOf OnQuickAppointmentSchedulingAborted
        AddHandler m_QuickAppointmentSchedulingVM.BookAppointmentsFailed, AddressOf OnQuickAppointmentSchedulingFailed
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property AppointmentTypesFilterForFamily() As ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)
        Get
            Return m_AppointmentTypesFilterForFamily
        End Get
    End Property

    Public ReadOnly Property AppointmentTypesFilter() As ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)
        Get
            Return m_AppointmentTypesFilter
        End Get
    End Property


    Public ReadOnly Property TimePreferences() As List(Of Model.TimePreference)
        Get
            Return m_TimePreferences
        End Get
    End Property

    Public ReadOnly Property Clinics() As List(Of ClinicVM)
        Get
            Return m_Clinics
        End Get
    End Property


    Public ReadOnly Property Providers() As List(Of AppointmentModule.WICStaffOrGenericStaff)
        Get
            Return m_Providers
        End Get
    End Property

    ''' <summary>
    ''' The setter revalidates only the start date on each assignment. It does not raise a change
    ''' notification when the value is valid.
    ''' </summary>
    Public Property StartDate() As Date?
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Date?)
            ' Old start errors are removed first, so that the chain below leaves at most one fresh
            ' start error.
            Me.ClearValidationErrors(NameOf(Me.StartDate))

            Me.m_StartDate = value

            ' Checks run in order, and the first failure wins: missing date, then before today,
            ' then the comparisons against a usable EndDate.
            If Not Me.m_StartDate.HasValue OrElse Date.Compare(m_StartDate.Value, Date.MinValue) <= 0 Then
                Me.AddValidationError(NameOf(Me.StartDate), StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.StartDate))
            ElseIf (Date.Compare(StartDate, Model.TormevoDate.Today.Date) < 0) Then
                Me.AddValidationError(NameOf(Me.StartDate), StringTable.ValidationErrorMessages.DateRanges.StartTodayComparison, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.StartDate))
            ElseIf EndDate.HasValue AndAlso Date.Compare(Me.m_EndDate.Value, Date.MinValue) > 0 Then
                If Date.Compare(StartDate, EndDate) > 0 Then
                    Me.AddValidationError(NameOf(Me.StartDate), StringTable.ValidationErrorMessages.DateRanges.StartEndComparison, MessageType.Erratum)
                    Me.RaisePropertyChanged(NameOf(Me.StartDate))
                ElseIf Me.m_StartDate.Value.AddDays(Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays) < CDate(Me.m_EndDate) Then
                    Me.AddValidationError(NameOf(Me.EndDate), "The search range has exceeded " & Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays & " days, the maximum number allowed.", MessageType.Erratum)
                    Me.RaisePropertyChanged(NameOf(Me.EndDate))
                ElseIf Me.HasError(NameOf(Me.EndDate)) Then
                    Me.ClearValidationErrors(NameOf(Me.EndDate))
                    Me.RaisePropertyChanged(NameOf(Me.EndDate))
                End If
            End If

            ' After any change, the error summary of the host view is refreshed. Neither event
            ' fires when the view is neither the calendar nor the family view.
            If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
            End If

        End Set
    End Property

    ''' <summary>
    ''' This mirrors StartDate, with the errors filed under EndDate. Only the required,
    ''' before-today, order and range checks apply.
    ''' </summary>
    Public Property EndDate() As Date?
        Get
            Return Me.m_EndDate
        End Get
        Set(ByVal value As Date?)
            Me.ClearValidationErrors(NameOf(Me.EndDate))

            Me.m_EndDate = value

            If Not m_EndDate.HasValue OrElse Date.Compare(m_EndDate.Value, Date.MinValue) <= 0 Then
                Me.AddValidationError(NameOf(Me.EndDate), StringTable.ValidationErrorMessages.DateRanges.EndRequired, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.EndDate))
            ElseIf Date.Compare(m_EndDate.Value, Model.TormevoDate.Today.Date) < 0 Then
                Me.AddValidationError(NameOf(Me.EndDate), StringTable.ValidationErrorMessages.DateRanges.EndTodayComparison, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.EndDate))
            ElseIf Me.m_StartDate.HasValue AndAlso Date.Compare(m_StartDate.Value, Date.MinValue) > 0 Then
                If Date.Compare(StartDate, EndDate) > 0 Then
                    Me.AddValidationError(NameOf(Me.EndDate), StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                    Me.RaisePropertyChanged(NameOf(Me.EndDate))
                ElseIf Me.m_StartDate.Value.AddDays(Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays) < CDate(Me.m_EndDate) Then
                    Me.AddValidationError(NameOf(Me.EndDate), "The search range has exceeded " & Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays & " days, the maximum number allowed.", MessageType.Erratum)
                    Me.RaisePropertyChanged(NameOf(Me.EndDate))
                ElseIf Me.HasError(NameOf(Me.StartDate)) Then
                    Me.ClearValidationErrors(NameOf(Me.StartDate))
                    Me.RaisePropertyChanged(NameOf(Me.StartDate))
                End If
            End If

            If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
            End If

        End Set
    End Property

    ''' <summary>
    ''' GetSearchCritera copies this into IsOverbookingAllowed.
    ''' </summary>
    Public Property AllowOverbooking() As Boolean
        Get
            Return m_AllowOverbooking
        End Get
        Set(ByVal value As Boolean)
            Me.m_AllowOverbooking = value
            Me.RaisePropertyChanged(NameOf(AllowOverbooking))
        End Set
    End Property

    ''' <summary>
    ''' This flag decides which filter list Validate, OnSearch and GetSearchCritera use.
    ''' </summary>
    Public ReadOnly Property IsFamilySelected() As Boolean
        Get
            Return Me.SelectedFamily IsNot Nothing
        End Get
    End Property

    Public Property SelectedLanguage() As Lookup.LanguageSpoken
        Get
            Return m_SelectedLanguage
        End Get
        Set(ByVal value As Lookup.LanguageSpoken)
            m_SelectedLanguage = value
            Me.RaisePropertyChanged(NameOf(SelectedLanguage))
        End Set
    End Property

    ''' <summary>
    ''' LoadProviders clears this field whenever the provider list is rebuilt.
    ''' </summary>
    Public Property SelectedProvider() As AppointmentModule.WICStaffOrGenericStaff
        Get
            Return m_SelectedProvider
        End Get
        Set(ByVal value As AppointmentModule.WICStaffOrGenericStaff)
            m_SelectedProvider = value
            Me.RaisePropertyChanged(NameOf(SelectedProvider))
        End Set
    End Property

    ''' <summary>
    ''' Changing the clinic reloads providers and, for a real switch between two clinics, re-points
    ''' every filter row at the new clinic's options.
    ''' </summary>
    Public Property SelectedClinic() As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal value As ClinicVM)
            ' This must be computed before the field is overwritten. It is true only when both the
            ' old and the new clinic exist and their IDs differ, so the first assignment and
            ' clearing the clinic reload nothing.
            Dim ReloadAppointmentTypeFilters As Boolean = value IsNot Nothing AndAlso m_SelectedClinic IsNot Nothing AndAlso Not value.ID = m_SelectedClinic.ID

            ' The field is set before LoadProviders, because LoadProviders reads
            ' IsResourceBasedClinic, which reads SelectedClinic.
            Me.m_SelectedClinic = value
            If value IsNot Nothing Then
                Me.LoadProviders(value.Clinic)
            End If

            ' IsResourceBasedClinic is announced too, since it depends on the clinic.
            Me.RaisePropertyChanged(NameOf(SelectedClinic), NameOf(Me.IsResourceBasedClinic))

            If ReloadAppointmentTypeFilters Then
                ' The family rows take precedence. The general rows are reloaded only when the
                ' family list is empty.
                If AppointmentTypesFilterForFamily IsNot Nothing AndAlso AppointmentTypesFilterForFamily.Count > 0 Then
                    ' ToList makes a snapshot before the reload runs on each row.
                    AppointmentTypesFilterForFamily.ToList().ForEach(Sub(_A) _A.ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic(m_SelectedClinic.Clinic))
                ElseIf AppointmentTypesFilter IsNot Nothing AndAlso AppointmentTypesFilter.Count > 0 Then
                    AppointmentTypesFilter.ToList().ForEach(Sub(_A) _A.ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic(m_SelectedClinic.Clinic))
                End If
            End If
        End Set
    End Property

    Public Property SelectedTimePreference() As Model.TimePreference
        Get
            Return m_SelectedTimePreference
        End Get
        Set(ByVal value As Model.TimePreference)
            Me.m_SelectedTimePreference = value
            Me.RaisePropertyChanged(NameOf(SelectedTimePreference))
        End Set
    End Property

    ''' <summary>
    ''' The remove handlers set this before removing a row.
    ''' </summary>
    Public Property SelectedAppointmentTypesFilterIndex() As Integer
        Get
            Return Me.m_SelectedAppointmentTypesFilterIndex
        End Get
        Set(ByVal value As Integer)
            Me.m_SelectedAppointmentTypesFilterIndex = value
            Me.RaisePropertyChanged(NameOf(SelectedAppointmentTypesFilterIndex))
        End Set
    End Property

    Public Property SelectedFamilyAppointmentTypesFilterIndex() As Integer
        Get
            Return Me.m_SelectedFamilyAppointmentTypesFilterIndex
        End Get
        Set(ByVal value As Integer)
            Me.m_SelectedFamilyAppointmentTypesFilterIndex = value
            Me.RaisePropertyChanged(NameOf(SelectedFamilyAppointmentTypesFilterIndex))
        End Set
    End Property


    ''' <summary>
    ''' Each weekday flag adds its DayOfWeek in GetSearchCritera. Validate does not require any day
    ''' to be checked, so all-false sends an empty list.
    ''' </summary>
    Public Property IsSunday() As Boolean
        Get
            Return Me.m_IsSunday
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsSunday = value
            Me.RaisePropertyChanged(NameOf(IsSunday))
        End Set
    End Property

    Public Property IsMonday() As Boolean
        Get
            Return Me.m_IsMonday
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsMonday = value
            Me.RaisePropertyChanged(NameOf(IsMonday))
        End Set
    End Property

    Public Property IsTuesday() As Boolean
        Get
            Return Me.m_IsTuesday
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsTuesday = value
            Me.RaisePropertyChanged(NameOf(IsTuesday))
        End Set
    End Property

    Public Property IsWednesday() As Boolean
        Get
            Return Me.m_IsWednesday
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsWednesday = value
            Me.RaisePropertyChanged(NameOf(IsWednesday))
        End Set
    End Property

    Public Property IsThursday() As Boolean
        Get
            Return Me.m_IsThursday
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsThursday = value
            Me.RaisePropertyChanged(NameOf(IsThursday))
        End Set
    End Property

    Public Property IsFriday() As Boolean
        Get
            Return Me.m_IsFriday
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsFriday = value
            Me.RaisePropertyChanged(NameOf(IsFriday))
        End Set
    End Property

    Public Property IsSaturday() As Boolean
        Get
            Return Me.m_IsSaturday
        End Get
        Set(value As Boolean)
            Me.m_IsSaturday = value
            Me.RaisePropertyChanged(NameOf(IsSaturday))
        End Set
    End Property

    ''' <summary>
    ''' This is the list captured when the family was last loaded or selected. It is not recomputed
    ''' on read.
    ''' </summary>
    Public ReadOnly Property Individuals() As List(Of Model.Individual)
        Get
            Return Me.m_Individuals
        End Get
    End Property

    ''' <summary>
    ''' This is recomputed on every read while a family is selected. With no family, it returns the
    ''' last list computed, or Nothing.
    ''' </summary>
    Public ReadOnly Property EligibleIndividuals() As List(Of Model.Individual)
        Get
            If (Me.m_SelectedFamily IsNot Nothing) Then
                ' Every living woman qualifies, and so does a living child whose fifth birthday is
                ' still ahead. For a child born on day B, B plus 5 years must be later than today,
                ' so on the fifth birthday itself the child drops out.
                Me.m_EligibleIndividuals = Me.m_SelectedFamily.LivingIndividuals.Where(Function(_I) _I.IsWoman OrElse
                                                                                                     (_I.IsChild AndAlso DateAdd(DateInterval.Year, 5, _I.DateOfBirth) > Model.TormevoDate.Today.Date)).ToList()
            End If
            Return Me.m_EligibleIndividuals
        End Get
    End Property

    ''' <summary>
    ''' Selecting a family re-enables the options, adopts the family's language, may clear the WIC
    ''' ID box, hides stale results, rebuilds the rows, and re-checks errors. Assigning Nothing only
    ''' stores it and raises notifications.
    ''' </summary>
    Public Property SelectedFamily() As Model.Family
        Get
            Return Me.m_SelectedFamily
        End Get
        Set(ByVal value As Model.Family)
            Me.m_SelectedFamily = value
            If (Me.m_SelectedFamily IsNot Nothing) Then
                If (Not Me.m_CanUseSearchOptions) Then
                    Me.CanUseSearchOptions = True
                End If
                ' Single throws when the family's language ID matches none, or more than one, of
                ' the configured languages.
                Me.SelectedLanguage = LanguagesSpoken.Single(Function(_LS) _LS.ID = Me.m_SelectedFamily.lkLanguageSpokenID)
                ' This runs only when a WIC ID was typed and the chosen family has a different
                ' one, meaning the family came from some other search.
                If (Not String.IsNullOrEmpty(m_WICID) AndAlso
                    Not String.Equals(m_WICID, Me.m_SelectedFamily.WicId)) Then
                    ' TimeSpan(0, 5, 0) is five minutes. A family created within the last five
                    ' minutes, such as one just added, has the typed WIC ID cleared.
                    If (Me.m_SelectedFamily.CreatedDate > Model.TormevoDateTime.Now.Subtract(New TimeSpan(0, 5, 0))) Then
                        m_WICID = String.Empty
                        Me.RaisePropertyChanged(NameOf(Me.WICID))
                    End If
                    'once a family is newly selected via search by other means than WIC ID, all the prior appointment availability search results should be invalidated, so it should be hidden in the UI
                    'ideally, though, we would want to keep the search results if the selected family remains the same family from which the search is initiated. But no good way to do it at this point.
                    If Me.IsQuickAppointmentSchedulingResultsAvailable Then
                        Me.m_IsQuickAppointmentSchedulingResultsAvailable = False
                        Me.RaisePropertyChanged(NameOf(Me.IsQuickAppointmentSchedulingResultsAvailable))
                    End If
                End If
                ' Individuals is refreshed before the rows are rebuilt, so the view lists the new
                ' family's members.
                Me.m_Individuals = Me.EligibleIndividuals
                ' Without appointments to schedule, the suggested rows are rebuilt, which can also
                ' move the start and end dates. With them, the fixed rows are kept and only tagged
                ' with the family's WIC ID, and the child view model is handed the family.
                If (Me.m_AppointmentsToBeScheduled Is Nothing OrElse
                    Me.m_AppointmentsToBeScheduled.Count = 0) Then
                    Me.LoadFamilyAppointmentTypesSearchFilter()
                ElseIf (Me.m_QuickAppointmentSchedulingVM IsNot Nothing AndAlso
                     Me.m_QuickAppointmentSchedulingVM.Appointments IsNot Nothing AndAlso
                     Me.m_QuickAppointmentSchedulingVM.Appointments.Count > 0) Then
                    Me.AppointmentTypesFilterForFamily.ToList().ForEach(Sub(_AptFilter) _AptFilter.FamilyWICID = value.WicId)
                    Me.m_QuickAppointmentSchedulingVM.Family = Me.m_SelectedFamily
                End If

                ' When earlier errors exist, the summary is refreshed and then Validate runs
                ' again. Validate clears all errors itself before checking.
                If Not Me.IsValid Then
                    If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                        EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
                    ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                        EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
                    End If
                    Me.ClearValidationErrors("AppointmentTypeFilters")
                    Me.Validate()
                End If

            End If

            ' StartDate and EndDate are included because the row rebuild may have written
            ' m_StartDate and m_EndDate directly, without going through their setters.
            Me.RaisePropertyChanged(NameOf(SelectedFamily), NameOf(Me.Individuals), NameOf(Me.IsFamilySelected), NameOf(Me.CanAddParticipants), NameOf(Me.CanAddAppointmentTypeFilter), NameOf(Me.AppointmentTypesFilterForFamily), NameOf(StartDate), NameOf(EndDate))
        End Set
    End Property


    ''' <summary>
    ''' This needs a non-Nothing SelectedClinic. The current clinic reads the global
    ''' ClinicConfiguration, while another clinic reads its own Configuration.
    ''' </summary>
    Public ReadOnly Property IsResourceBasedClinic() As Boolean
        Get
            Return If(Me.SelectedClinic.ID = Model.Clinic.Current.ID,
                      Model.ClinicConfiguration.Current.UsesResourceBasedTemplates,
                      Me.SelectedClinic.Clinic.Configuration.UsesResourceBasedTemplates)
        End Get
    End Property


    ''' <summary>
    ''' OnFamilySearch reads this. The SelectedFamily setter can blank it for a newly created
    ''' family.
    ''' </summary>
    Public Property WICID() As String
        Get
            Return Me.m_WICID
        End Get
        Set(value As String)
            Me.m_WICID = value
            Me.RaisePropertyChanged(NameOf(Me.WICID))
        End Set
    End Property

    ''' <summary>
    ''' The setter pushes the value to every family row. OnAppointmentTypeFilterValueChanged updates
    ''' the backing field directly, so that syncing back does not push values to the rows again.
    ''' </summary>
    Public Property IsSelectAllFamilyAppointmentTypeFilter() As Boolean
        Get
            Return Me.m_IsSelectAllFamilyAppointmentTypeFilter
        End Get
        Set(value As Boolean)
            Me.m_IsSelectAllFamilyAppointmentTypeFilter = value
            OnSelectAllFamilyAppointmentTypeFilter(value)
            Me.RaisePropertyChanged(NameOf(Me.IsSelectAllFamilyAppointmentTypeFilter))
        End Set
    End Property

    ''' <summary>
    ''' Assigning through this setter wires none of the child's events. Only the manage-appointments
    ''' constructor and DoQuickAppointmentSchedulingSearch do that.
    ''' </summary>
    Public Property QuickAppointmentSchedulingVM() As QuickAppointmentScheduling
        Get
            Return Me.m_QuickAppointmentSchedulingVM
        End Get
        Set(value As QuickAppointmentScheduling)
            Me.m_QuickAppointmentSchedulingVM = value
            Me.RaisePropertyChanged(NameOf(Me.QuickAppointmentSchedulingVM))
        End Set
    End Property

    ''' <summary>
    ''' This is read-only to the view. It changes through the field, with explicit notifications.
    ''' </summary>
    Public ReadOnly Property IsQuickAppointmentSchedulingResultsAvailable() As Boolean
        Get
            Return Me.m_IsQuickAppointmentSchedulingResultsAvailable
        End Get
    End Property

    ''' <summary>
    ''' This is true only for instances built from a ClinicMasterCalendarVM.
    ''' </summary>
    Public ReadOnly Property IsClinicCalendarAppointmentAvailabilityView() As Boolean
        Get
            Return (Me.m_ClinicMasterCalendar IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property CanCreateNewFamily() As Boolean
        Get
            ' With the non-short-circuit And, FamilySearch.CanCreateNewFamily() is evaluated even
            ' outside the calendar view.
            Return IsClinicCalendarAppointmentAvailabilityView And FamilySearch.CanCreateNewFamily()
        End Get
    End Property

    Public ReadOnly Property IsFamilyAppointmentAvailabilityView() As Boolean
        Get
            Return m_IsFamilyAppointmentAvailabilityView
        End Get
    End Property

    ''' <summary>
    ''' All of these must hold: calendar view, a family selected, the family belonging to the
    ''' current clinic, and the SecurityManager update-access check passing.
    ''' </summary>
    Public ReadOnly Property CanAddParticipants() As Boolean
        Get
            Return Me.IsClinicCalendarAppointmentAvailabilityView AndAlso
                   Me.IsFamilySelected AndAlso Me.m_SelectedFamily.ClinicID = Model.Clinic.Current.ID AndAlso
                   SecurityManager.HasUpdateAccess(10002, True)
        End Get
    End Property

    ''' <summary>
    ''' Rows can be added only for a selected family, and not while rescheduling, where the rows are
    ''' fixed to the appointments being moved.
    ''' </summary>
    Public ReadOnly Property CanAddAppointmentTypeFilter() As Boolean
        Get
            Return Me.IsFamilySelected AndAlso (Me.m_AppointmentsToBeRescheduled Is Nothing OrElse Me.m_AppointmentsToBeRescheduled.Count = 0)
        End Get
    End Property

    ''' <summary>
    ''' This is forwarded to an existing child. DoQuickAppointmentSchedulingSearch copies it into
    ''' each new child.
    ''' </summary>
    Public Property ShowFamilyID() As Boolean
        Get
            Return Me.m_ShowFamilyID
        End Get
        Set(value As Boolean)
            Me.m_ShowFamilyID = value
            If Me.m_QuickAppointmentSchedulingVM IsNot Nothing Then
                Me.m_QuickAppointmentSchedulingVM.ShowFamilyID = value
            End If
            Me.RaisePropertyChanged(NameOf(Me.ShowFamilyID))
        End Set
    End Property

    ''' <summary>
    ''' This is true when any family row carries special-needs text.
    ''' OnUpdateIndiviualSpecialNeedsInfo re-announces it when that text changes.
    ''' </summary>
    Public ReadOnly Property ShowSpecialNeedsInfo() As Boolean
        Get
            Return Me.IsFamilySelected AndAlso Me.m_AppointmentTypesFilterForFamily IsNot Nothing AndAlso Me.m_AppointmentTypesFilterForFamily.Count > 0 AndAlso
                   Me.m_AppointmentTypesFilterForFamily.Any(Function(_ATF) Not String.IsNullOrEmpty(_ATF.SpecialNeedsInfo))
        End Get
    End Property

    Public Property IsSearchOptionsExpanded() As Boolean
        Get
            Return Me.m_IsSearchOptionsExpanded
        End Get
        Set(value As Boolean)
            Me.m_IsSearchOptionsExpanded = value
            Me.RaisePropertyChanged(NameOf(Me.IsSearchOptionsExpanded))
        End Set
    End Property


    ''' <summary>
    ''' The SelectedFamily setter turns this back on when a family is chosen.
    ''' </summary>
    Public Property CanUseSearchOptions() As Boolean
        Get
            Return Me.m_CanUseSearchOptions
        End Get
        Set(value As Boolean)
            Me.m_CanUseSearchOptions = value
            Me.RaisePropertyChanged(NameOf(Me.CanUseSearchOptions))
        End Set
    End Property

    ''' <summary>
    ''' This reads ConfigurationVM on every access. The SelectedFamily setter and LoadFamily look up
    ''' the family's language here.
    ''' </summary>
    Public ReadOnly Property LanguagesSpoken As IList(Of Lookup.LanguageSpoken)
        Get
            Return ConfigurationVM.LanguagesSpoken
        End Get
    End Property

#End Region

#Region "Events"
    ''' <summary>
    ''' The calendar host receives the built criteria and runs the availability search on its own
    ''' view.
    ''' </summary>
    Public Event SearchClicked(Criteria As MasterCalendarSearchCriteria, SearchType As ClinicMasterCalendarSearchType)
    ''' <summary>
    ''' Both dialog events are raised with a Nothing parameter, and the host decides what to show.
    ''' </summary>
    Public Event ShowFamilySearch(RelayParam As Object)
    Public Event ShowNewFamily(RelayParam As Object)
#End Region

#Region "Commands"

    ''' <summary>
    ''' Every read of a command property creates a new RelayCommand around the handler.
    ''' </summary>
    Public ReadOnly Property RemoveAppointmentTypeFilterCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveAppointmentTypeFilter)
        End Get
    End Property

    Public ReadOnly Property RemoveFamilyAppointmentTypeFilterCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveFamilyAppointmentTypeFilter)
        End Get
    End Property

    Public ReadOnly Property AddAppointmentFilterCommand() As System.Windows.Input.ICommand
        Get
            ' Adding rows and searching are disabled while PageIsReadOnly is true. The other
            ' commands have no can-execute check.
            Return New RelayCommand(AddressOf OnAddAppointmentFilter, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSearch, Function() Not Me.PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SearchFamilyCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnFamilySearch)
        End Get
    End Property

    Public ReadOnly Property NewFamilyCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNewFamily)
        End Get
    End Property

    Public ReadOnly Property AddParticipantCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddParticipant)
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Private"

#Region "Events"

    ''' <summary>
    ''' Parameters that are not filter rows are ignored. Removing from the general list fires
    ''' CollectionChanged, so OnAppointmentTypeChanged revalidates after initialization.
    ''' </summary>
    Private Sub OnRemoveAppointmentTypeFilter(param As Object)
        If TypeOf param Is AppointmentTypeSearchFilter Then
            Dim SearchFilter = DirectCast(param, AppointmentTypeSearchFilter)
            If Me.AppointmentTypesFilter.Contains(SearchFilter) Then
                ' The index property is set before RemoveAt, so it holds the removed row's
                ' position.
                Me.SelectedAppointmentTypesFilterIndex = Me.AppointmentTypesFilter.IndexOf(SearchFilter)
                Me.AppointmentTypesFilter.RemoveAt(Me.m_SelectedAppointmentTypesFilterIndex)
            End If

            If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The parameter must be a row in the family list. Otherwise IndexOf returns -1 and RemoveAt
    ''' throws ArgumentOutOfRangeException. This list has no CollectionChanged handler, so only the
    ''' summary is refreshed here.
    ''' </summary>
    Private Sub OnRemoveFamilyAppointmentTypeFilter(param As Object)
        If TypeOf param Is AppointmentTypeSearchFilter Then
            Dim SearchFilter = DirectCast(param, AppointmentTypeSearchFilter)
            Me.SelectedFamilyAppointmentTypesFilterIndex = Me.AppointmentTypesFilterForFamily.IndexOf(SearchFilter)
            Me.AppointmentTypesFilterForFamily.RemoveAt(Me.m_SelectedFamilyAppointmentTypesFilterIndex)

            If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
            End If

        End If
    End Sub


    Private Sub OnAddAppointmentFilter(Param As Object)
        'ADDING APPOINTMENT FILTER FOR FAMILY
        Dim AppointmentTypeSearchFilter As New AppointmentTypeSearchFilter(CType(Nothing, Model.Clinic))
        If (Me.SelectedFamily IsNot Nothing) Then
            AppointmentTypeSearchFilter.FamilyWICID = Me.SelectedFamily.WicId
        End If
        ' The row goes into the family list even when no family is selected, in which case no WIC
        ' ID is stamped. LoadFamilyAppointmentTypesSearchFilter calls this to leave one empty row
        ' when it finds nothing.
        Me.m_AppointmentTypesFilterForFamily.Add(AppointmentTypeSearchFilter)

        Me.RaisePropertyChanged(NameOf(Me.AppointmentTypesFilterForFamily))
    End Sub

    ''' <summary>
    ''' Nothing happens when Validate fails. Otherwise the search path depends on whether a family
    ''' is selected and whether the view is the calendar.
    ''' </summary>
    Private Sub OnSearch(param As Object)
        If Me.Validate() Then
            If (Me.IsFamilySelected) Then
                ' One criteria object is built and shared by both actions.
                Dim AvailabilitySearchCriteria As AppointmentAvailabilitySearchCriteria = Me.GetSearchCritera()
                If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                    ' In the calendar view, two actions are started together: building the child's
                    ' results and raising SearchClicked, so that the calendar shows the open slots
                    ' as well.
                    Me.StartAsynchronousTasks(New Action() {Sub() Me.DoQuickAppointmentSchedulingSearch(AvailabilitySearchCriteria),
                                                          Sub() RaiseEvent SearchClicked(AvailabilitySearchCriteria, ClinicMasterCalendarSearchType.AppointmentsAvailability)})
                Else
                    Me.DoQuickAppointmentSchedulingSearch(AvailabilitySearchCriteria)
                End If
            Else
                ' Without a family, any earlier quick results are hidden, and the search is left
                ' to whoever handles SearchClicked, in every view.
                Me.m_IsQuickAppointmentSchedulingResultsAvailable = False
                RaiseEvent SearchClicked(Me.GetSearchCritera(), ClinicMasterCalendarSearchType.AppointmentsAvailability)
                Me.RaisePropertyChanged(NameOf(Me.IsQuickAppointmentSchedulingResultsAvailable))
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is public so a host can rerun the search. A new child view model replaces the old one
    ''' each time, and its events are wired here.
    ''' </summary>
    Public Sub DoQuickAppointmentSchedulingSearch(Optional AvailabilitySearchCriteria As AppointmentAvailabilitySearchCriteria = Nothing)
        If Me.m_AppointmentsToBeRescheduled Is Nothing OrElse Me.m_AppointmentsToBeRescheduled.Count = 0 Then
            If AvailabilitySearchCriteria Is Nothing Then
                AvailabilitySearchCriteria = Me.GetSearchCritera()
            End If
            ' When not rescheduling, the given criteria, or freshly built ones, and the
            ' new-request ID seed the child's search.
            Me.m_QuickAppointmentSchedulingVM = New QuickAppointmentScheduling(Me.SelectedFamily, AvailabilitySearchCriteria, m_NewRequestID)
        Else
            ' When rescheduling, only appointments with a checked row for the same type and
            ' individual are kept. For example, with three appointments and one row unchecked, the
            ' child gets two. The criteria argument is not used here, and fresh criteria are built
            ' instead.
            Dim AppointmentsToBeRescheduled = Me.m_AppointmentsToBeRescheduled.Where(Function(_A) Me.m_AppointmentTypesFilterForFamily.Any(Function(_ATF) _ATF.IsSelected AndAlso
                                                                   _ATF.SelectedAppointmentType.AppointmentTypeModel.ID = _A.AppointmentTypeID AndAlso
                                                                   _ATF.SelectedIndividual.ID = _A.IndividualID)).ToList()
            Me.m_QuickAppointmentSchedulingVM = New QuickAppointmentScheduling(Me.SelectedFamily, AppointmentsToBeRescheduled, Me.GetSearchCritera())
        End If
        Me.m_QuickAppointmentSchedulingVM.ShowFamilyID = Me.ShowFamilyID
        Me.m_QuickAppointmentSchedulingVM.MessageBoxVM = Me.MessageBoxVM
        Me.m_IsQuickAppointmentSchedulingResultsAvailable = True
        ' This marks the results as available and drops the child's cancel button, leaving only
        ' the booking confirmation.
        Me.m_QuickAppointmentSchedulingVM.IsCancelCommandNeeded = False 'we only need the scheduling confirmation button
        AddHandler Me.m_QuickAppointmentSchedulingVM.BookAppointmentsCompleted, AddressOf OnQuickAppointmentSchedulingCompleted
        AddHandler Me.m_QuickAppointmentSchedulingVM.ShowOrHideValidationError, AddressOf OnShowOrHideQuickAppointmentValidationError
        AddHandler Me.m_QuickAppointmentSchedulingVM.ShowOrHideManageDuplicateAppointments, AddressOf OnQuickAppointmentSchedulingShowOrHideDuplicateAppointments
        AddHandler Me.m_QuickAppointmentSchedulingVM.ShowOrHideManagePendingListAppointmentsConfirmation, AddressOf OnQuickAppointmentSchedulingShowOrHidePendingListConfirmation
        AddHandler Me.m_QuickAppointmentSchedulingVM.ShowOrHideAddAssetsToAppointment, AddressOf OnQuickAppointmentSchedulingShowOrHideAddAssetsToAppointment
        AddHandler Me.m_QuickAppointmentSchedulingVM.AbortSchedulingAppointment, AddressOf OnQuickAppointmentSchedulingAborted
        AddHandler Me.m_QuickAppointmentSchedulingVM.BookAppointmentsFailed, AddressOf OnQuickAppointmentSchedulingFailed
        ' Both properties are announced after the handlers are wired, so the view binds to a fully
        ' wired child.
        Me.RaisePropertyChanged(NameOf(Me.QuickAppointmentSchedulingVM))
        Me.RaisePropertyChanged(NameOf(Me.IsQuickAppointmentSchedulingResultsAvailable))
    End Sub

    ''' <summary>
    ''' An empty WIC ID, or one that finds no family, opens the family search dialog instead.
    ''' </summary>
    Private Sub OnFamilySearch(param As Object)
        If String.IsNullOrEmpty(Me.WICID) Then
            RaiseEvent ShowFamilySearch(Nothing)
        Else
            Dim Family As Model.Family = Model.Family.GetFamily(WICID)
            If Family IsNot Nothing Then
                ' The family goes through the SelectedFamily setter, which rebuilds the rows,
                ' before listeners hear FamilySelected.
                Me.SelectedFamily = Family
                RaiseEvent FamilySelected(Family)

                ' The message is posted when the rebuilt rows contain no system-suggested
                ' appointment.
                If (Me.m_AppointmentTypesFilterForFamily Is Nothing OrElse
                    Me.m_AppointmentTypesFilterForFamily.Where(Function(_AT) _AT.IsSystemSuggested).Count() = 0) Then
                    Me.PostStatusMessage(StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.InformationalMessages.FamilySelectedSuccessfullyButNoAppointmentsNeeded)
                End If

            Else
                RaiseEvent ShowFamilySearch(Nothing)
            End If
        End If
    End Sub

    Private Sub OnNewFamily(param As Object)
        RaiseEvent ShowNewFamily(Nothing)
    End Sub

    Private Sub OnAddParticipant(param As Object)
        ' The selected family is published, and the handler that shows the add-participant screen
        ' is outside this class.
        EventAggregatorService.EventService.GetEvent(Of ClinicMasterCalendarVM.ShowAddParticipant).Publish(Me.m_SelectedFamily)
    End Sub

    ''' <summary>
    ''' This sets IsSelected on every family row, and it runs from the select-all setter.
    ''' </summary>
    Private Sub OnSelectAllFamilyAppointmentTypeFilter(NewValue As Boolean)
        For Each _ATF In Me.AppointmentTypesFilterForFamily
            _ATF.IsSelected = NewValue
        Next
    End Sub

    ''' <summary>
    ''' A row is valid only with a type, a time and a count of at least one. A Nothing count is
    ''' treated as 0, so it fails as well.
    ''' </summary>
    Private Function ValidateAppointmentTypeSearchFilter(SearchFilter As AppointmentTypeSearchFilter) As Boolean
        Dim IsValid As Boolean = True
        'NumberOfAppointments - Nullable(Of Integer)
        'SelectedAppointmentType - AppointmentType
        'SelectedAppointmentTime - AppointmentTime

        If (SearchFilter.SelectedAppointmentType Is Nothing OrElse SearchFilter.SelectedAppointmentTime Is Nothing OrElse
         If(SearchFilter.NumberOfAppointments, 0) <= 0) Then
            IsValid = False
        End If

        Return IsValid
    End Function

    ''' <summary>
    ''' This clears all errors, both its own and the child's, then re-checks the dates and the rows.
    ''' It publishes the summary and returns True only when ErrorCount stays 0.
    ''' </summary>
    Private Function Validate() As Boolean
        ClearAllValidationErrors()
        If (Me.QuickAppointmentSchedulingVM IsNot Nothing) Then
            Me.QuickAppointmentSchedulingVM.ClearAllValidationErrors()
        End If
        Dim ErrorCount As Integer = 0

        ' Missing dates are counted first. The later comparisons run only when both dates are
        ' present, so that .Value is never read on Nothing.
        If Not Me.StartDate.HasValue OrElse Date.Compare(Me.StartDate.Value, Date.MinValue) <= 0 Then
            ErrorCount += 1
            Me.AddValidationError(NameOf(Me.StartDate), StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
            Me.RaisePropertyChanged(NameOf(Me.StartDate))
        End If

        If Not Me.EndDate.HasValue OrElse Date.Compare(Me.EndDate.Value, Date.MinValue) <= 0 Then
            ErrorCount += 1
            Me.AddValidationError(NameOf(Me.EndDate), StringTable.ValidationErrorMessages.DateRanges.EndRequired, MessageType.Erratum)
            Me.RaisePropertyChanged(NameOf(Me.EndDate))
        End If

        If ErrorCount = 0 Then
            ' The start check reports either "before today" or "after end", not both. The end
            ' check below, for before today or over the range, is independent, so each date
            ' carries at most one error.
            If Date.Compare(StartDate, Model.TormevoDate.Today.Date) < 0 Then
                ErrorCount += 1
                Me.AddValidationError(NameOf(Me.StartDate), StringTable.ValidationErrorMessages.DateRanges.StartTodayComparison, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.StartDate))
            ElseIf Date.Compare(StartDate, EndDate) > 0 Then
                ErrorCount += 1
                Me.AddValidationError(NameOf(Me.StartDate), StringTable.ValidationErrorMessages.DateRanges.StartEndComparison, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.StartDate))
            End If

            If Date.Compare(EndDate, Model.TormevoDate.Today.Date) < 0 Then
                ErrorCount += 1
                Me.AddValidationError(NameOf(Me.EndDate), StringTable.ValidationErrorMessages.DateRanges.EndTodayComparison, MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.EndDate))
            ElseIf Me.m_StartDate.Value.AddDays(Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays) < CDate(Me.m_EndDate) Then
                ErrorCount += 1
                Me.AddValidationError(NameOf(Me.EndDate), "The search range has exceeded " & Model.SystemConfiguration.Current.MaximumAppointmentSearchInDays & " days, the maximum number allowed.", MessageType.Erratum)
                Me.RaisePropertyChanged(NameOf(Me.EndDate))
            End If
        End If

        ' The family rules are checked in order, and only the first failure is recorded. The order
        ' is: something checked, an individual, a type, a time, then no duplicates.
        If (Me.IsFamilySelected) Then
            'IF SEARCHING FOR FAMILY APPOINTMENTS, APPOINTMENT TYPES FILTER CANNOT BE EMPTY
            If Me.AppointmentTypesFilterForFamily Is Nothing OrElse
                Not Me.AppointmentTypesFilterForFamily.Any(Function(_A) _A.IsSelected) Then
                ErrorCount += 1
                Me.AddValidationError("AppointmentTypeFilters", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.ValidationErrorMessages.AppointmentTypesRequired, MessageType.Erratum)
            ElseIf Me.AppointmentTypesFilterForFamily.Any(Function(_AT) _AT.IsSelected AndAlso _AT.SelectedIndividual Is Nothing) Then
                ErrorCount += 1
                Me.AddValidationError("AppointmentTypeFilters", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.IndividualRequired, MessageType.Erratum)
            ElseIf Me.AppointmentTypesFilterForFamily.Any(Function(_AT) _AT.IsSelected AndAlso _AT.SelectedAppointmentType Is Nothing) Then
                ErrorCount += 1
                Me.AddValidationError("AppointmentTypeFilters", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.AppointmentTypeRequired, MessageType.Erratum)
            ElseIf Me.AppointmentTypesFilterForFamily.Any(Function(_AT) _AT.IsSelected AndAlso _AT.SelectedAppointmentTime Is Nothing) Then
                ErrorCount += 1
                Me.AddValidationError("AppointmentTypeFilters", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.AppointmentTimeRequired, MessageType.Erratum)
            Else
                ' For each row, the code counts the checked rows with the same individual and the
                ' same type. A checked row counts itself, so a count above one means a duplicate.
                ' For example, two checked rows for one child and one type give a count of 2, and
                ' the error is added.
                For i As Integer = 0 To Me.AppointmentTypesFilterForFamily.Count - 1
                    Dim AppointmentTypeFilter As AppointmentTypeSearchFilter = Me.AppointmentTypesFilterForFamily(i)

                    Dim ItemCount = Me.AppointmentTypesFilterForFamily.Where(Function(_F) _F.IsSelected AndAlso
                                                                          _F.SelectedIndividual IsNot Nothing AndAlso
                                                                       AppointmentTypeFilter.SelectedIndividual IsNot Nothing AndAlso
                                                                       _F.SelectedAppointmentType IsNot Nothing AndAlso
                                                                       AppointmentTypeFilter.SelectedAppointmentType IsNot Nothing AndAlso
                                                                       _F.SelectedIndividual.ID = AppointmentTypeFilter.SelectedIndividual.ID AndAlso
                                                                       _F.SelectedAppointmentType.ID = AppointmentTypeFilter.SelectedAppointmentType.ID).Count()
                    If (ItemCount > 1) Then
                        ErrorCount += 1
                        Me.AddValidationError("AppointmentTypeFilters", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.DuplicateAppointmentTypeCheck, MessageType.Erratum)
                        ' One duplicate is enough, because the error message is the same for every
                        ' pair.
                        Exit For
                    End If
                Next

            End If
        Else
            'IF SEARCHING FOR WIC APPOINTMENTS, THERE NEEDS TO BE AT LEAST ONE APPOINTMENT TYPE FILTER AND PER FILTER, IT CANNOT BE EMPTY
            If Me.AppointmentTypesFilter Is Nothing OrElse
                Me.AppointmentTypesFilter.Count = 0 Then
                ErrorCount += 1
                Me.AddValidationError("AppointmentTypeFilters", StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.ValidationErrorMessages.AppointmentTypesRequired, MessageType.Erratum)
            ElseIf Me.AppointmentTypesFilter.Any(Function(_ATF) _ATF.HasError(NameOf(AppointmentTypeSearchFilter))) Then
                Return False
            End If
        End If

        ' The host's summary is refreshed after the checks, so it lists the errors just recorded.
        If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
            EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
        ElseIf Me.IsFamilyAppointmentAvailabilityView Then
            EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
        End If

        Return ErrorCount = 0
    End Function

    ''' <summary>
    ''' In the calendar view, the form is reset for the same family, the search panel is collapsed
    ''' and hidden, the calendar's family is cleared, and the calendar is refreshed. Other hosts get
    ''' the booked list through the event.
    ''' </summary>
    Private Sub OnQuickAppointmentSchedulingCompleted(BookedAppointments As List(Of Model.Appointment))
        If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
            Me.ReInitialize(Me.m_SelectedFamily)
            Me.m_ClinicMasterCalendar.IsSearchPanelExpanded = False
            Me.m_ClinicMasterCalendar.IsSearchPanelVisible = False
            Me.m_ClinicMasterCalendar.SelectedFamily = Nothing
            Me.m_ClinicMasterCalendar.RefreshCommand.Execute(Nothing)
        Else
            RaiseEvent QuickAppointmentSchedulingCompleted(BookedAppointments)
        End If
    End Sub

    Private Sub OnQuickAppointmentSchedulingFailed(FailureReason As String)
        ' Matching ignores case. "concurrency" and "unexpected" post their own messages, and any
        ' other reason posts nothing. FailureReason must not be Nothing, because ToLower is called
        ' on it.
        Select Case FailureReason.ToLower()
            Case "concurrency"
                PostStatusMessage(StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.QuickAppointmentScheduling.InformationMessages.ConcurrencyBookFailure)
            Case "unexpected"
                PostStatusMessage(StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.QuickAppointmentScheduling.InformationMessages.UnexpectedBookFailure)
            Case Else

        End Select

        ' After any failure, the form is reset but the family is kept, so the user can search
        ' again.
        Me.ReInitialize(Me.m_SelectedFamily)
    End Sub

    ''' <summary>
    ''' The form is reset before the host is told, so the host sees default values.
    ''' </summary>
    Private Sub OnQuickAppointmentSchedulingAborted()
        Me.ReInitialize(Me.m_SelectedFamily)
        RaiseEvent QuickAppointmentSchedulingAborted()
    End Sub


    ''' <summary>
    ''' Unlike the other publishing sites, this one sends the calendar summary for every view that
    ''' is not the family view, including views that are neither.
    ''' </summary>
    Private Sub OnShowOrHideQuickAppointmentValidationError()
        If Me.IsFamilyAppointmentAvailabilityView Then
            EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
        Else
            EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
        End If
    End Sub


    ''' <summary>
    ''' These relays tag each child request with m_CallingType, so the host opens the dialog for the
    ''' right screen.
    ''' </summary>
    Private Sub OnQuickAppointmentSchedulingShowOrHidePendingListConfirmation(ShowOrHideOption As Boolean)
        RaiseEvent ShowOrHideManagePendingListAppointmentsConfirmation(m_CallingType, ShowOrHideOption)
    End Sub

    Private Sub OnQuickAppointmentSchedulingShowOrHideDuplicateAppointments(ShowOrHideOption As Boolean)
        RaiseEvent ShowOrHideManageDuplicateAppointments(m_CallingType, ShowOrHideOption)
    End Sub

    Private Sub OnQuickAppointmentSchedulingShowOrHideAddAssetsToAppointment(ShowOrHideOption As Boolean)
        RaiseEvent ShowOrHideAddAssetsToAppointment(m_CallingType, ShowOrHideOption)
    End Sub

#End Region

    ''' <summary>
    ''' This sets up a fresh form: default dates and lists, the clinic, the providers, and the rows
    ''' for the family or for the appointments to schedule. It then subscribes to the aggregator
    ''' events. The constructors must assign their fields before calling it.
    ''' </summary>
    Private Sub Initialize(Family As Model.Family)
        'Unsubscribe event subscriptions from prior instantiation
        ' NOTE: This does not prevent the method in THIS instantiation from being called by event delegates from its prior instantiations,
        ' as is the case when navigating out of and back into the view. When this happens, properties (like m_IsInitializing) are reset
        ' as soon as this method is re-entered; so the focus is shifted away from the proper instatiation despite the event!.
        'Potential side effects from the above should be mitigated once all initialization is complete and the flags are reset on the 
        ' current instance.
        EventAggregatorService.EventService.GetEvent(Of AppointmentTypeFilterValueChanged).Unsubscribe(AddressOf Me.OnAppointmentTypeFilterValueChanged)
        EventAggregatorService.EventService.GetEvent(Of UpdateIndiviualSpecialNeedsInfo).Unsubscribe(AddressOf OnUpdateIndiviualSpecialNeedsInfo)

        ' This flag stays set until the end of the method, so that rows added here do not trigger
        ' validation.
        Me.m_IsInitializing = True

        Me.m_AppointmentTypesFilterForFamily = New ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)()
        Me.m_AppointmentTypesFilter = New ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)()
        ' The default range runs from today to one month later. AddMonths clamps to the shorter
        ' month, so a start on the 31st before a 30-day month ends on the 30th.
        Me.m_StartDate = Model.TormevoDate.Today.Date
        Me.m_EndDate = Me.m_StartDate.Value.AddMonths(1)
        Me.m_TimePreferences = New List(Of Model.TimePreference)()
        Me.m_TimePreferences.AddRange(Model.AppointmentModule.GetListOfTimePreference())
        ' First throws if GetListOfTimePreference returns nothing.
        Me.m_SelectedTimePreference = Me.m_TimePreferences.First()
        Me.m_Languages = New List(Of Lookup.LanguageSpoken)(ConfigurationVM.LanguagesSpoken)

        ' When rescheduling online, only the first appointment's clinic is offered, and only if it
        ' is not checked out. Offline, only the current clinic is offered.
        If (Me.m_AppointmentsToBeRescheduled IsNot Nothing AndAlso Me.m_AppointmentsToBeRescheduled.Count > 0) Then
            Me.m_Clinics = New List(Of ClinicVM)(Model.AppUser.LoggedInUser.Clinics.Where(Function(_C) (_C.ID = Me.m_AppointmentsToBeRescheduled.First().ClinicID AndAlso
                                                                                                       DisconnectedParameters.Online AndAlso Not _C.IsCheckedOut) OrElse
                                                                                                       (Not DisconnectedParameters.Online AndAlso _C.ID = Model.Clinic.Current.ID)).
                                                                                     Select(Function(_C) New ClinicVM(_C)))

        Else
            ' Otherwise, online mode offers every user clinic that is not checked out, and offline
            ' mode offers only the current clinic.
            Me.m_Clinics = New List(Of ClinicVM)(Model.AppUser.LoggedInUser.Clinics.Where(Function(_C) (DisconnectedParameters.Online AndAlso Not _C.IsCheckedOut) OrElse
                                                                                                 (Not DisconnectedParameters.Online AndAlso _C.ID = Model.Clinic.Current.ID)).
                                                                              Select(Function(_C) New ClinicVM(_C)))
        End If


        ' Outside the calendar and manage-appointments flows, the clinic is the current clinic, or
        ' the rescheduled appointment's clinic. Single throws when that clinic was filtered out,
        ' for example a checked-out current clinic while online.
        If (Me.m_ClinicMasterCalendar Is Nothing AndAlso Me.m_ClinicMasterCalendarData Is Nothing) Then
            If (Me.m_AppointmentsToBeRescheduled Is Nothing OrElse Me.m_AppointmentsToBeRescheduled.Count = 0) Then
                Me.m_SelectedClinic = Me.m_Clinics.Where(Function(_C) _C.ID = Model.Clinic.Current.ID).Single()
            Else
                Me.m_SelectedClinic = Me.m_Clinics.Where(Function(_C) _C.ID = Me.m_AppointmentsToBeRescheduled.First().ClinicID).Single()
            End If
        Else
            ' This stays 0 when the calendar data has no child summary days. In that case Single
            ' throws unless a clinic with ID 0 is in the list.
            Dim ClinicID As Integer
            If (Me.m_ClinicMasterCalendar IsNot Nothing) Then
                ClinicID = Me.m_ClinicMasterCalendar.ActiveContextClinic.ID
            ElseIf (Me.m_ClinicMasterCalendarData IsNot Nothing AndAlso Me.m_ClinicMasterCalendarData.ChildSummaryDays.Count > 0) Then
                ClinicID = Me.m_ClinicMasterCalendarData.ChildSummaryDays(0).Group.ID
            End If
            Me.m_SelectedClinic = Me.m_Clinics.Where(Function(_C) _C.ID = ClinicID).Single()
        End If

        ' Providers are loaded only after m_SelectedClinic is set, since LoadProviders reads
        ' IsResourceBasedClinic.
        Me.LoadProviders(Me.m_SelectedClinic.Clinic)

        Me.m_IsMonday = True
        Me.m_IsTuesday = True
        Me.m_IsWednesday = True
        Me.m_IsThursday = True
        Me.m_IsFriday = True
        ' The default language is the clinic configuration's language. Single throws if the copied
        ' list lacks it.
        Me.m_SelectedLanguage = Me.m_Languages.Where(Function(_L) _L.ID = Model.ClinicConfiguration.Current.lkLanguageSpokenID).Single()

        ' Only the general list raises CollectionChanged to this class, and ReInitialize repeats
        ' this for its new list.
        AddHandler Me.m_AppointmentTypesFilter.CollectionChanged, New Specialized.NotifyCollectionChangedEventHandler(AddressOf OnAppointmentTypeChanged)

        ' A family takes priority. Without one, appointments to schedule become fixed rows, and
        ' the search options are locked until a family is chosen.
        If (Family IsNot Nothing) Then
            Me.LoadFamily(Family)
        ElseIf (Me.m_AppointmentsToBeScheduled IsNot Nothing AndAlso Me.m_AppointmentsToBeScheduled.Count > 0) Then
            Me.m_CanUseSearchOptions = False
            For Each _Apt In Me.m_AppointmentsToBeScheduled
                Dim AptFilter As AppointmentTypeSearchFilter = Nothing
                ' An appointment with a positive individual ID and a loaded Individual gets a row
                ' for that person and type. Otherwise the time choices are generated here.
                If (Not _Apt.IndividualID <= 0 AndAlso _Apt.Individual IsNot Nothing) Then
                    AptFilter = New AppointmentTypeSearchFilter(_Apt.Individual, _Apt.AppointmentTypeID, If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current))
                Else
                    Dim AppointmentMinutes As Integer = _Apt.AppointmentType.MinimumTime
                    Dim Iterator As Integer = 1
                    Dim GeneratedAppointmentTimes As IList(Of AppointmentTime) = New List(Of AppointmentTime)()
                    ' The time choices run from the minimum to the maximum in increment steps. For
                    ' example, 15, 45 and 15 give IDs 1 to 3 with values 15, 30 and 45. A zero or
                    ' negative increment would never leave this loop.
                    While (AppointmentMinutes <= _Apt.AppointmentType.MaximumTime)
                        Dim _AptTime As New AppointmentTime() With {.ID = Iterator, .Name = AppointmentMinutes.ToString(), .TimeValue = AppointmentMinutes}
                        GeneratedAppointmentTimes.Add(_AptTime)
                        AppointmentMinutes += _Apt.AppointmentType.IncreamentalDuration
                        Iterator += 1
                    End While
                    ' The default time must be one of the generated steps. A default of 20 with
                    ' 15-minute steps leaves no match, and Single throws.
                    Dim FinalMatchedAptTime As AppointmentTime = GeneratedAppointmentTimes.Where(Function(_AT) _AT.TimeValue = _Apt.AppointmentType.DefaultTime).Single()
                    ' The arguments are: not high risk, one appointment, the default time, the
                    ' type, and no individual.
                    AptFilter = New AppointmentTypeSearchFilter(False,
                                                                1, FinalMatchedAptTime, _Apt.AppointmentTypeID, Nothing, If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current))
                End If
                ' The row's time is then set to the appointment's actual booked length. For
                ' example, a 10:00 to 10:30 slot gives 30. Single throws unless exactly one of the
                ' row's choices matches that length.
                AptFilter.SelectedAppointmentTime = AptFilter.AppointmentTimes.Where(Function(_AT) _AT.TimeValue = (_Apt.ScheduledEndTime - _Apt.ScheduledStartTime).TotalMinutes).Single()
                m_AppointmentTypesFilterForFamily.Add(AptFilter)
            Next
        End If

        ' Only the backing field is set, so the rows' own IsSelected values are not pushed here.
        Me.m_IsSelectAllFamilyAppointmentTypeFilter = True


        ' Subscribing happens last, after the Unsubscribe calls at the top, so each Initialize
        ' leaves one subscription per event for this instance.
        EventAggregatorService.EventService.GetEvent(Of AppointmentTypeFilterValueChanged).Subscribe(AddressOf Me.OnAppointmentTypeFilterValueChanged)
        EventAggregatorService.EventService.GetEvent(Of UpdateIndiviualSpecialNeedsInfo).Subscribe(AddressOf Me.OnUpdateIndiviualSpecialNeedsInfo)
        Me.m_IsInitializing = False
    End Sub


    ''' <summary>
    ''' This resets the search form to its defaults after booking ends, fails or is aborted. It
    ''' keeps the clinic, language and time lists and the appointment lists from construction. The
    ''' child view model is kept as a reference, but its results are hidden.
    ''' </summary>
    Private Sub ReInitialize(Optional Family As Model.Family = Nothing)
        Me.ClearAllValidationErrors()
        Me.m_IsReInitializing = True
        ' New collections replace the old ones, so the general list needs its CollectionChanged
        ' handler added again at once.
        Me.m_AppointmentTypesFilterForFamily = New ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)()
        Me.m_AppointmentTypesFilter = New ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)()
        AddHandler Me.m_AppointmentTypesFilter.CollectionChanged, New Specialized.NotifyCollectionChangedEventHandler(AddressOf OnAppointmentTypeChanged)
        Me.m_IsSunday = False
        Me.m_IsSaturday = False
        Me.m_IsMonday = True
        Me.m_IsTuesday = True
        Me.m_IsWednesday = True
        Me.m_IsThursday = True
        Me.m_IsFriday = True
        Me.m_SelectedLanguage = Me.m_Languages.Where(Function(_L) _L.ID = Model.ClinicConfiguration.Current.lkLanguageSpokenID).Single()
        Me.m_StartDate = Model.TormevoDate.Today.Date
        Me.m_EndDate = Me.m_StartDate.Value.AddMonths(1)
        Me.m_IsSelectAllFamilyAppointmentTypeFilter = True
        ' The clinic returns to the current clinic when it is present in m_Clinics;
        ' otherwise the clinic already selected is kept. Providers are reloaded for it.
        Me.m_SelectedClinic = If(Me.m_Clinics.Where(Function(_C) _C.ID = Model.Clinic.Current.ID).SingleOrDefault(), Me.m_SelectedClinic)
        ' LoadProviders also clears the selected provider. It is cleared again below for the same
        ' reason.
        Me.LoadProviders(Me.m_SelectedClinic.Clinic)
        Me.m_SelectedTimePreference = Me.m_TimePreferences.First()
        Me.m_SelectedProvider = Nothing
        Me.m_IsQuickAppointmentSchedulingResultsAvailable = False
        Me.m_AllowOverbooking = False
        ' While m_IsReInitializing is set, LoadFamily skips the "no appointments needed" message.
        ' Without a family, the selection is cleared but Individuals keeps its last list.
        If (Family IsNot Nothing) Then
            Me.LoadFamily(Family)
        Else
            Me.m_SelectedFamily = Nothing
        End If
        ' The fields above were written directly, without setters, so one broad notification is
        ' raised before Reloaded.
        Me.RaisePropertyChanged()
        RaiseEvent Reloaded()
        m_IsReInitializing = False
    End Sub

    ''' <summary>
    ''' This needs StartDate and EndDate to have values, because .Value throws otherwise. OnSearch
    ''' runs Validate first. With a family, the criteria come from the checked family rows; without
    ''' one, they come from the general rows.
    ''' </summary>
    Private Function GetSearchCritera() As AppointmentAvailabilitySearchCriteria
        Dim SearchCriteria As New AppointmentAvailabilitySearchCriteria()
        SearchCriteria.StartDate = Me.StartDate.Value
        SearchCriteria.EndDate = Me.EndDate.Value
        If Me.SelectedTimePreference IsNot Nothing Then SearchCriteria.PreferredTime = Me.SelectedTimePreference.TimeValue
        If (Me.SelectedProvider IsNot Nothing) Then
            ' A chosen provider becomes the only staff resource. Its kind sets either IsWICStaff
            ' or IsGenericStaff, never both.
            SearchCriteria.Resources = New Framework.ThreadSafeObservableCollection(Of CalendarResource)(New CalendarResource() {New CalendarResource With {.ID = Me.SelectedProvider.ID, _
                                                                                                                                                .Name = Me.SelectedProvider.FullName, _
                                                                                                                                                .Description = Me.SelectedProvider.FullName, _
                                                                                                                                                .ResourceType = CalendarResourceType.Staff}}.ToList())
            If (Me.SelectedProvider.IsWICStaff) Then
                SearchCriteria.IsWICStaff = True
            Else
                SearchCriteria.IsGenericStaff = True
            End If
        End If

        ' The search is always limited to the one selected clinic.
        SearchCriteria.Groups = New Framework.ThreadSafeObservableCollection(Of CalendarGroup)(New CalendarGroup() {New CalendarGroup With {.ID = Me.SelectedClinic.ID, _
                                                                                                                                   .Name = Me.SelectedClinic.ClinicName, _
                                                                                                                                   .Description = Me.SelectedClinic.ClinicName, _
                                                                                                                                   .GroupType = CalendarGroupType.Clinic}}.ToList())
        SearchCriteria.IsOverbookingAllowed = Me.AllowOverbooking
        Dim AppointmentTypes As New List(Of AppointmentTypeSearchFilter)()
        Dim AppointmentEvents As New Framework.ThreadSafeObservableCollection(Of CalendarEventSubType)()

        If (Me.IsFamilySelected) Then
            ' With a family, each checked row becomes one appointment type and one event subtype.
            ' Its EventType is the zero value of CalendarEventType, unlike the general branch.
            AppointmentTypes = Me.AppointmentTypesFilterForFamily.Where(Function(_A) _A.IsSelected).ToList()
            AppointmentEvents = New Framework.ThreadSafeObservableCollection(Of CalendarEventSubType)(Me.AppointmentTypesFilterForFamily.Where(Function(_A) _A.IsSelected).
                                                                                                       Select(Function(_A) New CalendarEventSubType() With {.ID = _A.SelectedAppointmentType.ID, .Name = _A.SelectedAppointmentType.Name, .Description = _A.SelectedAppointmentType.Name, .MinimumTime = _A.SelectedAppointmentType.MinDuration, .DefaultTime = _A.SelectedAppointmentType.DefaultTime, .MaximumTime = _A.SelectedAppointmentType.MaxDuration, .IncreamentalDuration = _A.SelectedAppointmentType.IncreamentalDuration, .EventType = CType(Nothing, CalendarEventType)}).ToList())
        Else
            ' Without a family, a row with a count of 3 adds 3 search entries, each carrying the
            ' count 3, but only one event subtype. Rows need a count and a type, or .Value and the
            ' member access throw.
            For Each _Atf In Me.AppointmentTypesFilter
                For i = 1 To _Atf.NumberOfAppointments.Value 'ARRAY SHOULD MATCH NUMBER OF APPOINTMENTS
                    AppointmentTypes.Add(New AppointmentTypeSearchFilter(_Atf.IsHighRisk, _Atf.NumberOfAppointments.Value, _Atf.SelectedAppointmentTime, _Atf.SelectedAppointmentType.ID, Nothing, If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current)))
                Next

                AppointmentEvents.Add(New CalendarEventSubType() With {.ID = _Atf.SelectedAppointmentType.ID, .Name = _Atf.SelectedAppointmentType.Name,
                                                                       .Description = _Atf.SelectedAppointmentType.Name,
                                                                       .MinimumTime = _Atf.SelectedAppointmentType.MinDuration, .DefaultTime = _Atf.SelectedAppointmentType.DefaultTime,
                                                                       .MaximumTime = _Atf.SelectedAppointmentType.MaxDuration, .IncreamentalDuration = _Atf.SelectedAppointmentType.IncreamentalDuration,
                                                                       .EventType = CalendarEventType.CalendarAppointment})
            Next
        End If

        ' The days are added in order from Sunday to Saturday, and only the checked ones are
        ' included.
        Dim DaysOfWeek As New List(Of DayOfWeek)()
        If Me.IsSunday Then DaysOfWeek.Add(DayOfWeek.Sunday)
        If Me.IsMonday Then DaysOfWeek.Add(DayOfWeek.Monday)
        If Me.IsTuesday Then DaysOfWeek.Add(DayOfWeek.Tuesday)
        If Me.IsWednesday Then DaysOfWeek.Add(DayOfWeek.Wednesday)
        If Me.IsThursday Then DaysOfWeek.Add(DayOfWeek.Thursday)
        If Me.IsFriday Then DaysOfWeek.Add(DayOfWeek.Friday)
        If Me.IsSaturday Then DaysOfWeek.Add(DayOfWeek.Saturday)

        SearchCriteria.DaysOfWeek = DaysOfWeek
        SearchCriteria.AppointmentTypes = AppointmentTypes
        SearchCriteria.AvailableEventSubTypes = AppointmentEvents
        ' SelectedLanguage must be set, since its ID is read without a check.
        SearchCriteria.LanguageSpokenID = Me.SelectedLanguage.ID

        Return SearchCriteria
    End Function

    ''' <summary>
    ''' This loads a family without going through the SelectedFamily setter, so the WIC ID and
    ''' stale-result logic is skipped. Rows are appended rather than replaced, so callers start with
    ''' an empty list, as Initialize and ReInitialize do.
    ''' </summary>
    Private Sub LoadFamily(Family As Model.Family)
        Me.m_SelectedFamily = Family
        Me.m_Individuals = Me.EligibleIndividuals

        ' The language goes through its setter, so the view updates. Single throws if the family's
        ' language is not configured.
        Me.SelectedLanguage = LanguagesSpoken.Single(Function(_LS) _LS.ID = Me.m_SelectedFamily.lkLanguageSpokenID)

        ' The row source is chosen in priority order: appointments being rescheduled, then
        ' appointments to schedule, then system suggestions.
        If (Me.m_AppointmentsToBeRescheduled IsNot Nothing AndAlso Me.m_AppointmentsToBeRescheduled.Count > 0) Then
            For Each _Apt In Me.m_AppointmentsToBeRescheduled
                Dim AptFilter As AppointmentTypeSearchFilter = New AppointmentTypeSearchFilter(_Apt.Individual, _Apt.AppointmentTypeID, If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current))
                ' Each rescheduled row preselects the time equal to the appointment's current
                ' length. For example, 9:00 to 9:45 gives 45.
                AptFilter.SelectedAppointmentTime = AptFilter.AppointmentTimes.Where(Function(_AT) _AT.TimeValue = (_Apt.ScheduledEndTime - _Apt.ScheduledStartTime).TotalMinutes).Single()
                m_AppointmentTypesFilterForFamily.Add(AptFilter)
            Next
        ElseIf (Me.m_AppointmentsToBeScheduled IsNot Nothing AndAlso Me.m_AppointmentsToBeScheduled.Count > 0) Then
            For Each _Apt In Me.m_AppointmentsToBeScheduled
                Dim AptFilter As AppointmentTypeSearchFilter = Nothing
                ' This follows the same construction as in Initialize. In addition, generated rows
                ' without an individual are tagged with the family's WIC ID.
                If (Not _Apt.IndividualID <= 0 AndAlso _Apt.Individual IsNot Nothing) Then
                    AptFilter = New AppointmentTypeSearchFilter(_Apt.Individual, _Apt.AppointmentTypeID, If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current))
                Else
                    Dim AppointmentMinutes As Integer = _Apt.AppointmentType.MinimumTime
                    Dim Iterator As Integer = 1
                    Dim GeneratedAppointmentTimes As List(Of AppointmentTime) = New List(Of AppointmentTime)()
                    While (AppointmentMinutes <= _Apt.AppointmentType.MaximumTime)
                        Dim _AptTime As New AppointmentTime() With {.ID = Iterator, .Name = AppointmentMinutes.ToString(), .TimeValue = AppointmentMinutes}
                        GeneratedAppointmentTimes.Add(_AptTime)
                        AppointmentMinutes += _Apt.AppointmentType.IncreamentalDuration
                        Iterator += 1
                    End While
                    Dim FinalMatchedAptTime As AppointmentTime = GeneratedAppointmentTimes.Where(Function(_AT) _AT.TimeValue = _Apt.AppointmentType.DefaultTime).Single()
                    AptFilter = New AppointmentTypeSearchFilter(False,
                                                                1, FinalMatchedAptTime, _Apt.AppointmentTypeID, Nothing, If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current))
                    If Me.m_SelectedFamily IsNot Nothing Then
                        AptFilter.FamilyWICID = Me.m_SelectedFamily.WicId
                    End If
                End If
                AptFilter.SelectedAppointmentTime = AptFilter.AppointmentTimes.Where(Function(_AT) _AT.TimeValue = (_Apt.ScheduledEndTime - _Apt.ScheduledStartTime).TotalMinutes).Single()
                m_AppointmentTypesFilterForFamily.Add(AptFilter)
            Next
        Else
            LoadFamilyAppointmentTypesSearchFilter()
            ' The message is skipped during ReInitialize, and it is posted only when no suggested
            ' rows exist.
            If (Not (Me.m_IsReInitializing) AndAlso (Me.m_AppointmentTypesFilterForFamily Is Nothing OrElse Me.m_AppointmentTypesFilterForFamily.Where(Function(_AT) _AT.IsSystemSuggested).Count() = 0)) Then
                Me.PostStatusMessage(StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.InformationalMessages.NoAppointmentsNeeded)
            End If
        End If

    End Sub

    ''' <summary>
    ''' This rebuilds the family rows from the family's next possible appointments, plus
    ''' nutrition-education rows. It sorts them by first name and sets the date range from the first
    ''' suggestion. When nothing results, one empty row is left.
    ''' </summary>
    Private Sub LoadFamilyAppointmentTypesSearchFilter()
        Me.m_AppointmentTypesFilterForFamily.Clear()
        ' Each tuple's first item is matched to an individual, and its second and third items
        ' become the dates. Its fourth item goes where other calls pass an appointment type ID.
        Dim NextPossibleAppointments As List(Of Tuple(Of Integer, Date, Date, Integer)) = Me.m_SelectedFamily.GetNextPossibleAppointmentsForIndividuals(Nothing)

        Dim LivingIndividualsInFamily As List(Of Model.Individual) = Me.EligibleIndividuals
        For Each _NextAppointment In NextPossibleAppointments
            ' SingleOrDefault gives Nothing for an individual who is not eligible, and the row is
            ' still added without a person.
            Dim MatchedIndividual As Model.Individual = LivingIndividualsInFamily.Where(Function(_Ind) _Ind.ID = _NextAppointment.Item1).SingleOrDefault()
            Dim AppointmentTypeSearchFilter As New AppointmentTypeSearchFilter(MatchedIndividual, _NextAppointment.Item4,
                                                                               If(Me.SelectedClinic IsNot Nothing, Me.SelectedClinic.Clinic, Model.Clinic.Current))
            Me.m_AppointmentTypesFilterForFamily.Add(AppointmentTypeSearchFilter)
        Next

        'ADD NUTRITION EDUCATION INDIVIDUAL APPOINTMENTS
        Dim _NEAptType As Model.AppointmentType = Nothing
        If (Me.SelectedClinic IsNot Nothing) Then
            _NEAptType = Me.SelectedClinic.Clinic.FoodBenefitIssuanceAppointmentType
        End If

        ' Nutrition-education rows are added only when the selected clinic has an enabled
        ' nutrition-education subtype, and then one for each eligible member who needs one.
        If Me.SelectedClinic.Clinic.AppointmentTypes.Any(Function(_AT) _AT.IsNutritionEducationSubType AndAlso _AT.IsEnabled) Then
            For Each _LFM In LivingIndividualsInFamily
                If (_LFM.IsIndividualNeedsNutritionEducationIndividualAppointment()) Then
                    Dim NEInd As New AppointmentTypeSearchFilter(CType(Nothing, Model.Clinic)) : NEInd.FamilyWICID = SelectedFamily.WicId : NEInd.SelectedIndividual = _LFM : NEInd.IsSystemSuggested = True : NEInd.IsSystemSuggestedNutritionEducationIndividual = True
                    ' The first system-defined type is preselected. A row that offers no types at
                    ' all is dropped.
                    If (NEInd.AppointmentTypes IsNot Nothing AndAlso NEInd.AppointmentTypes.Count > 0) Then
                        If (NEInd.AppointmentTypes.Any(Function(_AT) _AT.IsSystemDefined)) Then
                            NEInd.SelectedAppointmentType = NEInd.AppointmentTypes.First(Function(_AT) _AT.IsSystemDefined)
                        End If
                        Me.m_AppointmentTypesFilterForFamily.Add(NEInd)
                    End If
                End If
            Next
        End If
        ' The rows are sorted by first name, and rows without an individual sort first because of
        ' the empty string. OrderBy keeps ties in their original order. The result is a new
        ' collection instance.
        Me.m_AppointmentTypesFilterForFamily = New ObjectModel.ObservableCollection(Of AppointmentTypeSearchFilter)(Me.m_AppointmentTypesFilterForFamily.OrderBy(Function(_A) If(_A.SelectedIndividual IsNot Nothing, _A.SelectedIndividual.FirstName, String.Empty)))

        ' The dates come from the first tuple in the order returned, not from the earliest one.
        ' With no suggestions, the range falls back to today plus one month.
        If (Me.m_AppointmentTypesFilterForFamily.Count > 0) Then
            If (NextPossibleAppointments IsNot Nothing AndAlso NextPossibleAppointments.Count > 0) Then
                Dim FirstAppointment As Tuple(Of Integer, Date, Date, Integer) = NextPossibleAppointments.First()
                Me.m_StartDate = FirstAppointment.Item2
                Me.m_EndDate = FirstAppointment.Item3
            Else
                Me.m_StartDate = Model.TormevoDate.Today.Date
                Me.m_EndDate = Me.m_StartDate.Value.AddMonths(1)
            End If
        Else
            Me.OnAddAppointmentFilter(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Rows added to the general list are re-pointed to the selected clinic's options when it is
    ''' not the current clinic. After initialization, any change also revalidates the whole form.
    ''' </summary>
    Protected Overridable Sub OnAppointmentTypeChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For Each _NewItem In e.NewItems
                    Dim AppointmentTypedSearchFilter As AppointmentTypeSearchFilter = CType(_NewItem, AppointmentTypeSearchFilter)
                    If (Me.SelectedClinic IsNot Nothing AndAlso
                        Not Me.SelectedClinic.ID = Model.Clinic.Current.ID) Then
                        AppointmentTypedSearchFilter.ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic(Me.SelectedClinic.Clinic)
                    End If
                Next

        End Select

        If (Not Me.m_IsInitializing AndAlso Not Me.m_IsReInitializing) Then
            If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
            End If
            Me.ClearValidationErrors("AppointmentTypeFilters")
            Me.Validate()
        End If
    End Sub

    ''' <summary>
    ''' This comes through the event aggregator, so any row publishing
    ''' AppointmentTypeFilterValueChanged triggers it. It clears the row errors without
    ''' revalidating, and it keeps select-all in step. For example, with three rows checked,
    ''' unchecking one turns select-all off, and rechecking it turns select-all back on.
    ''' </summary>
    Private Sub OnAppointmentTypeFilterValueChanged(Param As Object)
        If (Not Me.m_IsInitializing AndAlso Not Me.m_IsReInitializing) Then
            Me.ClearValidationErrors("AppointmentTypeFilters")
            If (Me.IsClinicCalendarAppointmentAvailabilityView) Then
                EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            ElseIf Me.IsFamilyAppointmentAvailabilityView Then
                EventAggregatorService.EventService.GetEvent(Of FamilyQuickAppointmentScheduling.UpdateErrorSummary).Publish(True)
            End If

            If (Me.IsFamilySelected) Then
                If (Me.AppointmentTypesFilterForFamily.Any(Function(_F) Not _F.IsSelected)) Then
                    If (Me.IsSelectAllFamilyAppointmentTypeFilter) Then
                        ' The backing field is set directly, because the setter would push the
                        ' value back to every row.
                        Me.m_IsSelectAllFamilyAppointmentTypeFilter = False
                        Me.RaisePropertyChanged(NameOf(Me.IsSelectAllFamilyAppointmentTypeFilter))
                    End If
                Else
                    If Not (Me.IsSelectAllFamilyAppointmentTypeFilter) Then
                        Me.m_IsSelectAllFamilyAppointmentTypeFilter = True
                        Me.RaisePropertyChanged(NameOf(Me.IsSelectAllFamilyAppointmentTypeFilter))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This only re-announces the property, which rereads the rows' special-needs text.
    ''' </summary>
    Private Sub OnUpdateIndiviualSpecialNeedsInfo(Param As Object)
        Me.RaisePropertyChanged(NameOf(Me.ShowSpecialNeedsInfo))
    End Sub

    ''' <summary>
    ''' The resource-based check reads SelectedClinic, not ClinicObj, so callers pass the selected
    ''' clinic's model. WIC staff come first, then the clinic's generic staff roles.
    ''' </summary>
    Private Sub LoadProviders(ClinicObj As Model.Clinic)
        If (Me.m_SelectedProvider IsNot Nothing) Then Me.m_SelectedProvider = Nothing
        If (Me.IsResourceBasedClinic) Then
            Me.m_Providers = New List(Of AppointmentModule.WICStaffOrGenericStaff)()
            Me.m_Providers.AddRange(ClinicObj.WICStaffs.Select(Function(_S) New AppointmentModule.WICStaffOrGenericStaff(_S)))
            Me.m_Providers.AddRange(Model.AppointmentModule.GetGenericStaffRolesByClinicID(ClinicObj.ID).Select(Function(_GS) New AppointmentModule.WICStaffOrGenericStaff(_GS)))
        Else
            Me.m_Providers = New List(Of AppointmentModule.WICStaffOrGenericStaff)()
        End If
        Me.RaisePropertyChanged(NameOf(Providers), NameOf(SelectedProvider))
    End Sub

    ''' <summary>
    ''' These let a host drop the aggregator subscriptions that Initialize makes.
    ''' </summary>
    Public Sub UnSubscribeAppointmentTypeChange()
        EventAggregatorService.EventService.GetEvent(Of AppointmentTypeFilterValueChanged).Unsubscribe(AddressOf Me.OnAppointmentTypeFilterValueChanged)
    End Sub

    Public Sub UnSubscribeUpdateIndiviualSpecialNeedsInfo()
        EventAggregatorService.EventService.GetEvent(Of UpdateIndiviualSpecialNeedsInfo).Unsubscribe(AddressOf OnUpdateIndiviualSpecialNeedsInfo)
    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' This applies a family chosen on the calendar through the full SelectedFamily setter.
    ''' </summary>
    Private Sub OnFamilySelected(Family As Model.Family)
        Me.SelectedFamily = Family
    End Sub

#End Region

#End Region

#Region "ViewModelBase Implementations"

    ''' <summary>
    ''' The child's errors are appended, so the host summary shows both. Concat is lazy and rebuilt
    ''' on every read.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors() As System.Collections.Generic.IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Me.m_Errors = MyBase.ValidationErrors
            If (Me.QuickAppointmentSchedulingVM IsNot Nothing) Then
                Me.m_Errors = Me.m_Errors.Concat(Me.QuickAppointmentSchedulingVM.ValidationErrors)
            End If
            Return Me.m_Errors
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' This event has an Object payload. Initialize subscribes OnAppointmentTypeFilterValueChanged
    ''' to it, and the publishers are outside this class.
    ''' </summary>
    Public Class AppointmentTypeFilterValueChanged
        Inherits CompositePresentationEvent(Of Object)
    End Class

    ''' <summary>
    ''' Initialize subscribes OnUpdateIndiviualSpecialNeedsInfo to this event, which refreshes
    ''' ShowSpecialNeedsInfo.
    ''' </summary>
    Public Class UpdateIndiviualSpecialNeedsInfo
        Inherits CompositePresentationEvent(Of Object)
    End Class
End Class
