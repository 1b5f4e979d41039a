Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template time slot record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlot
        Inherits ModelBase

        ''' <summary>Back to the owner; not sent, as the owner carries this record.</summary>
        <System.Runtime.Serialization.IgnoreDataMember>
        Public Property AppointmentSlotTemplate As AppointmentSlotTemplate
        Public Property AppointmentTypes As List(Of AppointmentSlotTemplateTimeSlotAppointmentType)
        Public Property CanBeBookedOnline As Boolean
        Public Property DayOfWeek As Integer
        Public Property EndTime As TimeSpan?
        Public Property IsOverbookingSlot As Boolean
        Public Property Languages As List(Of AppointmentSlotTemplateTimeSlotLanguage)
        Public Property NumberOfConcurrencySlots As Integer?
        Public Property NumberOfOpenAccessSlots As Integer?
        Public Property NumberOfOverBookingSlots As Integer?
        Public Property PercentageOfOpenAccess As Integer?
        Public Property StartTime As TimeSpan?


        ''' <summary>The day summary's name for the concurrency slot count.</summary>
        Public ReadOnly Property NumberOfConcurrentSlots As Integer?
            Get
                Return NumberOfConcurrencySlots
            End Get
        End Property


        ''' <summary>Copies every value of this slot onto the other.</summary>
        Public Sub CopyValuesTo(Target As AppointmentSlotTemplateTimeSlot)
            For Each [property] In GetType(AppointmentSlotTemplateTimeSlot).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite)
                [property].SetValue(Target, [property].GetValue(Me))
            Next
        End Sub

    End Class

End Namespace
