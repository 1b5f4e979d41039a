' Drives a family services workflow statistics screen. The user picks either one exact date or a
' start–end range, and the search command loads per-local-agency summaries for the agency IDs of
' the logged-in user. Selecting an agency then drills down to per-clinic summaries, passed the
' user's clinic IDs, and to per-appointment-type figures for each clinic. IsExact and IsRange are
' kept as opposites, and every date or mode change reruns Validate before the search command
' consults IsValid. Page load keeps results from the last ten minutes and otherwise reruns the
' search.
Imports System.Collections.ObjectModel
Imports Tormevo.Framework.ExceptionManagement
Imports Tormevo.Model
Public Class FamilyWorkFlowData
    Inherits ViewModelBase

    Dim m_Family As Tormevo.Model.Family
    Dim m_SelectedDate As Date?
    Dim m_StartDate As Date?
    Dim m_EndDate As Date?
    Dim m_SelectedLocalAgency As LocalAgencyStatisticsVM
    Dim m_SelectedLocalAgencyIndex As Integer
    Dim m_SelectedClinic As ClinicStatisticsVM
    Dim m_ClinicStatistics As List(Of WorkflowStatistics)
    Dim m_IsUserSelection As Boolean = False
    Dim m_AppointmentTypes As List(Of Model.AppointmentType)
    ''' <summary>
    ''' Starts in exact-date mode, which through the IsExact setter also clears range mode and runs
    ''' an initial Validate. The agency and clinic ID lists captured here from the logged-in user
    ''' are passed to every later summary query.
    ''' </summary>
    Public Sub New()
        IsExact = True
        LocalAgenciesForUser = AppUser.LoggedInUser.LocalAgencies.Select(Function(_Item) _Item.ID).ToList
        ClinicsForUser = AppUser.LoggedInUser.Clinics.Select(Function(_Item) _Item.ID).ToList
        m_AppointmentTypes = WorkflowTiming.GetAllAppointmentTypes()
        HelpLink=help.Family_Services_Analysis
    End Sub
    Dim m_IsRange As Boolean
    ''' <summary>
    ''' IsRange and IsExact each write both backing fields, so after either setter the two always
    ''' hold opposite values. Both names are raised so bound controls stay in step, and Validate
    ''' reruns because the range rules apply only in range mode.
    ''' </summary>
    Public Property IsRange() As Boolean
        Get
            Return m_IsRange
        End Get
        Set(ByVal value As Boolean)
            m_IsRange = value
            m_IsExact = Not m_IsRange
            Validate()
            RaisePropertyChanged("IsRange", "IsExact")
        End Set
    End Property

    Dim m_IsExact As Boolean

    Public Property IsExact() As Boolean
        Get
            Return m_IsExact
        End Get
        Set(ByVal value As Boolean)
            m_IsExact = value
            m_IsRange = Not m_IsExact
            Validate()
            RaisePropertyChanged("IsExact", "IsRange")
        End Set
    End Property

    Public Property LocalAgencyStatistics() As ObservableCollection(Of LocalAgencyStatisticsVM)
        Get
            Return m_LocalAgencyStatistics
        End Get
        Set(ByVal value As ObservableCollection(Of LocalAgencyStatisticsVM))
            m_LocalAgencyStatistics = value
            RaisePropertyChanged("LocalAgencyStatistics")
        End Set
    End Property
    Dim m_LocalAgencyStatistics As ObservableCollection(Of LocalAgencyStatisticsVM)

    Public Property FamilyWorkFlow() As WorkflowTiming
        Get
            Return m_FamilyWorkFlow
        End Get
        Set(ByVal value As WorkflowTiming)
            m_FamilyWorkFlow = value
            RaisePropertyChanged("FamilyWorkFlow")
        End Set
    End Property
    Dim m_FamilyWorkFlow As WorkflowTiming

    ''' <summary>
    ''' Each date setter revalidates at once, so range errors appear as soon as either end changes
    ''' rather than only at search time.
    ''' </summary>
    Public Property SelectedDate() As Date?
        Get
            Return m_SelectedDate
        End Get
        Set(ByVal value As Date?)
            m_SelectedDate = value
            Validate()
            RaisePropertyChanged("SelectedDate")
        End Set
    End Property

    Public Property StartDate() As Date?
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As Date?)
            m_StartDate = value
            Validate()
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Public Property EndDate() As Date?
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As Date?)
            m_EndDate = value
            Validate()
            RaisePropertyChanged("EndDate")
        End Set
    End Property
    ''' <summary>
    ''' Besides storing the selection, this setter runs the drill-down query. It does so only after
    ''' a search has switched on m_IsUserSelection, and only for a non-null agency; assigning
    ''' Nothing just stores and notifies.
    ''' </summary>
    Public Property SelectedLocalAgency() As LocalAgencyStatisticsVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(ByVal value As LocalAgencyStatisticsVM)
            m_SelectedLocalAgency = value
            If m_IsUserSelection And m_SelectedLocalAgency IsNot Nothing Then

                Dim clinicStatistics As New List(Of WorkflowStatistics)
                ' Exact mode with a date queries that single day; otherwise both range ends must
                ' be present. With neither, clinicStatistics stays the empty list and nothing is
                ' loaded.
                If IsExact And SelectedDate.HasValue Then
                    clinicStatistics = FamilyWorkFlow.GetWorkFlowSummaryByClinic(SelectedDate, Nothing, Nothing, m_SelectedLocalAgency.LocalAgencyID, ClinicsForUser)
                ElseIf StartDate.HasValue And EndDate.HasValue Then
                    clinicStatistics = FamilyWorkFlow.GetWorkFlowSummaryByClinic(Nothing, StartDate, EndDate, m_SelectedLocalAgency.LocalAgencyID, ClinicsForUser)
                End If

                If clinicStatistics.Count <> 0 Then
                    ' The clinic list is replaced wholesale on each selection. Each clinic's
                    ' appointment-type rows are then fetched with one call per clinic, passing all
                    ' three date values.
                    SelectedLocalAgency.ClinicStatistics = New ObservableCollection(Of ClinicStatisticsVM)(clinicStatistics.Select(Function(_Item) New ClinicStatisticsVM(_Item)))

                    For Each localAgency In SelectedLocalAgency.ClinicStatistics
                        Dim clinicAppointmentType = WorkflowTiming.GetWorkFlowSummaryByAppointmentTypeAndClinic(SelectedDate, StartDate, EndDate, localAgency.ClinicID)
                        For Each clinicType In clinicAppointmentType
                            localAgency.ClinicAppointmentTypeStatistics.Add(New ClinicAppointmentTypeStatisticsVM(clinicType))
                        Next
                    Next
                End If
            End If

            RaisePropertyChanged("SelectedLocalAgency")
        End Set
    End Property

    Dim m_LocalAgenciesForUser As List(Of Integer)
    Public Property LocalAgenciesForUser As List(Of Integer)
        Get
            Return m_LocalAgenciesForUser
        End Get
        Set(ByVal value As List(Of Integer))
            m_LocalAgenciesForUser = value
        End Set
    End Property

    Dim m_ClinicsForUser As List(Of Integer)
    Public Property ClinicsForUser As List(Of Integer)
        Get
            Return m_ClinicsForUser
        End Get
        Set(ByVal value As List(Of Integer))
            m_ClinicsForUser = value
        End Set
    End Property

    Private _PreviousSearchExecutionTime As DateTime
    Public Property PreviousSearchExecutionTime() As DateTime
        Get
            Return _PreviousSearchExecutionTime
        End Get
        Set(ByVal value As DateTime)
            _PreviousSearchExecutionTime = value
        End Set
    End Property

    ''' <summary>
    ''' The getter formats the last search time, so 2:05 PM becomes "Results as of 2:05 PM". The
    ''' setter ignores its value and only raises the change.
    ''' </summary>
    Public Property SearchResultsUptoDateMessage() As String
        Get
            Return "Results as of " & Format(PreviousSearchExecutionTime, "h:mm tt")
        End Get
        Set(value As String)
            RaisePropertyChanged("SearchResultsUptoDateMessage")
        End Set
    End Property
    Dim m_DisplaySearchResultsUptoDateImage As Boolean
    ''' <summary>
    ''' Also raises SearchResultsUptoDateMessage, so the time text refreshes whenever the indicator
    ''' is toggled.
    ''' </summary>
    Public Property DisplaySearchResultsUptoDateImage As Boolean
        Get
            Return m_DisplaySearchResultsUptoDateImage
        End Get
        Set(ByVal value As Boolean)
            m_DisplaySearchResultsUptoDateImage = value
            RaisePropertyChanged("DisplaySearchResultsUptoDateImage", "SearchResultsUptoDateMessage")
        End Set
    End Property

    ''' <summary>
    ''' Always reports False and forces the base field to False, so this screen stays editable
    ''' whatever a caller sets.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            'do not allow page to be marked as read only
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    ''' <summary>
    ''' A new RelayCommand wrapping OnSearchCommand is returned on every read. OnPageLoad executes
    ''' it directly to refresh stale results.
    ''' </summary>
    Public ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
        Get
            Dim action As Action(Of Object) = AddressOf OnSearchCommand
            Return New RelayCommand(action)
        End Get
    End Property

    ''' <summary>
    ''' A fresh WorkflowTiming is created on every search, even an invalid one. A valid search
    ''' rebuilds the agency list for the active mode, clears the selection and enables drill-down.
    ''' An empty result shows an informational message and disables drill-down again.
    ''' </summary>
    Private Sub OnSearchCommand(ByVal param As Object)
        FamilyWorkFlow = New WorkflowTiming()
        If IsValid Then
            LocalAgencyStatistics = New ObservableCollection(Of LocalAgencyStatisticsVM)
            If IsExact And SelectedDate.HasValue Then
                Dim localAgencyList = FamilyWorkFlow.GetWorkFlowSummaryByLocalAgency(SelectedDate, Nothing, Nothing, LocalAgenciesForUser)
                LocalAgencyStatistics = New ObservableCollection(Of LocalAgencyStatisticsVM)(localAgencyList.Select(Function(_Item) New LocalAgencyStatisticsVM(_Item, SelectedDate, Nothing, Nothing)))
            ElseIf IsRange And StartDate.HasValue And EndDate.HasValue Then
                Dim localAgencyList = FamilyWorkFlow.GetWorkFlowSummaryByLocalAgency(Nothing, StartDate, EndDate, LocalAgenciesForUser)
                LocalAgencyStatistics = New ObservableCollection(Of LocalAgencyStatisticsVM)(localAgencyList.Select(Function(_Item) New LocalAgencyStatisticsVM(_Item, Nothing, StartDate, EndDate)))
            End If
            ' Because the value is Nothing, the setter runs no clinic query here. The flag set
            ' next lets later user selections trigger one.
            SelectedLocalAgency = Nothing
            m_IsUserSelection = True
            If LocalAgencyStatistics.Count = 0 Then
                Dim e As New Tormevo.Clinic.ViewModel.Events.StatusMessageEventArgs(String.Format(StringTable.FamilyWorkFlow.Results), Tormevo.Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.ShowStatusMessageBoxEvent).Publish(e)
                m_IsUserSelection = False
            End If
        Else
            IsValidationErrorSummaryVisible = True
        End If

        ' The time is recorded only for a valid search, which restarts OnPageLoad's ten-minute
        ' window.
        If IsValid Then
            PreviousSearchExecutionTime = TormevoDateTime.Now
        End If
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        EventAggregatorservice.EventService.GetEvent(Of Tormevo.Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    ''' <summary>
    ''' Only range mode is checked; exact mode adds no errors. The span may be at most 14 days: a
    ''' start on the 1st with an end on the 15th gives DateDiff 14 and passes, while an end on the
    ''' 16th gives 15 and fails. An end before the start, or only one end filled in, is also an
    ''' error, and all of these go under the DateRange key.
    ''' </summary>
    Private Sub Validate()
        ClearAllValidationErrors()
        IsValidationErrorSummaryVisible = False
        If IsRange Then
            If StartDate.HasValue And EndDate.HasValue Then
                If DateDiff("d", StartDate, EndDate) > 14 Then
                    AddValidationError("DateRange", StringTable.FamilyWorkFlow.DateRange, MessageType.Erratum)
                ElseIf DateDiff("d", StartDate, EndDate) < 0 Then
                    AddValidationError("DateRange", StringTable.FamilyWorkFlow.DateShuffle, MessageType.Erratum)
                End If
            ElseIf StartDate.HasValue Then
                AddValidationError("DateRange", StringTable.FamilyWorkFlow.DateRange, MessageType.Erratum)
            ElseIf EndDate.HasValue Then
                AddValidationError("DateRange", StringTable.FamilyWorkFlow.DateRange, MessageType.Erratum)
            End If
        End If
    End Sub
    Public ReadOnly Property PageLoadCommand() As System.Windows.Input.ICommand
        Get
            Dim action As Action(Of Object) = AddressOf OnPageLoad
            Return New RelayCommand(action)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Dim action As Action(Of Object) = AddressOf OnCancel
            Return New RelayCommand(action)
        End Get
    End Property
    ''' <summary>
    ''' Does nothing when there are no prior results. Ten or more minutes after the last valid
    ''' search, the search reruns and the up-to-date indicator is hidden. Sooner than that, the
    ''' results are kept and the indicator is shown.
    ''' </summary>
    Private Sub OnPageLoad(ByVal e As Object)
        'set indicator
        If LocalAgencyStatistics IsNot Nothing AndAlso LocalAgencyStatistics.Count > 0 Then
            If (TormevoDateTime.Now - PreviousSearchExecutionTime).TotalMinutes >= 10 Then
                SearchCommand.Execute(Nothing)
                DisplaySearchResultsUptoDateImage = False
            Else
                DisplaySearchResultsUptoDateImage = True
                If SelectedLocalAgency IsNot Nothing Then
                    ' Re-announces the current agency without re-querying. Passing Nothing through
                    ' the setter only notifies; the field is then restored directly and notified
                    ' again, so the view reselects it while the setter's clinic query is bypassed.
                    Dim selectedAgency As LocalAgencyStatisticsVM
                    selectedAgency = SelectedLocalAgency
                    SelectedLocalAgency = Nothing
                    m_SelectedLocalAgency = selectedAgency
                    RaisePropertyChanged("SelectedLocalAgency")
                End If
            End If

        End If
    End Sub
End Class
