Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment availability search criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppointmentAvailabilitySearchCriteria

        Public Property AppointmentTypeSearchFilters As List(Of AppointmentTypeSearchFilter)
        Public Property AvailableEventSubTypes As String
        Public Property ClinicID As Integer
        Public Property DaysOfWeek As List(Of Object)
        ''' <summary>
        ''' The range bounds are nullable, so the criteria may leave either end unset.
        ''' </summary>
        Public Property EndDate As Date?
        Public Property GenericStaffID As Integer
        Public Property Groups As String
        ''' <summary>
        ''' When false, overbooking slots are left out of the availability search.
        ''' </summary>
        Public Property IncludeOverbookingSlots As Boolean
        Public Property LanguageSpokenID As Integer
        Public Property PreferredTime As TimeSlot
        Public Property Resources As List(Of Object)
        ''' <summary>
        ''' The selected weekdays that limit which days of the range are searched.
        ''' </summary>
        Public Property SelectedDays As List(Of Integer)
        Public Property StartDate As Date?
        Public Property WICStaffID As Integer

    End Class

End Namespace
