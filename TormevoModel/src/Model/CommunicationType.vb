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

        ''' <summary>IDs of the communication types that screens send by name.</summary>
        Public Enum Types
            BreastPumpReturnAgreement = 36
        End Enum


        ''' <summary>The clinic's own communication types and those kept for every clinic.</summary>
        Public Shared Function GetCommunicationTypeByClinicID(ClinicID As Integer) As List(Of CommunicationType)
            Return DataServicesFactory.GetCommonDataService().GetCommunicationTypesByClinicID(ClinicID)
        End Function

        ''' <summary>The communication type of that ID; Nothing when there is none.</summary>
        Public Shared Function GetCommunicationTypeByID(ID As Integer) As CommunicationType
            Return DataServicesFactory.GetCommonDataService().GetCommunicationTypeByID(ID)
        End Function
    End Class

End Namespace
