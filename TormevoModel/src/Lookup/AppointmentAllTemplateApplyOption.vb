Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Appointment all template apply option lookup item.
    ''' </summary>
    Public Class AppointmentAllTemplateApplyOption
        Inherits LookupBase

        Public Property AppointmentTemplateDurationTypeID As Integer

    End Class

End Namespace
