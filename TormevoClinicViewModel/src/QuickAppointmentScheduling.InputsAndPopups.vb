''' <summary>
''' What the availability search hands the quick scheduling step, and the popups it shows while booking.
''' </summary>
Partial Public Class QuickAppointmentScheduling

    Private m_ShowPopup As Boolean

    ''' <summary>Books the appointments already chosen on the calendar for the family.</summary>
    Public Sub New(Family As Model.Family, AppointmentsToBeScheduled As List(Of Model.Appointment), ClinicCalendarData As SummaryDaySummary)
        Me.Family = Family
        Me.Appointments = AppointmentsToBeScheduled
        Me.ClinicCalendarData = ClinicCalendarData
        ProposeAppointments()
    End Sub

    ''' <summary>Books what the search criteria find for the family; NewRequestID is the telehealth request being answered.</summary>
    Public Sub New(Family As Model.Family, Criteria As AppointmentAvailabilitySearchCriteria, NewRequestID As Integer?)
        Me.Family = Family
        Me.Criteria = Criteria
        Me.NewRequestID = NewRequestID
        ProposeAppointments()
    End Sub

    ''' <summary>Moves the family's appointments to what the search criteria find.</summary>
    Public Sub New(Family As Model.Family, AppointmentsToBeRescheduled As List(Of Model.Appointment), Criteria As AppointmentAvailabilitySearchCriteria)
        Me.Family = Family
        Me.Appointments = AppointmentsToBeRescheduled
        Me.Criteria = Criteria
        ProposeAppointments()
    End Sub

    Public Property Family As Model.Family
    Public Property Appointments As List(Of Model.Appointment)
    Public ReadOnly Property Criteria As AppointmentAvailabilitySearchCriteria
    Public ReadOnly Property ClinicCalendarData As SummaryDaySummary
    Public ReadOnly Property NewRequestID As Integer?

    ''' <summary>False when the host shows only the confirm button.</summary>
    Public Property IsCancelCommandNeeded As Boolean = True
    Public Property ShowFamilyID As Boolean

    Public Property ManageDuplicateAppointmentsVM As ManageDuplicateAppointments
    Public Property PendingListConfirmation As PendingListAppointmentsConfirmation
    Public Property AddAssetsToAppointmentVM As AddAssetsToAppointment

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged(NameOf(ShowPopup))
        End Set
    End Property

End Class
