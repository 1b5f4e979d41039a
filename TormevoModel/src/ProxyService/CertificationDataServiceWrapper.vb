Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the certification data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CertificationDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICertificationDataService)
        Implements Model.ICertificationDataService

        ''' <summary>
        ''' Hands the fixed name "CertificationService" to the base constructor. Each member below
        ''' forwards its arguments unchanged to the inherited Service and returns its result as is.
        ''' There is no argument checking, retry or exception handling in this class, so the
        ''' service's rules for empty, zero or missing input are the only ones applied.
        ''' </summary>
        Public Sub New()
            MyBase.New("CertificationService")
        End Sub

        ''' <summary>
        ''' Takes no arguments and returns only the service's Boolean, so the caller learns success
        ''' or failure but no detail about what was processed.
        ''' </summary>
        Public Function ProcessParticipantAndProgramCharacteristicsStudyFile() As Boolean Implements Model.ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFile
            Return Service.ProcessParticipantAndProgramCharacteristicsStudyFile()
        End Function

        ''' <summary>
        ''' Mirrors the file-based call above with the same parameterless, Boolean-only shape.
        ''' </summary>
        Public Function ProcessParticipantAndProgramCharacteristicsStudyFTP() As Boolean Implements Model.ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFTP
            Return Service.ProcessParticipantAndProgramCharacteristicsStudyFTP()
        End Function

        Public Function GetRiskCodes() As List(Of Model.RiskCode) Implements Model.ICertificationDataService.GetRiskCodes
            Return Service.GetRiskCodes()
        End Function

        Public Function GetRiskFactors() As List(Of Model.RiskFactor) Implements Model.ICertificationDataService.GetRiskFactors
            Return Service.GetRiskFactors()
        End Function

        Public Function GetSignaturebyId(ID As Integer) As Model.Signature Implements Model.ICertificationDataService.GetSignaturebyId
            Return Service.GetSignaturebyId(ID)
        End Function

        ''' <summary>
        ''' BloodworkDueDetails is a second output next to the returned list. It is declared ByRef
        ''' and handed straight to the service call. When that member also takes it by reference,
        ''' whatever it assigns there lands in the caller's variable, and a list the caller passed
        ''' in may be replaced rather than filled.
        ''' </summary>
        Public Function GetTemporaryCertificationsByClinicID(ClinicID As Integer, ByRef BloodworkDueDetails As List(Of Model.BloodworkDueDetail)) As List(Of Model.Certification) Implements Model.ICertificationDataService.GetTemporaryCertificationsByClinicID
            Return Service.GetTemporaryCertificationsByClinicID(ClinicID, BloodworkDueDetails)
        End Function

        ''' <summary>
        ''' Request and response are single objects, so adding a field to the request type needs no
        ''' change to this signature.
        ''' </summary>
        Public Function UpdateDataItem(Request As Model.UpdateDataItemRequest) As Model.UpdateDataItemResponse Implements Model.ICertificationDataService.UpdateDataItem
            Return Service.UpdateDataItem(Request)
        End Function

        ' Certifications and their terminations
        Public Function GetCertification(ID As Integer) As Model.Certification Implements Model.ICertificationDataService.GetCertification
            ' An unknown ID is not checked here; the caller receives whatever the service yields
            ' for it.
            Return Service.GetCertification(ID)
        End Function

        Public Function GetCertificationsByIndividualID(IndividualID As Integer) As List(Of Model.Certification) Implements Model.ICertificationDataService.GetCertificationsByIndividualID
            Return Service.GetCertificationsByIndividualID(IndividualID)
        End Function

        Public Function SaveCertification(Certification As Model.Certification) As Integer Implements Model.ICertificationDataService.SaveCertification
            ' The service's Integer is returned without interpretation, and the Certification
            ' argument is not updated by this method.
            Return Service.SaveCertification(Certification)
        End Function

        ''' <summary>
        ''' The lookup key is the certification's ID rather than a termination ID, so the service
        ''' decides which termination matches.
        ''' </summary>
        Public Function GetCertificationTermination(CertificationID As Integer) As Model.CertificationTermination Implements Model.ICertificationDataService.GetCertificationTermination
            Return Service.GetCertificationTermination(CertificationID)
        End Function

        Public Function SaveCertificationTermination(Termination As Model.CertificationTermination) As Integer Implements Model.ICertificationDataService.SaveCertificationTermination
            Return Service.SaveCertificationTermination(Termination)
        End Function

        ' ID card issuances
        Public Function GetCardIssuances(FamilyID As Integer?, FosterIndividualID As Integer?) As List(Of Model.CardIssuance) Implements Model.ICertificationDataService.GetCardIssuances
            ' Either key may be Nothing and is forwarded as such. GetCardDeactivations below takes
            ' the same pair, so both lookups can be driven by one set of keys.
            Return Service.GetCardIssuances(FamilyID, FosterIndividualID)
        End Function

        Public Function SaveCardIssuance(CardIssuance As Model.CardIssuance) As Integer Implements Model.ICertificationDataService.SaveCardIssuance
            Return Service.SaveCardIssuance(CardIssuance)
        End Function

        Public Function GetCardDeactivations(FamilyID As Integer?, FosterIndividualID As Integer?) As List(Of Model.CardDeactivation) Implements Model.ICertificationDataService.GetCardDeactivations
            Return Service.GetCardDeactivations(FamilyID, FosterIndividualID)
        End Function

        Public Function SaveCardDeactivation(CardDeactivation As Model.CardDeactivation) As Integer Implements Model.ICertificationDataService.SaveCardDeactivation
            Return Service.SaveCardDeactivation(CardDeactivation)
        End Function

        ' Food-benefit and M-O operations
        Public Function GetMedicalDocumentation(ActivityId As Integer) As Model.MedicalDocumentation Implements Model.ICertificationDataService.GetMedicalDocumentation
            Return Service.GetMedicalDocumentation(ActivityId)
        End Function

        ' Appointments, clinic hours and calendar operations
        Public Function SaveRiskContact(Contact As Model.RiskContact) As Integer Implements Model.ICertificationDataService.SaveRiskContact
            Return Service.SaveRiskContact(Contact)
        End Function

        ''' <summary>
        ''' Each result entry is a four-item Tuple passed back exactly as the service built it.
        ''' Item1 is the RiskContact, Item2 and Item3 are Dates, and Item4 is an Integer. Nothing
        ''' here names or reorders those items.
        ''' </summary>
        Public Function GetRiskContactHistory(IndividualID As Integer) As List(Of Tuple(Of Model.RiskContact, Date, Date, Integer)) Implements Model.ICertificationDataService.GetRiskContactHistory
            Return Service.GetRiskContactHistory(IndividualID)
        End Function

        Public Function GetBreastPumpIssuanceContacts(IndividualID As Integer) As List(Of Model.BreastPumpIssuanceContact) Implements Model.ICertificationDataService.GetBreastPumpIssuanceContacts
            Return Service.GetBreastPumpIssuanceContacts(IndividualID)
        End Function

        Public Function SaveBreastPumpIssuanceContact(Contact As Model.BreastPumpIssuanceContact) As Integer Implements Model.ICertificationDataService.SaveBreastPumpIssuanceContact
            Return Service.SaveBreastPumpIssuanceContact(Contact)
        End Function

        Public Function GetBreastPumpIssuanceQuestions() As List(Of Model.BreastPumpIssuanceQuestion) Implements Model.ICertificationDataService.GetBreastPumpIssuanceQuestions
            Return Service.GetBreastPumpIssuanceQuestions()
        End Function

        Public Function GetActiveCertificationDetails(IndividualID As Integer) As Model.CertificationDetail Implements Model.ICertificationDataService.GetActiveCertificationDetails
            Return Service.GetActiveCertificationDetails(IndividualID)
        End Function

        ''' <summary>
        ''' Unlike the other Save methods, this one returns a Model.Application instead of an
        ''' Integer. The caller gets back whatever object the service returns, with no merging into
        ''' the argument done here.
        ''' </summary>
        Public Function SaveApplication(Application As Model.Application) As Model.Application Implements Model.ICertificationDataService.SaveApplication
            Return Service.SaveApplication(Application)
        End Function

        Public Function GetStudyAssessmentAnswers() As List(Of Model.AssessmentAnswer) Implements Model.ICertificationDataService.GetStudyAssessmentAnswers
            Return Service.GetStudyAssessmentAnswers()
        End Function

        Public Function SaveStudyAssessmentAnswers(Answers As List(Of Model.AssessmentAnswer)) As Boolean Implements Model.ICertificationDataService.SaveStudyAssessmentAnswers
            Return Service.SaveStudyAssessmentAnswers(Answers)
        End Function

        Public Function GetBreastFeedingContacts(IndividualID As Integer, IsWoman As Boolean) As List(Of Model.BreastFeedingContact) Implements Model.ICertificationDataService.GetBreastFeedingContacts
            Return Service.GetBreastFeedingContacts(IndividualID, IsWoman)
        End Function

        Public Function GetAdjunctProgram(ID As Integer) As Model.AdjunctProgram Implements Model.ICertificationDataService.GetAdjunctProgram
            Return Service.GetAdjunctProgram(ID)
        End Function

        ''' <summary>
        ''' Questions and DeletedAnswerIDs go over together in one call, so saves and removals reach
        ''' the service as a single request. As a Sub, it returns no result for either list.
        ''' </summary>
        Public Sub SaveBreastPumpIssuanceQuestions(Questions As List(Of Model.BreastPumpIssuanceQuestion), DeletedAnswerIDs As List(Of Integer)) Implements Model.ICertificationDataService.SaveBreastPumpIssuanceQuestions
            Service.SaveBreastPumpIssuanceQuestions(Questions, DeletedAnswerIDs)
        End Sub

        Public Function GetApplicationByIndividualID(IndividualID As Integer) As Model.Application Implements Model.ICertificationDataService.GetApplicationByIndividualID
            Return Service.GetApplicationByIndividualID(IndividualID)
        End Function

        ''' <summary>
        ''' Month and Year are plain Integers passed without a range check. An out-of-range month or
        ''' an empty ClinicIDs list reaches the service as given.
        ''' </summary>
        Public Function GetCertificationReportsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of Model.CertificationReport) Implements Model.ICertificationDataService.GetCertificationReportsByClinicIDList
            Return Service.GetCertificationReportsByClinicIDList(Month, Year, ClinicIDs)
        End Function

        ''' <summary>
        ''' ApplicationID travels as a separate argument next to the contact rather than being read
        ''' from it here.
        ''' </summary>
        Public Function SaveImmunizationContact(Contact As Model.ImmunizationContact, ApplicationID As Integer) As Integer Implements Model.ICertificationDataService.SaveImmunizationContact
            Return Service.SaveImmunizationContact(Contact, ApplicationID)
        End Function

        Public Function SaveSignature(Signature As Model.Signature) As Integer Implements Model.ICertificationDataService.SaveSignature
            Return Service.SaveSignature(Signature)
        End Function

        Public Function VerifyExternalAdjunctProgramParticipation(Criteria As Model.AdjunctProgramVerificationCriteria) As Model.AdjunctProgramVerificationResponse Implements Model.ICertificationDataService.VerifyExternalAdjunctProgramParticipation
            Return Service.VerifyExternalAdjunctProgramParticipation(Criteria)
        End Function

        ''' <summary>
        ''' CardNumber is forwarded exactly as typed: no trimming, case change or Nothing check
        ''' happens before the lookup.
        ''' </summary>
        Public Function IsCardNumberAlreadyUsed(CardNumber As String, CardTypeAssociationID As Integer) As Boolean Implements Model.ICertificationDataService.IsCardNumberAlreadyUsed
            Return Service.IsCardNumberAlreadyUsed(CardNumber, CardTypeAssociationID)
        End Function

        Public Function SaveWomanAnthropometricContact(Contact As Model.WomanAnthropometricContact) As Integer Implements Model.ICertificationDataService.SaveWomanAnthropometricContact
            Return Service.SaveWomanAnthropometricContact(Contact)
        End Function

        Public Function GetWomanAnthropometricContacts(IndividualID As Integer) As List(Of Model.WomanAnthropometricContact) Implements Model.ICertificationDataService.GetWomanAnthropometricContacts
            Return Service.GetWomanAnthropometricContacts(IndividualID)
        End Function

        Public Sub DeleteWomanAnthropometricContact(ID As Integer) Implements Model.ICertificationDataService.DeleteWomanAnthropometricContact
            Service.DeleteWomanAnthropometricContact(ID)
        End Sub

        ''' <summary>
        ''' WeightInGrams is a Decimal sent without unit conversion or rounding, so a caller holding
        ''' another unit must convert first.
        ''' </summary>
        Public Function UpdatePregnancyWeightAtDelivery(PregnancyID As Integer, WeightInGrams As Decimal) As Boolean Implements Model.ICertificationDataService.UpdatePregnancyWeightAtDelivery
            Return Service.UpdatePregnancyWeightAtDelivery(PregnancyID, WeightInGrams)
        End Function

        Public Function GetChildAnthropometricContacts(ChildID As Integer) As List(Of Model.ChildAnthropometricContact) Implements Model.ICertificationDataService.GetChildAnthropometricContacts
            Return Service.GetChildAnthropometricContacts(ChildID)
        End Function

        Public Function GetAdjunctPrograms() As List(Of Model.AdjunctProgram) Implements Model.ICertificationDataService.GetAdjunctPrograms
            Return Service.GetAdjunctPrograms()
        End Function

        Public Function GetEDDHistory(PregnancyID As Integer) As List(Of Model.EDDHistory) Implements Model.ICertificationDataService.GetEDDHistory
            Return Service.GetEDDHistory(PregnancyID)
        End Function

        Public Function GetCertificationSignatureByID(ID As Integer) As Model.CertificationSignature Implements Model.ICertificationDataService.GetCertificationSignatureByID
            Return Service.GetCertificationSignatureByID(ID)
        End Function

        Public Function GetUpdateDataItemAuditByID(ID As Integer) As Model.UpdateDataItemAudit Implements Model.ICertificationDataService.GetUpdateDataItemAuditByID
            Return Service.GetUpdateDataItemAuditByID(ID)
        End Function

        ''' <summary>
        ''' Returns a pair of Strings straight from the service. UserName and ClinicID go along with
        ''' the individual and are not used here.
        ''' </summary>
        Public Function CheckImmunizationStatus(IndividualID As Integer, UserName As String, ClinicID As Integer) As Tuple(Of String, String) Implements Model.ICertificationDataService.CheckImmunizationStatus
            Return Service.CheckImmunizationStatus(IndividualID, UserName, ClinicID)
        End Function

        Public Function GetImmunizationHistory(IndividualID As Integer, UserName As String, ClinicID As Integer) As List(Of Model.ImmunizationHistoryItem) Implements Model.ICertificationDataService.GetImmunizationHistory
            Return Service.GetImmunizationHistory(IndividualID, UserName, ClinicID)
        End Function

        ''' <summary>
        ''' Adds one history item and returns nothing. The caller gets no ID back and must reload
        ''' through GetImmunizationHistory to see the stored state.
        ''' </summary>
        Public Sub AddImmunizationHistoryItem(Item As Model.ImmunizationHistoryItem) Implements Model.ICertificationDataService.AddImmunizationHistoryItem
            Service.AddImmunizationHistoryItem(Item)
        End Sub

    End Class

End Namespace
