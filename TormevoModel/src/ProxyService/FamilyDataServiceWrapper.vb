Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the family data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FamilyDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFamilyDataService)
        Implements Model.IFamilyDataService

        ''' <summary>
        ''' "FamilyService" is handed to the base constructor, which creates m_Svc straight away
        ''' through ProxyServicesManager.CreateClient; every method below then reaches the service
        ''' only through the base Service property.
        ''' </summary>
        Public Sub New()
            ' Dispose in the base aborts m_Svc, which leaves it Closed rather than Faulted;
            ' Service only rebuilds a Faulted client, so this instance should not be used again
            ' after Dispose.
            MyBase.New("FamilyService")
        End Sub

        ''' <summary>
        ''' The Implements clause here names Model.IFamilyDataSvc. The encoding itself is done by
        ''' the service, so even this small string operation costs a round trip.
        ''' </summary>
        Public Function DataEncode(Value As String) As String Implements Model.IFamilyDataSvc.DataEncode
            Return Service.DataEncode(Value)
        End Function

        Public Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer? Implements Model.IFamilyDataService.GetIndividualIDByParticipantID
            ' The nullable result is passed back exactly as the service returns it, so a Nothing
            ' from the service reaches the caller as Nothing and must be checked.
            Return Service.GetIndividualIDByParticipantID(ParticipantID)
        End Function

        Public Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Model.Family) Implements Model.IFamilyDataService.GetMultipleFamilies
            ' All the IDs travel in one request; an empty list or Nothing is forwarded without any
            ' check in this wrapper.
            Return Service.GetMultipleFamilies(FamilyIDs)
        End Function

        Public Sub SaveCndsTxHistory(Record As Model.CndsTransactionHistory) Implements Model.IFamilyDataService.SaveCndsTxHistory
            ' No value comes back; the only sign of failure the caller gets is an exception thrown
            ' by the channel call.
            Service.SaveCndsTxHistory(Record)
        End Sub


        Public Function GetFamily(FamilyID As Integer) As Model.Family Implements Model.IFamilyDataService.GetFamily
            ' If an earlier call left the channel Faulted, reading Service first replaces m_Svc
            ' with a new client. A failure during this call is not retried here; it propagates,
            ' and if it faults the channel, only the next call gets a fresh client.
            Return Service.GetFamily(FamilyID)
        End Function

        Public Function SaveFamily(Family As Model.Family) As Integer Implements Model.IFamilyDataService.SaveFamily
            ' The Integer is returned just as the service sends it; this method does not write it
            ' back into the Family argument.
            Return Service.SaveFamily(Family)
        End Function

        Public Function GetIndividual(IndividualID As Integer) As Model.Individual Implements Model.IFamilyDataService.GetIndividual
            ' A single Individual comes back; GetIndividuals below returns a list keyed by
            ' FamilyID instead.
            Return Service.GetIndividual(IndividualID)
        End Function

        Public Function GetIndividuals(FamilyID As Integer) As List(Of Model.Individual) Implements Model.IFamilyDataService.GetIndividuals
            ' The list is the service's answer for that FamilyID, returned without any filtering
            ' or sorting here.
            Return Service.GetIndividuals(FamilyID)
        End Function

        Public Function GetParticipantComments(FamilyID As Integer, IndividualID As Integer, IsFosterChild As Boolean, IsChild As Boolean, CommentType As Model.ParticipantCommentType) As Dictionary(Of Model.ParticipantCommentType, List(Of Model.CommentThread)) Implements Model.IFamilyDataService.GetParticipantComments
            ' The five arguments go out by position. IsFosterChild and IsChild are neighbouring
            ' Booleans, so swapping them would still compile but send different flags. The
            ' dictionary is keyed by ParticipantCommentType as the service builds it.
            Return Service.GetParticipantComments(FamilyID, IndividualID, IsFosterChild, IsChild, CommentType)
        End Function

        Public Function GetParentGuardianCareTaker(ParentGuardianCareTakerID As Integer) As Model.ParentGuardianCareTaker Implements Model.IFamilyDataService.GetParentGuardianCareTaker
            ' Fetches by the ParentGuardianCareTaker's own ID, not by family.
            Return Service.GetParentGuardianCareTaker(ParentGuardianCareTakerID)
        End Function

        Public Function GetProxy(ProxyID As Integer) As Model.Proxy Implements Model.IFamilyDataService.GetProxy
            Return Service.GetProxy(ProxyID)
        End Function

        Public Function GetScheduledAppointmentsForFamily(FamilyID As Integer) As List(Of Model.Appointment) Implements Model.IFamilyDataService.GetScheduledAppointmentsForFamily
            ' The returned list passes through unchanged; this wrapper applies no selection of its
            ' own.
            Return Service.GetScheduledAppointmentsForFamily(FamilyID)
        End Function

        Public Function GetApplicationsByIndividualID(IndividualID As Integer) As List(Of Model.Application) Implements Model.IFamilyDataService.GetApplicationsByIndividualID
            ' The applications are the service's reply for that IndividualID, passed through
            ' without sorting.
            Return Service.GetApplicationsByIndividualID(IndividualID)
        End Function

        Public Function GetDietaryContactsByIndividualID(IndividualID As Integer) As List(Of Model.DietaryContact) Implements Model.IFamilyDataService.GetDietaryContactsByIndividualID
            Return Service.GetDietaryContactsByIndividualID(IndividualID)
        End Function

        Public Function SaveDietaryContact(Contact As Model.DietaryContact) As Integer Implements Model.IFamilyDataService.SaveDietaryContact
            ' The save result goes back untouched; the Contact object passed in is not updated by
            ' this method.
            Return Service.SaveDietaryContact(Contact)
        End Function

        Public Function GetAssessmentQuestions(Category As Model.WicCategory, DietaryAgeCategoryID As Integer) As List(Of Model.AssessmentQuestion) Implements Model.IFamilyDataService.GetAssessmentQuestions
            ' Category is a Model.WicCategory value and DietaryAgeCategoryID is an Integer; both
            ' are sent as given, with no range check.
            Return Service.GetAssessmentQuestions(Category, DietaryAgeCategoryID)
        End Function

        Public Function GetAllActiveAssessmentQuestions() As List(Of Model.AssessmentQuestion) Implements Model.IFamilyDataService.GetAllActiveAssessmentQuestions
            ' Takes no arguments, so each call fetches the whole active set again; nothing is
            ' cached in the wrapper.
            Return Service.GetAllActiveAssessmentQuestions()
        End Function

        Public Function GetParticipationsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of Model.Participation) Implements Model.IFamilyDataService.GetParticipationsByFoodInstrumentID
            ' The key here is a FoodInstrumentID, and the list is returned as the service sends
            ' it.
            Return Service.GetParticipationsByFoodInstrumentID(FoodInstrumentID)
        End Function

        Public Function GetParticipationCountByStateAgencyAndMonth(StateAgencyID As Integer, Month As Integer, Year As Integer) As Integer Implements Model.IFamilyDataService.GetParticipationCountByStateAgencyAndMonth
            ' Month and Year are both Integer and are sent by position, so their order must match
            ' the contract; nothing here checks that Month lies between 1 and 12.
            Return Service.GetParticipationCountByStateAgencyAndMonth(StateAgencyID, Month, Year)
        End Function

        Public Function GetParticipationCountByStateMonthFoodClassifications(StateAgencyID As Integer, ParticipationMonthID As Integer, FoodClassificationIDs As List(Of Integer)) As Integer Implements Model.IFamilyDataService.GetParticipationCountByStateMonthFoodClassifications
            ' Unlike GetParticipationCountByStateAgencyAndMonth, this method names the month by a
            ' ParticipationMonthID; the FoodClassificationIDs list is forwarded as is, empty or
            ' not.
            Return Service.GetParticipationCountByStateMonthFoodClassifications(StateAgencyID, ParticipationMonthID, FoodClassificationIDs)
        End Function

        Public Function GetParticipationMonth(ParticipationMonthID As Integer) As Model.ParticipationMonth Implements Model.IFamilyDataService.GetParticipationMonth
            Return Service.GetParticipationMonth(ParticipationMonthID)
        End Function

        Public Function GetZipCodesByStateIDs(StateIDs As List(Of Integer)) As List(Of Model.ZipCode) Implements Model.IFamilyDataService.GetZipCodesByStateIDs
            Return Service.GetZipCodesByStateIDs(StateIDs)
        End Function

        Public Function GetZipCodesByCodes(Codes As List(Of String)) As List(Of Model.ZipCode) Implements Model.IFamilyDataService.GetZipCodesByCodes
            ' Codes are strings sent unchanged, so any trimming or padding of zip codes must
            ' happen before this call or in the service.
            Return Service.GetZipCodesByCodes(Codes)
        End Function

        Public Function GetRiskFactorAssignmentTypes() As List(Of Model.Lookup.RiskFactorAssignmentType) Implements Model.IFamilyDataService.GetRiskFactorAssignmentTypes
            ' Takes no arguments, and the lookup list is fetched again on every call because the
            ' wrapper keeps no copy.
            Return Service.GetRiskFactorAssignmentTypes()
        End Function

        Public Function UpdateRiskCodeAndRiskAssignmentType(RiskCodeID As Integer, IsHighRisk As Boolean, IsActive As Boolean, RiskFactorAssignmentTypeID As Integer) As Boolean Implements Model.IFamilyDataService.UpdateRiskCodeAndRiskAssignmentType
            ' IsHighRisk and IsActive are adjacent Booleans forwarded by position, so swapping
            ' them compiles without warning. The Boolean result comes from the service, while a
            ' transport failure throws instead of returning False.
            Return Service.UpdateRiskCodeAndRiskAssignmentType(RiskCodeID, IsHighRisk, IsActive, RiskFactorAssignmentTypeID)
        End Function

        Public Function GetListOfReferredOrganization(Latitude As Decimal?, Longitude As Decimal?, ClinicLatitude As Decimal?, ClinicLongitude As Decimal?, ProgramID As Integer?, Miles As Integer?, SearchType As String, CountyID As Integer?, ZipCode As String) As List(Of Model.Organization) Implements Model.IFamilyDataService.GetListOfReferredOrganization
            ' Nine arguments, most of them nullable, go out in declaration order. The four
            ' Decimal? coordinates sit side by side, so the participant pair and the clinic pair
            ' must not be swapped. Nothing values are sent as Nothing.
            Return Service.GetListOfReferredOrganization(Latitude, Longitude, ClinicLatitude, ClinicLongitude, ProgramID, Miles, SearchType, CountyID, ZipCode)
        End Function

        Public Function GetReferralContactsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of Model.ReferralContact) Implements Model.IFamilyDataService.GetReferralContactsByIndividualIDs
            ' All the IDs go in one request; the wrapper does not split a long list.
            Return Service.GetReferralContactsByIndividualIDs(IndividualIDs)
        End Function

        Public Function SaveReferralContacts(Contacts As List(Of Model.ReferralContact)) As Boolean Implements Model.IFamilyDataService.SaveReferralContacts
            ' The whole list goes in one call. False is whatever the service reports, whereas a
            ' channel failure surfaces as an exception.
            Return Service.SaveReferralContacts(Contacts)
        End Function

        Public Function SaveReferralContactDetail(Detail As Model.ReferralContactDetail) As Integer Implements Model.IFamilyDataService.SaveReferralContactDetail
            Return Service.SaveReferralContactDetail(Detail)
        End Function

        Public Sub DeleteReferralContactDetail(ReferralContactDetailID As Integer) Implements Model.IFamilyDataService.DeleteReferralContactDetail
            ' This is a Sub that takes only an ID, so any outcome short of an exception is
            ' invisible to the caller.
            Service.DeleteReferralContactDetail(ReferralContactDetailID)
        End Sub

        Public Function SaveTelehealthCommMessage(Message As Model.TelehealthCommMessage) As Integer Implements Model.IFamilyDataService.SaveTelehealthCommMessage
            ' Like the other Save methods here, it returns the service's Integer without copying
            ' it into the Message argument.
            Return Service.SaveTelehealthCommMessage(Message)
        End Function

        Public Function GetTelehealthCommMessages(FamilyID As Integer) As List(Of Model.TelehealthCommMessage) Implements Model.IFamilyDataService.GetTelehealthCommMessages
            ' Keyed by FamilyID; the messages come back in whatever order the service returns
            ' them.
            Return Service.GetTelehealthCommMessages(FamilyID)
        End Function

        Public Function SaveTelehealthCommDocument(Document As Model.TelehealthCommDocument) As Integer Implements Model.IFamilyDataService.SaveTelehealthCommDocument
            Return Service.SaveTelehealthCommDocument(Document)
        End Function

        Public Function GetTelehealthCommDocuments(FamilyID As Integer) As List(Of Model.TelehealthCommDocument) Implements Model.IFamilyDataService.GetTelehealthCommDocuments
            Return Service.GetTelehealthCommDocuments(FamilyID)
        End Function

        Public Function SaveTelehealthDocumentContent(Content As Model.TelehealthDocumentContent) As Integer Implements Model.IFamilyDataService.SaveTelehealthDocumentContent
            ' The document content is sent inside the TelehealthDocumentContent object in a single
            ' request.
            Return Service.SaveTelehealthDocumentContent(Content)
        End Function

        Public Function GetTelehealthDocumentContent(ID As Integer) As Model.TelehealthDocumentContent Implements Model.IFamilyDataService.GetTelehealthDocumentContent
            Return Service.GetTelehealthDocumentContent(ID)
        End Function

        Public Function SaveTelehealthMeetingLink(Link As Model.TelehealthMeetingLink) As Integer Implements Model.IFamilyDataService.SaveTelehealthMeetingLink
            Return Service.SaveTelehealthMeetingLink(Link)
        End Function

        Public Function GetTelehealthMeetingLinks(AppointmentID As Integer) As List(Of Model.TelehealthMeetingLink) Implements Model.IFamilyDataService.GetTelehealthMeetingLinks
            ' Keyed by AppointmentID, not by FamilyID.
            Return Service.GetTelehealthMeetingLinks(AppointmentID)
        End Function

        Public Function GetTelehealthPortalData(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of Model.TelehealthPortalData) Implements Model.IFamilyDataService.GetTelehealthPortalData
            ' FamilyID, IndividualID and TelehealthDataTypeID are three Integers sent by position,
            ' in the same order GetTelehealthDocumentResults uses below.
            Return Service.GetTelehealthPortalData(FamilyID, IndividualID, TelehealthDataTypeID)
        End Function

        Public Function GetTelehealthDocumentResults(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of Model.TelehealthDocumentResult) Implements Model.IFamilyDataService.GetTelehealthDocumentResults
            Return Service.GetTelehealthDocumentResults(FamilyID, IndividualID, TelehealthDataTypeID)
        End Function

        Public Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte() Implements Model.IFamilyDataService.GetTelehealthPortalDocument
            ' The document comes back as a Byte array; a Nothing from the service is returned as
            ' Nothing.
            Return Service.GetTelehealthPortalDocument(TelehealthDocumentID)
        End Function

        Public Function GetSanctionedIndividuals(CaseSanctionID As Integer) As List(Of Model.SanctionedIndividual) Implements Model.IFamilyDataService.GetSanctionedIndividuals
            ' Reads by CaseSanctionID; SaveSanctionedIndividuals below takes a list of individual
            ' IDs together with a CaseSanctionID.
            Return Service.GetSanctionedIndividuals(CaseSanctionID)
        End Function

        Public Sub SaveSanctionedIndividuals(IndividualIDs As List(Of Integer), CaseSanctionID As Integer) Implements Model.IFamilyDataService.SaveSanctionedIndividuals
            ' Note the order: the ID list comes first and CaseSanctionID last. The call returns
            ' nothing.
            Service.SaveSanctionedIndividuals(IndividualIDs, CaseSanctionID)
        End Sub

        Public Function GetAlertsForFamily(FamilyID As Integer) As List(Of Model.AlertFamily) Implements Model.IFamilyDataService.GetAlertsForFamily
            Return Service.GetAlertsForFamily(FamilyID)
        End Function

        Public Function SaveAlertFamily(Alert As Model.AlertFamily) As Integer Implements Model.IFamilyDataService.SaveAlertFamily
            ' The AlertFamily object is sent whole and the service's Integer comes back.
            Return Service.SaveAlertFamily(Alert)
        End Function

        Public Function GetFoodPrescriptionDetails(FoodPrescriptionID As Integer) As List(Of Model.FoodPrescriptionDetail) Implements Model.IFamilyDataService.GetFoodPrescriptionDetails
            Return Service.GetFoodPrescriptionDetails(FoodPrescriptionID)
        End Function

        Public Function GetCarePlanGoalAssigned(ID As Integer) As Model.CarePlanGoalAssigned Implements Model.IFamilyDataService.GetCarePlanGoalAssigned
            ' Each of the Get…(ID) methods from here on sends one Integer and returns a single
            ' object built by the service, or whatever the service sends for an unknown ID.
            Return Service.GetCarePlanGoalAssigned(ID)
        End Function

        Public Function GetCardIssuance(ID As Integer) As Model.CardIssuance Implements Model.IFamilyDataService.GetCardIssuance
            Return Service.GetCardIssuance(ID)
        End Function

        Public Function GetBreastPumpIssuanceContact(ID As Integer) As Model.BreastPumpIssuanceContact Implements Model.IFamilyDataService.GetBreastPumpIssuanceContact
            Return Service.GetBreastPumpIssuanceContact(ID)
        End Function

        Public Function GetNutritionEducationContactDetail(ID As Integer) As Model.NutritionEducationContactDetail Implements Model.IFamilyDataService.GetNutritionEducationContactDetail
            Return Service.GetNutritionEducationContactDetail(ID)
        End Function

        Public Function GetReferralContactDetail(ID As Integer) As Model.ReferralContactDetail Implements Model.IFamilyDataService.GetReferralContactDetail
            Return Service.GetReferralContactDetail(ID)
        End Function

        Public Function GetBreastFeedingPeerCounseling(ID As Integer) As Model.BreastFeedingPeerCounseling Implements Model.IFamilyDataService.GetBreastFeedingPeerCounseling
            Return Service.GetBreastFeedingPeerCounseling(ID)
        End Function

        Public Function GetDuplicateIndividualLinksByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As List(Of Model.DuplicateIndividualLink) Implements Model.IFamilyDataService.GetDuplicateIndividualLinksByIndividualID
            ' The wrapper itself applies no filter; ActiveOnly is passed on as given.
            Return Service.GetDuplicateIndividualLinksByIndividualID(IndividualID, ActiveOnly)
        End Function

        Public Function GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As Integer Implements Model.IFamilyDataService.GetDuplicateIndividualLinksWithCndsIdCountByIndividualID
            ' Returns a count as an Integer rather than the list of links itself.
            Return Service.GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(IndividualID, ActiveOnly)
        End Function

        Public Function AddDuplicateIndividualLink(Link As Model.DuplicateIndividualLink) As Integer Implements Model.IFamilyDataService.AddDuplicateIndividualLink
            Return Service.AddDuplicateIndividualLink(Link)
        End Function

        Public Sub UnlinkDuplicateIndividualLink(ID As Integer) Implements Model.IFamilyDataService.UnlinkDuplicateIndividualLink
            ' Takes the link's ID rather than the object, and no result comes back.
            Service.UnlinkDuplicateIndividualLink(ID)
        End Sub


        Public Function GetCallListsWithExtendedProperties(ClinicID As Integer, FirstName As String, LastName As String, Status As Model.CallList.CallListStatus) As List(Of Model.CallList) Implements Model.IFamilyDataService.GetCallListsWithExtendedProperties
            ' Status is a Model.CallList.CallListStatus value sent alongside the name filters;
            ' names that are Nothing are forwarded without being replaced by empty strings.
            Return Service.GetCallListsWithExtendedProperties(ClinicID, FirstName, LastName, Status)
        End Function

        Public Sub NotifyCallListForAppointment(CallListID As Integer) Implements Model.IFamilyDataService.NotifyCallListForAppointment
            Service.NotifyCallListForAppointment(CallListID)
        End Sub

        Public Sub RemoveFromCallList(CallListID As Integer, AppUserID As Integer, WaitListRemovalReasonID As Integer) Implements Model.IFamilyDataService.RemoveFromCallList
            ' Three Integer IDs are sent in a fixed order; swapping AppUserID and
            ' WaitListRemovalReasonID would still compile.
            Service.RemoveFromCallList(CallListID, AppUserID, WaitListRemovalReasonID)
        End Sub

        Public Function GetWaitListCriteriaSetting(ID As Integer) As Model.WaitListCriteriaSetting Implements Model.IFamilyDataService.GetWaitListCriteriaSetting
            Return Service.GetWaitListCriteriaSetting(ID)
        End Function

        Public Function GetCurrentWaitListCriteriaSetting() As Model.WaitListCriteriaSetting Implements Model.IFamilyDataService.GetCurrentWaitListCriteriaSetting
            ' No arguments are sent, so the wrapper supplies no criterion for which setting counts
            ' as current.
            Return Service.GetCurrentWaitListCriteriaSetting()
        End Function

        Public Function GetWaitListCriteria(ID As Integer) As Model.WaitListCriteria Implements Model.IFamilyDataService.GetWaitListCriteria
            ' Reads one criterion by ID, while GetWaitListCriterias below returns a list.
            Return Service.GetWaitListCriteria(ID)
        End Function

        Public Function GetWaitListCriterias(IncludeInactive As Boolean) As List(Of Model.WaitListCriteria) Implements Model.IFamilyDataService.GetWaitListCriterias
            Return Service.GetWaitListCriterias(IncludeInactive)
        End Function

        Public Function SaveWaitListCriteria(Criteria As Model.WaitListCriteria) As Integer Implements Model.IFamilyDataService.SaveWaitListCriteria
            Return Service.SaveWaitListCriteria(Criteria)
        End Function

        Public Function DeleteWaitListCriteria(ID As Integer) As Boolean Implements Model.IFamilyDataService.DeleteWaitListCriteria
            Return Service.DeleteWaitListCriteria(ID)
        End Function

        Public Function SaveMedicaidVerification(Record As Model.MedicaidVerification) As Integer Implements Model.IFamilyDataService.SaveMedicaidVerification
            ' The MedicaidVerification record is sent whole; the wrapper keeps no copy of the
            ' Integer reply.
            Return Service.SaveMedicaidVerification(Record)
        End Function

        Public Function GetMedicaidVerificationForDate(IndividualID As Integer, Day As Date) As Model.MedicaidVerification Implements Model.IFamilyDataService.GetMedicaidVerificationForDate
            ' Day is sent with whatever time part it carries; the wrapper does not truncate it to
            ' midnight.
            Return Service.GetMedicaidVerificationForDate(IndividualID, Day)
        End Function

        Public Function SaveFamilyProxyActivation(Activation As Model.FamilyProxyActivation) As Integer Implements Model.IFamilyDataService.SaveFamilyProxyActivation
            Return Service.SaveFamilyProxyActivation(Activation)
        End Function

        Public Function UpdateFamilyProxyActivationInactiveDate(ID As Integer, InactiveDate As Date?) As Boolean Implements Model.IFamilyDataService.UpdateFamilyProxyActivationInactiveDate
            ' InactiveDate is nullable, so Nothing is forwarded as Nothing.
            Return Service.UpdateFamilyProxyActivationInactiveDate(ID, InactiveDate)
        End Function

        Public Function GetParticipantsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of Model.Individual) Implements Model.IFamilyDataService.GetParticipantsByClinicIDList
            ' Month and Year come before the clinic list, in the same order
            ' GetFormulaIssuancesByClinicIDList uses; neither Integer is checked here.
            Return Service.GetParticipantsByClinicIDList(Month, Year, ClinicIDs)
        End Function

        Public Function GetFormulaIssuancesByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of Model.FoodInstrument) Implements Model.IFamilyDataService.GetFormulaIssuancesByClinicIDList
            Return Service.GetFormulaIssuancesByClinicIDList(Month, Year, ClinicIDs)
        End Function

        Public Sub UpdateIndividualWicStatus(IndividualID As Integer, Status As Model.WicStatus) Implements Model.IFamilyDataService.UpdateIndividualWicStatus
            ' The WicStatus value is sent as given, and no result comes back.
            Service.UpdateIndividualWicStatus(IndividualID, Status)
        End Sub

        Public Function CreatePersonInCnds(Person As Model.CndsPerson) As Model.CreateCndsPersonResponse Implements Model.IFamilyDataService.CreatePersonInCnds
            ' The Cnds operations below go through the same FamilyService channel as the rest of
            ' this class; their response objects are returned just as the service builds them.
            Return Service.CreatePersonInCnds(Person)
        End Function

        Public Function SearchPersonInCnds(Person As Model.CndsPerson) As Model.SearchCndsPersonResponse Implements Model.IFamilyDataService.SearchPersonInCnds
            Return Service.SearchPersonInCnds(Person)
        End Function

        Public Function LookupPersonByCndsId(CndsID As String) As Model.CreateCndsPersonResponse Implements Model.IFamilyDataService.LookupPersonByCndsId
            ' Looks up by the CndsID string and returns a CreateCndsPersonResponse, the same type
            ' CreatePersonInCnds returns.
            Return Service.LookupPersonByCndsId(CndsID)
        End Function

        Public Function MergePersonInCnds(FromParticipantID As String, ToParticipantID As String, IndividualID As Integer) As Model.MergeCndsPersonResponse Implements Model.IFamilyDataService.MergePersonInCnds
            ' FromParticipantID and ToParticipantID are both strings sent by position, so swapping
            ' them compiles but sends them the other way round.
            Return Service.MergePersonInCnds(FromParticipantID, ToParticipantID, IndividualID)
        End Function

        Public Function GetHisData(IndividualID As Integer) As Model.His.HisDataResponse Implements Model.IFamilyDataService.GetHisData
            Return Service.GetHisData(IndividualID)
        End Function

        Public Function TransferIndividualToFamily(IndividualID As Integer, ToFamilyID As Integer) As Boolean Implements Model.IFamilyDataService.TransferIndividualToFamily
            Return Service.TransferIndividualToFamily(IndividualID, ToFamilyID)
        End Function

        Public Function TransferIndividualToNewFamily(IndividualID As Integer) As Integer Implements Model.IFamilyDataService.TransferIndividualToNewFamily
            ' Only the individual's ID is sent; the Integer returned is passed back exactly as the
            ' service gives it.
            Return Service.TransferIndividualToNewFamily(IndividualID)
        End Function

        Public Function GetScheduledNutritionEducationClassesForFamily(FamilyID As Integer) As List(Of Model.NutritionEducationClass) Implements Model.IFamilyDataService.GetScheduledNutritionEducationClassesForFamily
            ' Keyed by FamilyID; the class list is returned unchanged.
            Return Service.GetScheduledNutritionEducationClassesForFamily(FamilyID)
        End Function

        Public Function GetNextPossibleAppointmentsForFamily(FamilyID As Integer, FromDate As Date) As List(Of Tuple(Of Integer, Date, Date, Integer)) Implements Model.IFamilyDataService.GetNextPossibleAppointmentsForFamily
            ' The fields of Tuple(Of Integer, Date, Date, Integer) have no names, so what each
            ' Item holds must be read from the service contract; the list is returned as is.
            Return Service.GetNextPossibleAppointmentsForFamily(FamilyID, FromDate)
        End Function

        Public Function GetWaitListParticipationCounts(Criteria As Model.WaitOrCallListCriteria, CriterionNames As List(Of String)) As List(Of Integer) Implements Model.IFamilyDataService.GetWaitListParticipationCounts
            ' Criteria and CriterionNames go out together, and the returned counts are a plain
            ' list of Integers in the order the service gives.
            Return Service.GetWaitListParticipationCounts(Criteria, CriterionNames)
        End Function

        Public Function GetIncomeContact(IncomeContactID As Integer) As Model.IncomeContact Implements Model.IFamilyDataService.GetIncomeContact
            Return Service.GetIncomeContact(IncomeContactID)
        End Function

        Public Function SaveFamilyAssessmentContact(Contact As Model.FamilyAssessmentContact) As Integer Implements Model.IFamilyDataService.SaveFamilyAssessmentContact
            Return Service.SaveFamilyAssessmentContact(Contact)
        End Function

        Public Function GetFamilyAssessmentContacts(FamilyID As Integer) As List(Of Model.FamilyAssessmentContact) Implements Model.IFamilyDataService.GetFamilyAssessmentContacts
            Return Service.GetFamilyAssessmentContacts(FamilyID)
        End Function

        Public Function SaveIndividual(Individual As Model.Individual) As Integer Implements Model.IFamilyDataService.SaveIndividual
            Return Service.SaveIndividual(Individual)
        End Function

        Public Function GetWomenWithUnlinkedPregnancyOutcomes(DeliveryDate As Date) As List(Of Model.Woman) Implements Model.IFamilyDataService.GetWomenWithUnlinkedPregnancyOutcomes
            Return Service.GetWomenWithUnlinkedPregnancyOutcomes(DeliveryDate)
        End Function

        Public Function SearchFamilies(IsParentOrGuardian As Boolean, IsParticipant As Boolean, IsCaretaker As Boolean, IsProxy As Boolean, FirstName As String, IsFirstNameExact As Boolean, LastName As String, IsLastNameExact As Boolean, MiddleName As String, DateOfBirth As Date?, IsDateOfBirthExact As Boolean, ParticipantID As String, WicCategory As String, TelephoneNumber As String, AliasName As String, FamilyWicID As String, SSN As String, MedicaidNumber As String, LocationID As Short, LocationEntityID As Integer, IsOnlineApplicantSearch As Boolean, EBTCardNumber As String, ShowActive As Boolean) As List(Of Model.FamilySearch_Result) Implements Model.IFamilyDataService.SearchFamilies
            ' Twenty-three arguments are forwarded by position and must stay in exactly the
            ' interface's order. Many neighbours share a type (Booleans, Strings), so a swap
            ' compiles silently. LocationID is a Short, not an Integer.
            Return Service.SearchFamilies(IsParentOrGuardian, IsParticipant, IsCaretaker, IsProxy, FirstName, IsFirstNameExact, LastName, IsLastNameExact, MiddleName, DateOfBirth, IsDateOfBirthExact, ParticipantID, WicCategory, TelephoneNumber, AliasName, FamilyWicID, SSN, MedicaidNumber, LocationID, LocationEntityID, IsOnlineApplicantSearch, EBTCardNumber, ShowActive)
        End Function

        Public Function SaveDisassociateParticipant(Disassociation As Model.DisassociateParticipant) As Integer Implements Model.IFamilyDataService.SaveDisassociateParticipant
            Return Service.SaveDisassociateParticipant(Disassociation)
        End Function

        Public Function TransferFamilyClinic(FamilyID As Integer, FromClinicID As Integer, ToClinicID As Integer, CommentThreadID As Integer?) As Boolean Implements Model.IFamilyDataService.TransferFamilyClinic
            ' FromClinicID and ToClinicID are both Integer and must not be swapped;
            ' CommentThreadID is nullable and is forwarded as Nothing when absent.
            Return Service.TransferFamilyClinic(FamilyID, FromClinicID, ToClinicID, CommentThreadID)
        End Function

        Public Function UpdatePersonInCnds(Person As Model.CndsPerson) As Model.CreateCndsPersonResponse Implements Model.IFamilyDataService.UpdatePersonInCnds
            ' Takes the same Model.CndsPerson shape as CreatePersonInCnds and returns the same
            ' response type.
            Return Service.UpdatePersonInCnds(Person)
        End Function

        Public Function SearchDualParticipations(LocalAgencyID As Integer) As List(Of Model.DualParticipationMatch) Implements Model.IFamilyDataService.SearchDualParticipations
            ' A single LocalAgencyID is sent, and the matches come back as DualParticipationMatch
            ' objects.
            Return Service.SearchDualParticipations(LocalAgencyID)
        End Function

        Public Function GetRedeemedFoodCostsByFamily(FamilyID As Integer, IndividualIDs As List(Of Integer)) As Decimal Implements Model.IFamilyDataService.GetRedeemedFoodCostsByFamily
            ' The Decimal total is returned unchanged; the IndividualIDs list goes with FamilyID
            ' in a single request.
            Return Service.GetRedeemedFoodCostsByFamily(FamilyID, IndividualIDs)
        End Function

    End Class

End Namespace
