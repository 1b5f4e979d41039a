Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplate
        Inherits ModelBase

        Public Property AppointmentTemplateDurationTypeID As Integer
        Public Property CanHandleHighRisk As Boolean
        Public Property Clinic As Clinic
        Public Property GenericStaffRole As GenericStaffRole
        Public Property IsEnabled As Boolean
        Public Property IsNumberTemplate As Boolean
        Public Property TimeSlots As List(Of TimeSlot)
        Public Property WICStaff As WICStaff

    End Class

End Namespace
