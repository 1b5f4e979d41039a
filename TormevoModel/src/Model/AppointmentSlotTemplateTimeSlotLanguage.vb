Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment slot template time slot language record, as the view models read it.
    ''' </summary>
    Public Class AppointmentSlotTemplateTimeSlotLanguage
        Inherits ModelBase

        Public Property LanguageSpoken As Lookup.LanguageSpoken
        ''' <summary>Back to the owner; not sent, as the owner carries this record.</summary>
        <System.Runtime.Serialization.IgnoreDataMember>
        Public Property TimeSlot As AppointmentSlotTemplateTimeSlot
        Public Property lkLanguageSpokenID As Integer

    End Class

End Namespace
