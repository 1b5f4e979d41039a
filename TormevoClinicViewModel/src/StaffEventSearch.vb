Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Windows.Input
Imports Tormevo.Utility.Interfaces

''' <summary>
''' Class to hold Staff Event Search criteria for ClinicMasterCalendar
''' </summary>
''' <remarks></remarks>
Public Class StaffEventSearch : Inherits ViewModelBase

#Region "Events"

    ''' <summary>
    ''' Both events fire on every valid search, one for each master calendar that consumes the
    ''' criteria.
    ''' </summary>
    Public Event SearchClickedForClinicMasterCalendar(ByVal Criteria As MasterCalendarSearchCriteria, ByVal SearchType As ClinicMasterCalendarSearchType)
    Public Event SearchClickedForStaffEventMasterCalendar(ByVal Criteria As MasterCalendarSearchCriteria, ByVal SearchType As StaffEventMasterCalendarSearchType)

#End Region

#Region "Constructor"

    Public Sub New()

        Initialize()

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Replaced with a new object on each search, so groups and IDs from an earlier search
    ''' never carry over.
    ''' </summary>
    Private m_Criteria As ScheduledStaffEventSearchCriteria
    Public Property Criteria As ScheduledStaffEventSearchCriteria
        Get
            Return m_Criteria
        End Get
        Private Set(ByVal Value As ScheduledStaffEventSearchCriteria)
            m_Criteria = Value
        End Set
    End Property

    Private m_Title As String
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
            RaisePropertyChanged("Title")
        End Set
    End Property

    Private m_IsTitleExact As Boolean
    Public Property IsTitleExact() As Boolean
        Get
            Return m_IsTitleExact
        End Get
        Set(ByVal Value As Boolean)
            m_IsTitleExact = Value
            RaisePropertyChanged("IsTitleExact")
        End Set
    End Property

    Private m_StartDate As Nullable(Of Date)
    Public Property StartDate() As Nullable(Of Date)
        Get
            Return m_StartDate
        End Get
        Set(ByVal Value As Nullable(Of Date))
            m_StartDate = Value
            RaisePropertyChanged("StartDate")
            ' Re-runs the range check so the EndDate error follows the new start date.
            EndDate = m_EndDate
        End Set
    End Property

    Private m_EndDate As Nullable(Of Date)
    Public Property EndDate() As Nullable(Of Date)
        Get
            Return m_EndDate
        End Get
        Set(ByVal Value As Nullable(Of Date))

            ' Clears the old error first so a corrected end date does not leave a stale
            ' message behind.
            ClearValidationErrors("EndDate")

            m_EndDate = Value

            ' The range is checked here, against whatever StartDate holds now, and is re-run
            ' whenever StartDate changes. An empty
            ' date on either side passes, and equal dates pass, e.g. start 5th and end 4th is
            ' an error but 5th to 5th is not.
            If m_StartDate.HasValue = True AndAlso m_EndDate.HasValue = True Then
                If m_StartDate.Value > m_EndDate.Value Then
                    AddValidationError("EndDate", StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
                End If
            End If

            ' Published on every set, including when no error was added, so the summary also
            ' hides errors that were just cleared.
            EventAggregatorService.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)


            RaisePropertyChanged("EndDate")
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property SearchCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnSearch))
        End Get
    End Property

    Public ReadOnly Property ClearCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnClear))
        End Get
    End Property

#End Region

#Region "Implementation"

    Private Sub Initialize()

        ' Set StartDate to Today and EndDate to one month after Today
        m_StartDate = TormevoDate.Today.Date
        ' Assigning the fields skips the EndDate range check, the summary publish and change
        ' notifications during construction.
        m_EndDate = TormevoDate.AddMonths(1)

    End Sub

    Private Sub OnSearch(Param As Object)

        ' When a validation error is present, nothing is built and neither event is raised.
        If IsValid = True Then

            ' Populate criteria object
            PopulateCriteria()

            ' Raise event so that criteria can be consumed by master calendar view model to execute search
            RaiseEvent SearchClickedForClinicMasterCalendar(Me.Criteria, ClinicMasterCalendarSearchType.ScheduledStaffEventSearch)

            ' Raise event so that criteria can be consumed by StaffEvent master calendar view model to execute search
            RaiseEvent SearchClickedForStaffEventMasterCalendar(Me.Criteria, StaffEventMasterCalendarSearchType.ScheduledStaffEventSearch)

        End If

    End Sub

    Private Sub PopulateCriteria()
        Criteria = New ScheduledStaffEventSearchCriteria()
        ' An empty date is passed on as Date.MinValue rather than left unset.
        Criteria.StartDate = If(StartDate.HasValue, StartDate.Value, Date.MinValue)
        Criteria.EndDate = If(EndDate.HasValue, EndDate.Value, Date.MinValue)

        ' Ensures a collection exists before the clinic group is added below.
        If (Criteria.Groups Is Nothing) Then
            Criteria.Groups = New Framework.ThreadSafeObservableCollection(Of CalendarGroup)
        End If
        ' Only the clinic context adds a calendar group. The agency contexts set just an ID,
        ' and any other context sets no location filter.
        If AppUser.LocationContext = LocationContext.Clinic Then
            Criteria.Groups.Add(New CalendarGroup() With {.ID = Tormevo.Model.Clinic.Current.ID, .Name = Tormevo.Model.Clinic.Current.ClinicName, .Description = Tormevo.Model.Clinic.Current.ClinicName, .GroupType = CalendarGroupType.Clinic})
            Criteria.ClinicID = Tormevo.Model.Clinic.Current.ID
        ElseIf AppUser.LocationContext = LocationContext.Local_Agency Then
            Criteria.LocalAgencyID = AppUser.SelectedLocalAgency.ID
        ElseIf AppUser.LocationContext = LocationContext.State_Agency Then
            Criteria.StateAgencyID = AppUser.SelectedStateAgency.ID
        End If

        ' A blank or whitespace title leaves Title unset, and IsTitleExact is then not copied
        ' either.
        If Not (String.IsNullOrWhiteSpace(Title)) Then
            Criteria.Title = Title
            Criteria.IsTitleExact = IsTitleExact
        End If

    End Sub

    Private Sub OnClear(param As Object)

        ' Clear StartDate/EndDate
        StartDate = Nothing
        ' Going through the property clears any EndDate error and refreshes the error summary.
        EndDate = Nothing

        ' Clear remaining fields to blank
        Title = Nothing
        IsTitleExact = False

    End Sub

#End Region

End Class
