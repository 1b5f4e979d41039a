''' <summary>
''' Schedules, reschedules and cancels the appointments selected on the clinic master calendar,
''' reporting the outcome and the popups it needs through events.
''' </summary>
Public Class ManageAppointments
    Inherits ViewModelBase

    Public Event AppointmentsScheduledOrCancelled(ByVal Outcome As ManageAppointmentsOutcome, ByVal DesiredSelectedDate As DateTime?)
    Public Event RefreshingCalenderDataAfterCancel()
    Public Event ShowOrHideManageDuplicateAppointments(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideCancelFutureAppointments(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideManagePendingListAppointmentsConfirmation(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowOrHideAddAssetsToAppointment(ByVal CallingType As String, ByVal ShowOrHideOption As Boolean)
    Public Event ShowFamilySearch(ByVal Value As Object)
    Public Event ShowNewFamily(ByVal Value As Object)
    Public Event FamilySelected(ByVal Family As Model.Family)
        Public Property AvailabilitySearch As Object

        Public Property CancelFutureAppointmentsVM As Object
End Class
