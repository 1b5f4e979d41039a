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

        ' b1
        ''' <summary>The individuals a case sanction applies to, with their names.</summary>
        <OperationContract()>
        Function GetSanctionedIndividuals(CaseSanctionID As Integer) As List(Of SanctionedIndividual)

        ''' <summary>Replaces the individuals a case sanction applies to.</summary>
        <OperationContract()>
        Sub SaveSanctionedIndividuals(IndividualIDs As List(Of Integer), CaseSanctionID As Integer)

        ''' <summary>Every alert of the family.</summary>
        <OperationContract()>
        Function GetAlertsForFamily(FamilyID As Integer) As List(Of AlertFamily)

        ''' <summary>Stores the family alert; returns its ID.</summary>
        <OperationContract()>
        Function SaveAlertFamily(Alert As AlertFamily) As Integer

    End Interface

End Namespace
