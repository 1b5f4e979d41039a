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


        ' Families, individuals and their comments, guardians and proxies.

        <OperationContract()>
        Function GetFamily(FamilyID As Integer) As Family

        ''' <summary>Saves the family (its ID 0 when new); returns its ID.</summary>
        <OperationContract()>
        Function SaveFamily(Family As Family) As Integer

        <OperationContract()>
        Function GetIndividual(IndividualID As Integer) As Individual

        ''' <summary>The individuals of the family, living and deceased.</summary>
        <OperationContract()>
        Function GetIndividuals(FamilyID As Integer) As List(Of Individual)

        ''' <summary>The comment threads of that type on the participant (and its family), keyed by the type.</summary>
        <OperationContract()>
        Function GetParticipantComments(FamilyID As Integer, IndividualID As Integer, IsFosterChild As Boolean, IsChild As Boolean, CommentType As ParticipantCommentType) As Dictionary(Of ParticipantCommentType, List(Of CommentThread))

        <OperationContract()>
        Function GetParentGuardianCareTaker(ParentGuardianCareTakerID As Integer) As ParentGuardianCareTaker

        <OperationContract()>
        Function GetProxy(ProxyID As Integer) As Proxy

        ''' <summary>The family's appointments from today on that are not cancelled.</summary>
        <OperationContract()>
        Function GetScheduledAppointmentsForFamily(FamilyID As Integer) As List(Of Appointment)

        <OperationContract()>
        Function GetApplicationsByIndividualID(IndividualID As Integer) As List(Of Application)

        <OperationContract()>
        Function GetDietaryContactsByIndividualID(IndividualID As Integer) As List(Of DietaryContact)

        ''' <summary>Saves the dietary contact with its answers and practices (ID 0 when new); returns its ID.</summary>
        <OperationContract()>
        Function SaveDietaryContact(Contact As DietaryContact) As Integer

        ''' <summary>The active assessment questions asked of that WIC category and dietary age category.</summary>
        <OperationContract()>
        Function GetAssessmentQuestions(Category As WicCategory, DietaryAgeCategoryID As Integer) As List(Of AssessmentQuestion)

        <OperationContract()>
        Function GetAllActiveAssessmentQuestions() As List(Of AssessmentQuestion)

        <OperationContract()>
        Function GetParticipationsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of Participation)

        <OperationContract()>
        Function GetParticipationCountByStateAgencyAndMonth(StateAgencyID As Integer, Month As Integer, Year As Integer) As Integer

        <OperationContract()>
        Function GetParticipationCountByStateMonthFoodClassifications(StateAgencyID As Integer, ParticipationMonthID As Integer, FoodClassificationIDs As List(Of Integer)) As Integer

        <OperationContract()>
        Function GetParticipationMonth(ParticipationMonthID As Integer) As ParticipationMonth

        <OperationContract()>
        Function GetZipCodesByStateIDs(StateIDs As List(Of Integer)) As List(Of ZipCode)

        <OperationContract()>
        Function GetZipCodesByCodes(Codes As List(Of String)) As List(Of ZipCode)

        <OperationContract()>
        Function GetRiskFactorAssignmentTypes() As List(Of Lookup.RiskFactorAssignmentType)

        <OperationContract()>
        Function UpdateRiskCodeAndRiskAssignmentType(RiskCodeID As Integer, IsHighRisk As Boolean, IsActive As Boolean, RiskFactorAssignmentTypeID As Integer) As Boolean

        <OperationContract()>
        Function GetListOfReferredOrganization(Latitude As Decimal?, Longitude As Decimal?, ClinicLatitude As Decimal?, ClinicLongitude As Decimal?, ProgramID As Integer?, Miles As Integer?, SearchType As String, CountyID As Integer?, ZipCode As String) As List(Of Organization)

        <OperationContract()>
        Function GetReferralContactsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of ReferralContact)

        <OperationContract()>
        Function SaveReferralContacts(Contacts As List(Of ReferralContact)) As Boolean

        ''' <summary>Saves the detail (ID 0 when new); returns its ID.</summary>
        <OperationContract()>
        Function SaveReferralContactDetail(Detail As ReferralContactDetail) As Integer

        <OperationContract()>
        Sub DeleteReferralContactDetail(ReferralContactDetailID As Integer)

        <OperationContract()>
        Function SaveTelehealthCommMessage(Message As TelehealthCommMessage) As Integer

        <OperationContract()>
        Function GetTelehealthCommMessages(FamilyID As Integer) As List(Of TelehealthCommMessage)

        <OperationContract()>
        Function SaveTelehealthCommDocument(Document As TelehealthCommDocument) As Integer

        <OperationContract()>
        Function GetTelehealthCommDocuments(FamilyID As Integer) As List(Of TelehealthCommDocument)

        <OperationContract()>
        Function SaveTelehealthDocumentContent(Content As TelehealthDocumentContent) As Integer

        <OperationContract()>
        Function GetTelehealthDocumentContent(ID As Integer) As TelehealthDocumentContent

        <OperationContract()>
        Function SaveTelehealthMeetingLink(Link As TelehealthMeetingLink) As Integer

        ''' <summary>The appointment's video meeting links, oldest first.</summary>
        <OperationContract()>
        Function GetTelehealthMeetingLinks(AppointmentID As Integer) As List(Of TelehealthMeetingLink)

        ''' <summary>The portal data of that kind sent for the family (FamilyID > 0) or the member, oldest first.</summary>
        <OperationContract()>
        Function GetTelehealthPortalData(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthPortalData)

        ''' <summary>The portal documents of that kind sent for the family (FamilyID > 0) or the member.</summary>
        <OperationContract()>
        Function GetTelehealthDocumentResults(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthDocumentResult)

        <OperationContract()>
        Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte()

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

        ''' <summary>The detail rows of the food prescription.</summary>
        <OperationContract()>
        Function GetFoodPrescriptionDetails(FoodPrescriptionID As Integer) As List(Of FoodPrescriptionDetail)

        <OperationContract()>
        Function GetCarePlanGoalAssigned(ID As Integer) As CarePlanGoalAssigned

        <OperationContract()>
        Function GetCardIssuance(ID As Integer) As CardIssuance

        <OperationContract()>
        Function GetBreastPumpIssuanceContact(ID As Integer) As BreastPumpIssuanceContact

        <OperationContract()>
        Function GetNutritionEducationContactDetail(ID As Integer) As NutritionEducationContactDetail

        <OperationContract()>
        Function GetReferralContactDetail(ID As Integer) As ReferralContactDetail

        <OperationContract()>
        Function GetBreastFeedingPeerCounseling(ID As Integer) As BreastFeedingPeerCounseling

        ''' <summary>The links the individual is in, on either side; with ActiveOnly, unlinked ones are left out.</summary>
        <OperationContract()>
        Function GetDuplicateIndividualLinksByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As List(Of DuplicateIndividualLink)

        ''' <summary>How many of those links join the individual to one whose participant ID is a CNDS ID.</summary>
        <OperationContract()>
        Function GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As Integer

        ''' <summary>Saves a new link and returns its ID.</summary>
        <OperationContract()>
        Function AddDuplicateIndividualLink(Link As DuplicateIndividualLink) As Integer

        ''' <summary>Marks the link unlinked.</summary>
        <OperationContract()>
        Sub UnlinkDuplicateIndividualLink(ID As Integer)


        ''' <summary>The clinic's call list entries (waiting or removed, by Status), filtered by the start of the names, with the individual's name filled in.</summary>
        <OperationContract()>
        Function GetCallListsWithExtendedProperties(ClinicID As Integer, FirstName As String, LastName As String, Status As CallList.CallListStatus) As List(Of CallList)

        ''' <summary>Queues an appointment notification for the call list entry.</summary>
        <OperationContract()>
        Sub NotifyCallListForAppointment(CallListID As Integer)

        ''' <summary>Takes the entry off the call list: removal date today, the reason and the user.</summary>
        <OperationContract()>
        Sub RemoveFromCallList(CallListID As Integer, AppUserID As Integer, WaitListRemovalReasonID As Integer)
        ''' <summary>Stores the Medicaid verification; returns its ID.</summary>
        <OperationContract()>
        Function SaveMedicaidVerification(Record As MedicaidVerification) As Integer

        ''' <summary>The latest Medicaid verification of the individual whose eligibility covers the day; Nothing when none does.</summary>
        <OperationContract()>
        Function GetMedicaidVerificationForDate(IndividualID As Integer, Day As Date) As MedicaidVerification

        <OperationContract()>
        Function GetWaitListCriteriaSetting(ID As Integer) As WaitListCriteriaSetting

        ''' <summary>The latest wait list criteria setting; Nothing when none is stored.</summary>
        <OperationContract()>
        Function GetCurrentWaitListCriteriaSetting() As WaitListCriteriaSetting

        <OperationContract()>
        Function GetWaitListCriteria(ID As Integer) As WaitListCriteria

        ''' <summary>The wait list criteria; the inactive ones only with IncludeInactive.</summary>
        <OperationContract()>
        Function GetWaitListCriterias(IncludeInactive As Boolean) As List(Of WaitListCriteria)

        ''' <summary>Stores the criteria (new when its ID is 0) and returns its ID.</summary>
        <OperationContract()>
        Function SaveWaitListCriteria(Criteria As WaitListCriteria) As Integer

        ''' <summary>Marks the criteria inactive; False when there is none of that ID.</summary>
        <OperationContract()>
        Function DeleteWaitListCriteria(ID As Integer) As Boolean

        ''' <summary>Inserts or updates the family proxy activation; its ID.</summary>
        <OperationContract()>
        Function SaveFamilyProxyActivation(Activation As FamilyProxyActivation) As Integer

        ''' <summary>Sets the inactive date of the stored activation; whether it was there.</summary>
        <OperationContract()>
        Function UpdateFamilyProxyActivationInactiveDate(ID As Integer, InactiveDate As Date?) As Boolean

        ''' <summary>The individuals of families in those clinics whose certification runs into that month.</summary>
        <OperationContract()>
        Function GetParticipantsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of Individual)

        ''' <summary>The food instruments with a formula item whose first use date falls in the month, issued at the clinics.</summary>
        <OperationContract()>
        Function GetFormulaIssuancesByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of FoodInstrument)

        ''' <summary>Sets the individual's WIC status (not certified unless Certified, Participating or Active).</summary>
        <OperationContract()>
        Sub UpdateIndividualWicStatus(IndividualID As Integer, Status As WicStatus)

        ''' <summary>Registers the person in the CNDS registry, giving it a new CNDS ID.</summary>
        <OperationContract()>
        Function CreatePersonInCnds(Person As CndsPerson) As CreateCndsPersonResponse

        ''' <summary>The registry persons with the person's first and last name and date of birth.</summary>
        <OperationContract()>
        Function SearchPersonInCnds(Person As CndsPerson) As SearchCndsPersonResponse

        ''' <summary>The registry person of that CNDS ID.</summary>
        <OperationContract()>
        Function LookupPersonByCndsId(CndsID As String) As CreateCndsPersonResponse

        ''' <summary>Merges the registry person of FromParticipantID into the one of ToParticipantID.</summary>
        <OperationContract()>
        Function MergePersonInCnds(FromParticipantID As String, ToParticipantID As String, IndividualID As Integer) As MergeCndsPersonResponse

        ''' <summary>The health information system's data of the individual.</summary>
        <OperationContract()>
        Function GetHisData(IndividualID As Integer) As His.HisDataResponse

        ''' <summary>Moves the individual into the other family; False when the individual or the family is not kept.</summary>
        <OperationContract()>
        Function TransferIndividualToFamily(IndividualID As Integer, ToFamilyID As Integer) As Boolean

        ''' <summary>Moves the individual into a new family at its family's clinic; returns the new family's ID, 0 when the individual is not kept.</summary>
        <OperationContract()>
        Function TransferIndividualToNewFamily(IndividualID As Integer) As Integer

        ''' <summary>The nutrition education classes from today on attended by members of the family.</summary>
        <OperationContract()>
        Function GetScheduledNutritionEducationClassesForFamily(FamilyID As Integer) As List(Of NutritionEducationClass)

        ''' <summary>The next possible appointment of each member of the family: (individual ID, first date, last date, appointment type ID).</summary>
        <OperationContract()>
        Function GetNextPossibleAppointmentsForFamily(FamilyID As Integer, FromDate As Date) As List(Of Tuple(Of Integer, Date, Date, Integer))

        ''' <summary>
        ''' The number of applicants on the call list of the criteria's location, then of those also
        ''' meeting each named criterion in turn (WICCategory, PriorityLevel, HighRisk, RiskScore,
        ''' Age): one count more than names.
        ''' </summary>
        <OperationContract()>
        Function GetWaitListParticipationCounts(Criteria As WaitOrCallListCriteria, CriterionNames As List(Of String)) As List(Of Integer)

        ''' <summary>The stored income contact of that ID, with its income and adjunct details; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetIncomeContact(IncomeContactID As Integer) As IncomeContact

        ''' <summary>Stores a family assessment contact; returns its ID.</summary>
        <OperationContract()>
        Function SaveFamilyAssessmentContact(Contact As FamilyAssessmentContact) As Integer

        ''' <summary>The stored assessment contacts of that family.</summary>
        <OperationContract()>
        Function GetFamilyAssessmentContacts(FamilyID As Integer) As List(Of FamilyAssessmentContact)

        ''' <summary>Stores an individual (woman or child) of a family; returns its ID.</summary>
        <OperationContract()>
        Function SaveIndividual(Individual As Individual) As Integer

        ''' <summary>The stored women with a pregnancy delivered on that date that has an outcome without a child.</summary>
        <OperationContract()>
        Function GetWomenWithUnlinkedPregnancyOutcomes(DeliveryDate As Date) As List(Of Woman)

        ''' <summary>The stored participants (and parents/guardians) matching every criterion given; names match from their start unless exact, a date of birth within 30 days unless exact.</summary>
        <OperationContract()>
        Function SearchFamilies(IsParentOrGuardian As Boolean, IsParticipant As Boolean, IsCaretaker As Boolean, IsProxy As Boolean, FirstName As String, IsFirstNameExact As Boolean, LastName As String, IsLastNameExact As Boolean, MiddleName As String, DateOfBirth As Date?, IsDateOfBirthExact As Boolean, ParticipantID As String, WicCategory As String, TelephoneNumber As String, AliasName As String, FamilyWicID As String, SSN As String, MedicaidNumber As String, LocationID As Short, LocationEntityID As Integer, IsOnlineApplicantSearch As Boolean, EBTCardNumber As String, ShowActive As Boolean) As List(Of FamilySearch_Result)

        ''' <summary>Stores a decision that two participants are not the same person; returns its ID.</summary>
        <OperationContract()>
        Function SaveDisassociateParticipant(Disassociation As DisassociateParticipant) As Integer

        ''' <summary>Moves the family to the receiving clinic; False when the family is not at FromClinicID.</summary>
        <OperationContract()>
        Function TransferFamilyClinic(FamilyID As Integer, FromClinicID As Integer, ToClinicID As Integer, CommentThreadID As Integer?) As Boolean

        ''' <summary>Updates the registry person of the person's CNDS ID with its values; the answer holds the person kept.</summary>
        <OperationContract()>
        Function UpdatePersonInCnds(Person As CndsPerson) As CreateCndsPersonResponse

        ''' <summary>The possible dual participations (pairs of alike participant records) of the local agency (0: all).</summary>
        <OperationContract()>
        Function SearchDualParticipations(LocalAgencyID As Integer) As List(Of DualParticipationMatch)

        ''' <summary>What the family's redeemed (paid) food instruments cost.</summary>
        <OperationContract()>
        Function GetRedeemedFoodCostsByFamily(FamilyID As Integer, IndividualIDs As List(Of Integer)) As Decimal

    End Interface

End Namespace
