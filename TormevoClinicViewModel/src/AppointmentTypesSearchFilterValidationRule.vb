' Checks the first item of a binding group, an appointment type search filter, for a missing type,
' a missing time and a count that is absent or not positive, records any combined message on the
' filter, and publishes a filter-changed event after every validation, pass or fail.
Imports System.Globalization
Imports System.Windows.Controls

Public Class AppointmentTypesSearchFilterValidationRule
    Inherits ValidationRule

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
        Dim resultMessage As String = Nothing
        Dim appointmentTypeSearchFilter As AppointmentTypeSearchFilter = Nothing
        ' This assumes value is a BindingGroup with at least one item; any other value makes the
        ' cast or index fail.
        Dim bindingGroupItem = CType(value, System.Windows.Data.BindingGroup).Items(0)

        If TypeOf bindingGroupItem Is AppointmentTypeSearchFilter Then
            appointmentTypeSearchFilter = CType(bindingGroupItem, AppointmentTypeSearchFilter)
            ' Earlier errors under this key are cleared first so that a filter that now passes
            ' keeps no old messages.
            appointmentTypeSearchFilter.ClearValidationErrors("AppointmentTypeSearchFilter")

            If appointmentTypeSearchFilter.SelectedAppointmentType Is Nothing Then
                resultMessage &= StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.AppointmentTypeRequired & vbNewLine
            End If
            If appointmentTypeSearchFilter.SelectedAppointmentTime Is Nothing Then
                resultMessage &= StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.AppointmentTimeRequired & vbNewLine
            End If
            ' Both a null count and a count of 0 or less fail here: 0 fails and 1 passes.
            If appointmentTypeSearchFilter.NumberOfAppointments.HasValue = False OrElse (appointmentTypeSearchFilter.NumberOfAppointments.HasValue AndAlso appointmentTypeSearchFilter.NumberOfAppointments.GetValueOrDefault <= 0) Then
                resultMessage &= StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.NumberOfAppointmentTypesZeroCheck
            End If
        End If

        If resultMessage IsNot Nothing Then
            ' The filter is never Nothing here, since messages are only added inside the type
            ' check.
            appointmentTypeSearchFilter.AddValidationError("AppointmentTypeSearchFilter", resultMessage, MessageType.Erratum)
            EventAggregatorservice.EventService.GetEvent(Of AppointmentAvailabilitySearch.AppointmentTypeFilterValueChanged).Publish(Nothing)
            Return New ValidationResult(False, resultMessage)
        Else
            EventAggregatorservice.EventService.GetEvent(Of AppointmentAvailabilitySearch.AppointmentTypeFilterValueChanged).Publish(Nothing)
            Return New ValidationResult(True, resultMessage)
        End If
    End Function
End Class
