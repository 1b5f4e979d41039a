Namespace Tormevo.Model

    ''' <summary>
    ''' Families, their members and participants.
    ''' </summary>
    <ServiceContract()>
    <ServiceKnownType(GetType(Woman))>
    Public Interface IFamilyDataService
        Inherits IFamilyDataSvc

        ''' <summary>The ID of the individual with that participant ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer?

        <OperationContract()>
        Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Family)

        <OperationContract()>
        Sub SaveCndsTxHistory(Record As CndsTransactionHistory)

    End Interface

End Namespace
