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


        ' Certifications and their terminations
        <OperationContract()>
        Function GetCertification(ID As Integer) As Certification

        <OperationContract()>
        Function GetCertificationsByIndividualID(IndividualID As Integer) As List(Of Certification)

        <OperationContract()>
        Function SaveCertification(Certification As Certification) As Integer

        ''' <summary>The termination of that certification; Nothing when it was not ended early.</summary>
        <OperationContract()>
        Function GetCertificationTermination(CertificationID As Integer) As CertificationTermination

        <OperationContract()>
        Function SaveCertificationTermination(Termination As CertificationTermination) As Integer


        ' ID card issuances
        ''' <summary>The ID cards issued to the family (FosterIndividualID Nothing) or to that foster child.</summary>
        <OperationContract()>
        Function GetCardIssuances(FamilyID As Integer?, FosterIndividualID As Integer?) As List(Of CardIssuance)

        <OperationContract()>
        Function SaveCardIssuance(CardIssuance As CardIssuance) As Integer

        <OperationContract()>
        Function GetCardDeactivations(FamilyID As Integer?, FosterIndividualID As Integer?) As List(Of CardDeactivation)

        <OperationContract()>
        Function SaveCardDeactivation(CardDeactivation As CardDeactivation) As Integer

        ' Food-benefit and M-O operations
        <OperationContract()>
        Function GetMedicalDocumentation(ActivityId As Integer) As MedicalDocumentation

        ' Appointments, clinic hours and calendar operations
        ''' <summary>Saves the risk contact with its details; returns its ID.</summary>
        <OperationContract()>
        Function SaveRiskContact(Contact As RiskContact) As Integer

        ''' <summary>The individual's risk contacts, oldest first.</summary>
        <OperationContract()>
        Function GetRiskContactHistory(IndividualID As Integer) As List(Of Tuple(Of RiskContact, Date, Date, Integer))
        ''' <summary>The breast pumps issued to the individual.</summary>
        <OperationContract()>
        Function GetBreastPumpIssuanceContacts(IndividualID As Integer) As List(Of BreastPumpIssuanceContact)

        ''' <summary>Stores the breast pump issuance; returns its ID.</summary>
        <OperationContract()>
        Function SaveBreastPumpIssuanceContact(Contact As BreastPumpIssuanceContact) As Integer

        ''' <summary>Every breast pump issuance question.</summary>
        <OperationContract()>
        Function GetBreastPumpIssuanceQuestions() As List(Of BreastPumpIssuanceQuestion)

        ''' <summary>The individual's certification in force today; Nothing when none is.</summary>
        <OperationContract()>
        Function GetActiveCertificationDetails(IndividualID As Integer) As CertificationDetail

        ''' <summary>Stores the application and the contacts attached to it (giving new ones their IDs); returns it as kept.</summary>
        <OperationContract()>
        Function SaveApplication(Application As Application) As Application

        ''' <summary>The saved answers of the PC study worksheet.</summary>
        <OperationContract()>
        Function GetStudyAssessmentAnswers() As List(Of AssessmentAnswer)

        ''' <summary>Saves the PC study worksheet answers, one per question.</summary>
        <OperationContract()>
        Function SaveStudyAssessmentAnswers(Answers As List(Of AssessmentAnswer)) As Boolean

        ''' <summary>The breastfeeding contacts of the woman (IsWoman), or those about the child.</summary>
        <OperationContract()>
        Function GetBreastFeedingContacts(IndividualID As Integer, IsWoman As Boolean) As List(Of BreastFeedingContact)

        ''' <summary>The adjunct program of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetAdjunctProgram(ID As Integer) As AdjunctProgram

        ''' <summary>Stores the breast pump issuance questions with their answers, less the deleted answers.</summary>
        <OperationContract()>
        Sub SaveBreastPumpIssuanceQuestions(Questions As List(Of BreastPumpIssuanceQuestion), DeletedAnswerIDs As List(Of Integer))

        ''' <summary>The individual's latest application; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetApplicationByIndividualID(IndividualID As Integer) As Application

        ''' <summary>The certification counts of those clinics for that month, with and without income.</summary>
        <OperationContract()>
        Function GetCertificationReportsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of CertificationReport)

        ''' <summary>Stores the immunization contact and links it to that application; the contact's ID.</summary>
        <OperationContract()>
        Function SaveImmunizationContact(Contact As ImmunizationContact, ApplicationID As Integer) As Integer

        ''' <summary>Stores the signature record (the image file is saved apart); returns its ID.</summary>
        <OperationContract()>
        Function SaveSignature(Signature As Signature) As Integer

        ''' <summary>Asks the external adjunct program whether the individual of the criteria is enrolled.</summary>
        <OperationContract()>
        Function VerifyExternalAdjunctProgramParticipation(Criteria As AdjunctProgramVerificationCriteria) As AdjunctProgramVerificationResponse

        ''' <summary>True when a card of that number and card type association was already issued.</summary>
        <OperationContract()>
        Function IsCardNumberAlreadyUsed(CardNumber As String, CardTypeAssociationID As Integer) As Boolean

        ''' <summary>Stores a woman's height and weight contact; returns its ID.</summary>
        <OperationContract()>
        Function SaveWomanAnthropometricContact(Contact As WomanAnthropometricContact) As Integer

        ''' <summary>The stored height and weight contacts of that woman.</summary>
        <OperationContract()>
        Function GetWomanAnthropometricContacts(IndividualID As Integer) As List(Of WomanAnthropometricContact)

        ''' <summary>Deletes the woman's height and weight contact of that ID.</summary>
        <OperationContract()>
        Sub DeleteWomanAnthropometricContact(ID As Integer)

        ''' <summary>Sets the weight at delivery (grams) of the stored pregnancy; False when there is none.</summary>
        <OperationContract()>
        Function UpdatePregnancyWeightAtDelivery(PregnancyID As Integer, WeightInGrams As Decimal) As Boolean

        ''' <summary>The stored height and weight contacts of that child (saved with the applications).</summary>
        <OperationContract()>
        Function GetChildAnthropometricContacts(ChildID As Integer) As List(Of ChildAnthropometricContact)

        ''' <summary>Every stored adjunct program.</summary>
        <OperationContract()>
        Function GetAdjunctPrograms() As List(Of AdjunctProgram)

        ''' <summary>The expected dates of delivery recorded for that pregnancy.</summary>
        <OperationContract()>
        Function GetEDDHistory(PregnancyID As Integer) As List(Of EDDHistory)

        ''' <summary>The certification signature of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetCertificationSignatureByID(ID As Integer) As CertificationSignature

        ''' <summary>The Update Data Item change of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetUpdateDataItemAuditByID(ID As Integer) As UpdateDataItemAudit

        ''' <summary>The immunization registry's answer whether the individual is up to date ("Y"/"N"), or Nothing and the message.</summary>
        <OperationContract()>
        Function CheckImmunizationStatus(IndividualID As Integer, UserName As String, ClinicID As Integer) As Tuple(Of String, String)

        ''' <summary>The immunization registry's records of the individual, newest first.</summary>
        <OperationContract()>
        Function GetImmunizationHistory(IndividualID As Integer, UserName As String, ClinicID As Integer) As List(Of ImmunizationHistoryItem)

        ''' <summary>Records an immunization in the immunization registry.</summary>
        <OperationContract()>
        Sub AddImmunizationHistoryItem(Item As ImmunizationHistoryItem)

    End Interface

End Namespace
