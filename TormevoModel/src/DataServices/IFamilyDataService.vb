Namespace Tormevo.Model

    ''' <summary>
    ''' Families, their members and participants.
    ''' </summary>
    <ServiceContract()>
    Public Interface IFamilyDataService
        Inherits IFamilyDataSvc

        ''' <summary>The ID of the individual with that participant ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer?

    End Interface

End Namespace
