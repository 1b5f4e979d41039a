' Collects the user's appointment search filters and checks the end date and date of birth as they
' are set. On search, it turns the filters into a fresh ScheduledAppointmentSearchCriteria and
' hands it out through SearchClicked. The staff and appointment-type pick lists are built lazily
' from the clinic view model held per instance, with generic staff roles appended after the named
' staff. The constructor seeds a default date range without raising change notifications. OnSearch
' builds criteria only when the instance is valid, and OnClear resets every filter through the
' property setters so bindings and validation refresh.
Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.ComponentModel.DataAnnotations

Public Class AppointmentSearch
    Inherits ViewModelBase

    ''' <summary>
    ''' Listeners receive the same object that Criteria then exposes; the next search replaces it
    ''' rather than reusing it, and the search type raised here is always ScheduledAppointment.
    ''' </summary>
    Public Event SearchClicked(ByVal Criteria As MasterCalendarSearchCriteria, SearchType As ClinicMasterCalendarSearchType)

    ''' <summary>
    ''' This is built for each instance from the clinic current when the instance is created.
    ''' The staff and appointment type lists come from it, while the clinic group in
    ''' PopulateCriteria reads Model.Clinic.Current at search time.
    ''' </summary>
    Private m_ClinicVM As ClinicVM = New ClinicVM(Model.Clinic.Current)

    Public Sub New()
        ' Initialize writes the date backing fields directly, so a new instance raises no
        ' PropertyChanged, runs no end-date check and publishes no error-summary update.
        Initialize()
    End Sub

    Public ReadOnly Property IsClinicResourceBased As Boolean
        Get
            ' Read from configuration on each access rather than cached; it decides whether
            ' CalendarResources is ever built and whether OnClear resets the selected resource.
            Return ClinicConfiguration.Current.UsesResourceBasedTemplates
        End Get
    End Property

    Private m_Criteria As ScheduledAppointmentSearchCriteria
    ''' <summary>
    ''' Only PopulateCriteria assigns this, so it is Nothing until the first valid search.
    ''' </summary>
    Public Property Criteria As ScheduledAppointmentSearchCriteria
        Get
            Return m_Criteria
        End Get
        Private Set(value As ScheduledAppointmentSearchCriteria)
            m_Criteria = value
        End Set
    End Property

    Private m_CalendarResources As IList(Of CalendarResource)
    Public ReadOnly Property CalendarResources As IList(Of CalendarResource)
        Get
            ' Built on the first read and then kept. For a clinic that is not resource-based the
            ' field stays Nothing, the property returns Nothing, and the check repeats on every
            ' read.
            If m_CalendarResources Is Nothing Then
                If IsClinicResourceBased Then
                    ' Named staff become Staff resources named by FullName; the returned List is
                    ' mutable, which the loop below relies on to append.
                    m_CalendarResources = ConvertWicStaffToCalendarResource(m_ClinicVM.Clinic.WICStaffs.Select(Function(_Staff) New AppointmentModule.WICStaff(_Staff)).ToList())

                    ' Generic staff roles for the same clinic ID are appended after the named
                    ' staff, so they follow them in the pick list.
                    For Each aItem As CalendarResource In ConvertGenericWicStaffToCalendarResource(Model.AppointmentModule.GetGenericStaffRolesByClinicID(m_ClinicVM.Clinic.ID))
                        m_CalendarResources.Add(aItem)
                    Next
                End If
            End If
            Return m_CalendarResources
        End Get
    End Property

    Private m_CalendarEventSubTypes As IList(Of CalendarEventSubType)
    Public ReadOnly Property CalendarEventSubTypes As IList(Of CalendarEventSubType)
        Get
            If m_CalendarEventSubTypes Is Nothing Then
                ' Unlike CalendarResources, this list is built regardless of the resource-based
                ' setting, once per instance.
                m_CalendarEventSubTypes = ConvertAppointmentTypesToCalendarEventSubType(m_ClinicVM.Clinic.AppointmentTypes.Select(Function(_AptType) New AppointmentType(_AptType)).ToList())
            End If
            Return m_CalendarEventSubTypes
        End Get
    End Property

    Private m_FirstName As String
    Public Property FirstName As String
        Get
            Return m_FirstName
        End Get
        Set(value As String)
            m_FirstName = value
            RaisePropertyChanged("FirstName")
        End Set
    End Property

    Private m_IsFirstNameExact As Boolean
    Public Property IsFirstNameExact As Boolean
        Get
            Return m_IsFirstNameExact
        End Get
        Set(value As Boolean)
            m_IsFirstNameExact = value
            RaisePropertyChanged("IsFirstNameExact")
        End Set
    End Property

    Private m_LastName As String
    Public Property LastName As String
        Get
            Return m_LastName
        End Get
        Set(value As String)
            m_LastName = value
            RaisePropertyChanged("LastName")
        End Set
    End Property

    Private m_IsLastNameExact As Boolean
    Public Property IsLastNameExact As Boolean
        Get
            Return m_IsLastNameExact
        End Get
        Set(value As Boolean)
            m_IsLastNameExact = value
            RaisePropertyChanged("IsLastNameExact")
        End Set
    End Property

    Private m_StartDate As Nullable(Of DateTime)
    Public Property StartDate As Nullable(Of DateTime)
        Get
            Return m_StartDate
        End Get
        Set(value As Nullable(Of DateTime))
            m_StartDate = value
            RaisePropertyChanged("StartDate")
        End Set
    End Property

    Private m_EndDate As Nullable(Of DateTime)
    Public Property EndDate As Nullable(Of DateTime)
        Get
            Return m_EndDate
        End Get
        Set(value As Nullable(Of DateTime))
            ' Earlier EndDate errors are cleared first so a corrected value does not keep a stale
            ' message. The check needs both dates and lets equal dates pass; it uses StartDate as
            ' it stands when EndDate is assigned.
            ClearValidationErrors("EndDate")
            m_EndDate = value
            If m_StartDate.HasValue AndAlso m_EndDate.HasValue _
                AndAlso m_StartDate.Value > m_EndDate.Value Then
                AddValidationError("EndDate", StringTable.ValidationErrorMessages.DateRanges.EndStartComparison, MessageType.Erratum)
            End If
            ' The error summary is told to refresh on every assignment, whether an error was added
            ' or removed.
            EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            RaisePropertyChanged("EndDate")
        End Set
    End Property

    Private m_DateOfBirth As Nullable(Of DateTime)
    Public Property DateOfBirth As Nullable(Of DateTime)
        Get
            Return m_DateOfBirth
        End Get
        Set(value As Nullable(Of DateTime))
            ClearValidationErrors("DateOfBirth")
            m_DateOfBirth = value
            ' Only dates after today fail; a birth date of today passes, and assigning Nothing
            ' just clears any earlier error.
            If m_DateOfBirth.HasValue AndAlso m_DateOfBirth.Value > TormevoDate.Today.Date Then
                AddValidationError("DateOfBirth", StringTable.Participant.ValidationErrorMessages.DateOfBirth.NotValidWithTodayDate, MessageType.Erratum)
            End If
            EventAggregatorservice.EventService.GetEvent(Of CalendarViewModelBase(Of ClinicCalendarTaskContext).UpdateErrorSummary).Publish(True)
            RaisePropertyChanged("DateOfBirth")
        End Set
    End Property

    Private m_WicID As String
    Public Property WicID As String
        Get
            Return m_WicID
        End Get
        Set(value As String)
            m_WicID = value
            RaisePropertyChanged("WicID")
        End Set
    End Property

    Private m_ParticipantID As String
    Public Property ParticipantID As String
        Get
            Return m_ParticipantID
        End Get
        Set(value As String)
            m_ParticipantID = value
            RaisePropertyChanged("ParticipantID")
        End Set
    End Property

    Private m_SelectedCalendarResource As CalendarResource
    Public Property SelectedCalendarResource As CalendarResource
        Get
            Return m_SelectedCalendarResource
        End Get
        Set(value As CalendarResource)
            m_SelectedCalendarResource = value
            RaisePropertyChanged("SelectedCalendarResource")
        End Set
    End Property

    Private m_SelectedCalendarEventSubType As CalendarEventSubType
    Public Property SelectedCalendarEventSubType As CalendarEventSubType
        Get
            Return m_SelectedCalendarEventSubType
        End Get
        Set(value As CalendarEventSubType)
            m_SelectedCalendarEventSubType = value
            RaisePropertyChanged("SelectedCalendarEventSubType")
        End Set
    End Property

#Region "Commands"
    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is created on each read of the property.
            Return New RelayCommand(AddressOf OnSearch)
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClear)
        End Get
    End Property
#End Region

    Private Sub Initialize()
        ' Direct field writes skip the EndDate check and the error-summary event; EndDate takes
        ' its value from TormevoDate.AddMonths(1).
        m_StartDate = TormevoDate.Today.Date
        m_EndDate = TormevoDate.AddMonths(1)
    End Sub
    Private Sub OnSearch(ByVal Param As Object)
        ' When IsValid is false, neither Criteria nor the event changes, so listeners keep
        ' whatever they last received.
        If IsValid Then
            PopulateCriteria()
            RaiseEvent SearchClicked(Criteria, ClinicMasterCalendarSearchType.ScheduledAppointment)
        End If

    End Sub

    Private Sub PopulateCriteria()

        ' A new instance per search keeps filters from an earlier search from carrying into this
        ' one.
        Criteria = New ScheduledAppointmentSearchCriteria
        ' Blank or whitespace-only IDs leave the criteria fields at their defaults instead of
        ' sending empty strings.
        If Not String.IsNullOrWhiteSpace(ParticipantID) Then
            Criteria.ParticipantID = ParticipantID
        End If
        If Not String.IsNullOrWhiteSpace(WicID) Then
            Criteria.WicID = WicID
        End If
        ' Missing dates become DateTime.MinValue, so after OnClear both dates are sent as
        ' MinValue.
        Criteria.StartDate = If(StartDate.HasValue, StartDate.Value, System.DateTime.MinValue)
        Criteria.EndDate = If(EndDate.HasValue, EndDate.Value, System.DateTime.MinValue)

        'Clinic is group
        If Criteria.Groups Is Nothing Then Criteria.Groups = New ThreadSafeObservableCollection(Of CalendarGroup)
        ' The current clinic is added as a Clinic group, with its name used for both Name and
        ' Description; Groups is created just above if the new criteria left it Nothing.
        Criteria.Groups.Add(New CalendarGroup With {.ID = Model.Clinic.Current.ID, .Name = Model.Clinic.Current.ClinicName, .Description = Model.Clinic.Current.ClinicName, .GroupType = CalendarGroupType.Clinic})

        ' Both names go into a single attendee. With FirstName "Ana" and LastName blank, the
        ' attendee has only FirstName set and IsLastNameExact is not copied, because each exact
        ' flag is copied only when its name is present.
        Dim Attendee As CalendarContact = Nothing
        If Not String.IsNullOrWhiteSpace(FirstName) Then
            Attendee = New CalendarContact With {.FirstName = FirstName}
            Criteria.IsFirstNameExact = IsFirstNameExact
        End If
        If Not String.IsNullOrWhiteSpace(LastName) Then
            If Attendee Is Nothing Then Attendee = New CalendarContact
            Attendee.LastName = LastName
            Criteria.IsLastNameExact = IsLastNameExact
        End If
        ' No attendee is added when both names are blank.
        If Not Attendee Is Nothing Then Criteria.Attendees.Add(Attendee)

        ' Copied as is, including Nothing, unlike the start and end dates above, which fall back
        ' to MinValue.
        Criteria.DateOfBirth = DateOfBirth

        ' At most one resource and one appointment subtype are added, matching the single
        ' selections on the form.
        If Not SelectedCalendarResource Is Nothing Then Criteria.Resources.Add(SelectedCalendarResource)

        If Not SelectedCalendarEventSubType Is Nothing Then Criteria.ScheduledEventSubTypes.Add(SelectedCalendarEventSubType)

    End Sub

    Private Function ConvertAppointmentTypesToCalendarEventSubType(ByVal _InputList As List(Of AppointmentType)) As IList(Of CalendarEventSubType)

        Dim aRtnList As New List(Of CalendarEventSubType)

        ' Empty input yields an empty list rather than Nothing; the two staff converters below
        ' follow the same rule.
        If _InputList.Count = 0 Then Return aRtnList

        aRtnList = (From _Item In _InputList
                    Select New CalendarEventSubType With {.ID = _Item.ID,
                .Name = _Item.Name}).ToList()
        Return aRtnList
    End Function

    Private Function ConvertWicStaffToCalendarResource(ByVal _InputList As List(Of AppointmentModule.WICStaff)) As IList(Of CalendarResource)

        Dim aRtnList As New List(Of CalendarResource)

        If _InputList.Count = 0 Then Return aRtnList

        aRtnList = (From _Item In _InputList
                    Select New CalendarResource With {.ID = _Item.ID,
                .Name = _Item.FullName,
                .ResourceType = CalendarResourceType.Staff}).ToList()

        Return aRtnList
    End Function

    Private Function ConvertGenericWicStaffToCalendarResource(ByVal _InputList As List(Of Model.GenericStaffRole)) As IList(Of CalendarResource)
        Dim aRtnList As New List(Of CalendarResource)

        If _InputList.Count = 0 Then Return aRtnList
        For Each aItem As Model.GenericStaffRole In _InputList
            ' The "Generic" description sets these entries apart from named staff resources, whose
            ' converter does not set Description.
            Dim aResource As New CalendarResource With {.ID = aItem.ID, .Description = "Generic", .ResourceType = CalendarResourceType.Staff}
            ' A positive sequence number is appended after a space: role Nurse with SequenceNumber
            ' 2 gives "Nurse 2", while 0 or a negative number gives just "Nurse".
            If aItem.SequenceNumber > 0 Then
                aResource.Name = aItem.AppRole.Name & " " & aItem.SequenceNumber
            Else
                aResource.Name = aItem.AppRole.Name
            End If
            aRtnList.Add(aResource)
        Next
        Return aRtnList
    End Function

    Private Sub OnClear(ByVal param As Object)
        ' Resetting through the setters raises PropertyChanged and lets the EndDate and
        ' DateOfBirth setters clear their errors and publish the error-summary refresh.
        StartDate = Nothing
        EndDate = Nothing
        WicID = Nothing
        ParticipantID = Nothing
        LastName = Nothing
        IsLastNameExact = False
        FirstName = Nothing
        IsFirstNameExact = False
        DateOfBirth = Nothing
        SelectedCalendarEventSubType = Nothing
        ' The resource selection is reset only for resource-based clinics, the only case in which
        ' CalendarResources is built.
        If IsClinicResourceBased Then
            SelectedCalendarResource = Nothing
        End If
    End Sub

End Class
