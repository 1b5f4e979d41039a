Namespace Tormevo.Model

    ''' <summary>
    ''' Link of an appointment slot template time slot to one appointment type it can be booked for.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlotAppointmentType
        Inherits ModelBase

        Public Property AppointmentType As AppointmentType
        ''' <summary>Back to the owner; not sent, as the owner carries this record.</summary>
        <System.Runtime.Serialization.IgnoreDataMember>
        Public Property TimeSlot As AppointmentSlotTemplateTimeSlot


        Public ReadOnly Property AppointmentTypeID As Integer
            Get
                Return If(AppointmentType Is Nothing, 0, AppointmentType.ID)
            End Get
        End Property

    End Class

End Namespace
