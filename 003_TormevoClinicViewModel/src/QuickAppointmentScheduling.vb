''' <summary>
''' Books the appointments a family needs in one step from the availability search. Results and
''' the popups it needs (duplicates, pending list, assets) are reported through events.
''' </summary>
Public Class QuickAppointmentScheduling
    Inherits ViewModelBase

    Public Event BookAppointmentsCompleted(ByVal BookedAppointments As List(Of Model.Appointment))
    Public Event BookAppointmentsFailed(ByVal FailureReason As String)
    Public Event AbortSchedulingAppointment()
    Public Event ShowOrHideValidationError()
    Public Event ShowOrHideManageDuplicateAppointments(ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideManagePendingListAppointmentsConfirmation(ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideAddAssetsToAppointment(ByVal ShowOrHideOption As Boolean)
End Class
