Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template time slot record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlot
        Inherits ModelBase

        Public Property AppointmentSlotTemplate As AppointmentSlotTemplate
        Public Property AppointmentTypes As List(Of AppointmentType)
        Public Property CanBeBookedOnline As Boolean
        Public Property DayOfWeek As String
        Public Property EndTime As Date?
        Public Property IsOverbookingSlot As Boolean
        Public Property Languages As List(Of AppointmentSlotTemplateTimeSlotLanguage)
        Public Property NumberOfConcurrencySlots As Object
        Public Property NumberOfConcurrentSlots As Object
        Public Property NumberOfOpenAccessSlots As Object
        Public Property NumberOfOverBookingSlots As Integer
        Public Property PercentageOfOpenAccess As Object
        Public Property StartTime As Date?

    End Class

End Namespace
