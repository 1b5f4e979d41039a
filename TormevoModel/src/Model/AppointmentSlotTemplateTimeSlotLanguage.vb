Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template time slot language record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlotLanguage
        Inherits ModelBase

        Public Property LanguageSpoken As Lookup.LanguageSpoken
        Public Property TimeSlot As AppointmentSlotTemplateTimeSlot
        Public Property lkLanguageSpokenID As Integer

    End Class

End Namespace
