Namespace Tormevo.Model

    ''' <summary>
    ''' Communication type record, as the view models read it.
    ''' </summary>
    Public Class CommunicationType
        Inherits ModelBase

        Public Property AppointmentTypeID As Integer
        Public Property ClinicID As Integer?
        Public Property CommunicationFunctionalAreaID As Integer
        Public Property Name As String
        Public Property TemplateManagerID As Integer

    End Class

End Namespace
