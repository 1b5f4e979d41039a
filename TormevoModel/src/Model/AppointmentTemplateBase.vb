Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment template base record, as the view models read it.
    ''' </summary>
    Public Class AppointmentTemplateBase
        Inherits ModelBase

        Public Property AppointmentTemplateDurationType As AppointmentModule.AppointmentTemplateDurationType
        Public Property Clinic As Clinic
        Public Property Description As String
        Public Property IsEnabled As Boolean
        Public Property Name As String

    End Class

End Namespace
