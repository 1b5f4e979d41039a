Namespace Tormevo.Model

    ''' <summary>
    ''' Certifications, risk codes and the Participant and Program Characteristics (PC) study.
    ''' </summary>
    <ServiceContract()>
    <ServiceKnownType(GetType(Woman))>
    Public Interface ICertificationDataService

        ''' <summary>Creates the PC study data file; True when it was created.</summary>
        <OperationContract()>
        Function ProcessParticipantAndProgramCharacteristicsStudyFile() As Boolean

        ''' <summary>Sends the created PC study data file by FTP; True when it was sent.</summary>
        <OperationContract()>
        Function ProcessParticipantAndProgramCharacteristicsStudyFTP() As Boolean

        <OperationContract()>
        Function GetRiskCodes() As List(Of RiskCode)

        <OperationContract()>
        Function GetRiskFactors() As List(Of RiskFactor)

        ''' <summary>The signature; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetSignaturebyId(ID As Integer) As Signature

        ''' <summary>
        ''' The temporary certifications of the clinic's families; BloodworkDueDetails is set to when
        ''' the bloodwork of each of them is due.
        ''' </summary>
        <OperationContract()>
        Function GetTemporaryCertificationsByClinicID(ClinicID As Integer, ByRef BloodworkDueDetails As List(Of BloodworkDueDetail)) As List(Of Certification)

        ''' <summary>Makes the data correction that the request's SystemAlertID (a SystemAlert) names.</summary>
        <OperationContract()>
        Function UpdateDataItem(Request As UpdateDataItemRequest) As UpdateDataItemResponse

        ' b6: food-benefit and M-O operations
        <OperationContract()>
        Function GetMedicalDocumentation(ActivityId As Integer) As MedicalDocumentation

    End Interface

End Namespace
