''' <summary>
''' Schedules (or reschedules) appointments for the members of one family. Opened from the
''' family's appointment list (appointments booked into the same slot are rescheduled together),
''' from the Phalcon "appointment" link and from a telehealth appointment request.
''' </summary>
Public Class FamilyQuickAppointmentScheduling
    Inherits ViewModelBase

    Private m_Family As Tormevo.Model.Family
    Private m_AppointmentsToReschedule As List(Of Tormevo.Model.Appointment)
    Private m_TelehealthApptRequestID As Integer

    ''' <param name="AppointmentsToReschedule">Nothing when new appointments are scheduled.</param>
    ''' <param name="TelehealthApptRequestID">0 unless scheduling answers a telehealth request.</param>
    Public Sub New(ByVal Family As Tormevo.Model.Family, ByVal AppointmentsToReschedule As List(Of Tormevo.Model.Appointment), ByVal TelehealthApptRequestID As Integer)
        m_Family = Family
        m_AppointmentsToReschedule = AppointmentsToReschedule
        m_TelehealthApptRequestID = TelehealthApptRequestID
    End Sub

    Protected Sub PageLoaded() Handles MyBase.PageLoaded
        EventAggregatorservice.EventService.GetEvent(Of UpdateErrorSummary)().Unsubscribe(AddressOf OnUpdateErrorSummary)
        EventAggregatorservice.EventService.GetEvent(Of UpdateErrorSummary)().Subscribe(AddressOf OnUpdateErrorSummary)
    End Sub

    ''' <summary>Published by the availability search after it adds or clears a validation error.</summary>
    Public Class UpdateErrorSummary
        Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Boolean)
    End Class

    Private Sub OnUpdateErrorSummary(Value As Boolean)
        If ValidationErrors.Count = 0 AndAlso IsValidationErrorSummaryVisible Then IsValidationErrorSummaryVisible = False
        RaisePropertyChanged("ValidationErrorSummary", "ValidationErrors", "ErrorMessages", "WarningMessages", "InformationalMessages", "IsErrorsSeperatorVisible", "IsInformationSeperatorVisible")
    End Sub

End Class
