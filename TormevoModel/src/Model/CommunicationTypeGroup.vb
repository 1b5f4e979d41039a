Namespace Tormevo.Model

    ''' <summary>
    ''' A group of communication types as the communication screens list them: its functional area
    ''' (1 is appointments) and the group names it has at the local agency and at the clinic.
    ''' </summary>
    Public Class CommunicationTypeGroup
        Inherits ModelBase

        Public Property CommunicationFunctionalAreaID As Integer
        ''' <summary>A group the system defines for appointments.</summary>
        Public Property IsSystemDefinedAppointment As Boolean
        Public Property LocalAgencyGroupName As String
        Public Property ClinicGroupName As String

    End Class

End Namespace
