Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Appointment template duration type lookup item.
    ''' </summary>
    Public Class AppointmentTemplateDurationType
        Inherits LookupBase

    End Class

End Namespace
