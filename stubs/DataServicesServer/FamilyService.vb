''' <summary>
''' Stand-in for the family service: participants' individual IDs, families and CNDS transaction
''' history kept in the store; DataEncode answers the value Base64-encoded (UTF-8).
''' </summary>
Public Class FamilyService
    Implements IFamilyDataService

    Public Function DataEncode(Value As String) As String Implements IFamilyDataSvc.DataEncode
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Value))
    End Function

    Public Function GetIndividualIDByParticipantID(ParticipantID As String) As Integer? Implements IFamilyDataService.GetIndividualIDByParticipantID
        Dim id As Integer
        If IndividualIDs.TryGetValue(ParticipantID, id) Then Return id
        Return Nothing
    End Function

    Public Function GetMultipleFamilies(FamilyIDs As List(Of Integer)) As List(Of Family) Implements IFamilyDataService.GetMultipleFamilies
        Return Table(Of Family).Where(Function(f) FamilyIDs.Contains(f.ID))
    End Function

    Public Sub SaveCndsTxHistory(Record As CndsTransactionHistory) Implements IFamilyDataService.SaveCndsTxHistory
        Table(Of CndsTransactionHistory).Save(Record)
    End Sub


    Public Function GetFamily(FamilyID As Integer) As Family Implements IFamilyDataService.GetFamily
        Return Table(Of Family).Find(FamilyID)
    End Function

    Public Function SaveFamily(Family As Family) As Integer Implements IFamilyDataService.SaveFamily
        Return Table(Of Family).Save(Family)
    End Function

    Public Function GetIndividual(IndividualID As Integer) As Individual Implements IFamilyDataService.GetIndividual
        Return Table(Of Individual).Find(IndividualID)
    End Function

    Public Function GetIndividuals(FamilyID As Integer) As List(Of Individual) Implements IFamilyDataService.GetIndividuals
        Return Table(Of Individual).Where(Function(i) i.FamilyID = FamilyID)
    End Function

    Public Function GetParticipantComments(FamilyID As Integer, IndividualID As Integer, IsFosterChild As Boolean, IsChild As Boolean, CommentType As ParticipantCommentType) As Dictionary(Of ParticipantCommentType, List(Of CommentThread)) Implements IFamilyDataService.GetParticipantComments
        Throw Lacks("link from a CommentThread to its participant and ParticipantCommentType")
    End Function

    Public Function GetParentGuardianCareTaker(ParentGuardianCareTakerID As Integer) As ParentGuardianCareTaker Implements IFamilyDataService.GetParentGuardianCareTaker
        Throw Lacks("ParentGuardianCareTaker.ID")
    End Function

    Public Function GetProxy(ProxyID As Integer) As Proxy Implements IFamilyDataService.GetProxy
        Return Table(Of Proxy).Find(ProxyID)
    End Function

    Public Function GetScheduledAppointmentsForFamily(FamilyID As Integer) As List(Of Appointment) Implements IFamilyDataService.GetScheduledAppointmentsForFamily
        Return Table(Of Appointment).Where(Function(a) a.FamilyID = FamilyID AndAlso Not a.IsCancelled AndAlso a.StartDate >= Date.Today)
    End Function

    Public Function GetApplicationsByIndividualID(IndividualID As Integer) As List(Of Application) Implements IFamilyDataService.GetApplicationsByIndividualID
        Return Table(Of Application).Where(Function(a) a.IndividualID = IndividualID)
    End Function

    Public Function GetDietaryContactsByIndividualID(IndividualID As Integer) As List(Of DietaryContact) Implements IFamilyDataService.GetDietaryContactsByIndividualID
        Return Table(Of DietaryContact).Where(Function(d) d.IndividualID = IndividualID)
    End Function

    Public Function SaveDietaryContact(Contact As DietaryContact) As Integer Implements IFamilyDataService.SaveDietaryContact
        Table(Of DietaryContact).Save(Contact)
        Return 1
    End Function

    Public Function GetAssessmentQuestions(Category As WicCategory, DietaryAgeCategoryID As Integer) As List(Of AssessmentQuestion) Implements IFamilyDataService.GetAssessmentQuestions
        Throw Lacks("AssessmentQuestion's WIC category and dietary age category")
    End Function

    Public Function GetAllActiveAssessmentQuestions() As List(Of AssessmentQuestion) Implements IFamilyDataService.GetAllActiveAssessmentQuestions
        Return Table(Of AssessmentQuestion).All()
    End Function

    Public Function GetParticipationsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of Participation) Implements IFamilyDataService.GetParticipationsByFoodInstrumentID
        Throw Lacks("link from a Participation to its food instruments")
    End Function

    Public Function GetParticipationCountByStateAgencyAndMonth(StateAgencyID As Integer, Month As Integer, Year As Integer) As Integer Implements IFamilyDataService.GetParticipationCountByStateAgencyAndMonth
        Throw Lacks("link from a Participation to its clinic's state agency")
    End Function

    Public Function GetParticipationCountByStateMonthFoodClassifications(StateAgencyID As Integer, ParticipationMonthID As Integer, FoodClassificationIDs As List(Of Integer)) As Integer Implements IFamilyDataService.GetParticipationCountByStateMonthFoodClassifications
        Throw Lacks("Participation.FoodClassificationID and the link to its clinic's state agency")
    End Function

    Public Function GetParticipationMonth(ParticipationMonthID As Integer) As ParticipationMonth Implements IFamilyDataService.GetParticipationMonth
        Return Table(Of ParticipationMonth).Find(ParticipationMonthID)
    End Function

    Public Function GetZipCodesByStateIDs(StateIDs As List(Of Integer)) As List(Of ZipCode) Implements IFamilyDataService.GetZipCodesByStateIDs
        Return Table(Of ZipCode).Where(Function(z) StateIDs.Contains(z.StateID))
    End Function

    Public Function GetZipCodesByCodes(Codes As List(Of String)) As List(Of ZipCode) Implements IFamilyDataService.GetZipCodesByCodes
        Return Table(Of ZipCode).Where(Function(z) Codes.Contains(z.Code))
    End Function

    Public Function GetRiskFactorAssignmentTypes() As List(Of Lookup.RiskFactorAssignmentType) Implements IFamilyDataService.GetRiskFactorAssignmentTypes
        Throw Lacks("store of lookup rows (Lookup.RiskFactorAssignmentType)")
    End Function

    Public Function UpdateRiskCodeAndRiskAssignmentType(RiskCodeID As Integer, IsHighRisk As Boolean, IsActive As Boolean, RiskFactorAssignmentTypeID As Integer) As Boolean Implements IFamilyDataService.UpdateRiskCodeAndRiskAssignmentType
        Dim code As RiskCode = Table(Of RiskCode).Find(RiskCodeID)
        If code Is Nothing Then Return False
        code.IsHighRisk = IsHighRisk
        code.IsActive = IsActive
        For Each factor In Table(Of RiskFactor).Where(Function(f) f.RiskCode IsNot Nothing AndAlso f.RiskCode.ID = RiskCodeID)
            factor.RiskFactorAssignmentTypeID = RiskFactorAssignmentTypeID
            factor.RiskCode = code
        Next
        Return True
    End Function

    Public Function GetListOfReferredOrganization(Latitude As Decimal?, Longitude As Decimal?, ClinicLatitude As Decimal?, ClinicLongitude As Decimal?, ProgramID As Integer?, Miles As Integer?, SearchType As String, CountyID As Integer?, ZipCode As String) As List(Of Organization) Implements IFamilyDataService.GetListOfReferredOrganization
        Throw Lacks("Organization position, county, zip code, programs and search type")
    End Function

    Public Function GetReferralContactsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of ReferralContact) Implements IFamilyDataService.GetReferralContactsByIndividualIDs
        Return Table(Of ReferralContact).Where(Function(r) IndividualIDs.Contains(r.IndividualID))
    End Function

    Public Function SaveReferralContacts(Contacts As List(Of ReferralContact)) As Boolean Implements IFamilyDataService.SaveReferralContacts
        For Each contact In Contacts
            Table(Of ReferralContact).Save(contact)
            For Each detail In If(contact.ReferralContactDetails, New List(Of ReferralContactDetail))
                detail.ReferralContactID = contact.ID
                Table(Of ReferralContactDetail).Save(detail)
            Next
        Next
        Return True
    End Function

    Public Function SaveReferralContactDetail(Detail As ReferralContactDetail) As Integer Implements IFamilyDataService.SaveReferralContactDetail
        Return Table(Of ReferralContactDetail).Save(Detail)
    End Function

    Public Sub DeleteReferralContactDetail(ReferralContactDetailID As Integer) Implements IFamilyDataService.DeleteReferralContactDetail
        Table(Of ReferralContactDetail).Remove(ReferralContactDetailID)
    End Sub

    Public Function SaveTelehealthCommMessage(Message As TelehealthCommMessage) As Integer Implements IFamilyDataService.SaveTelehealthCommMessage
        Return Table(Of TelehealthCommMessage).Save(Message)
    End Function

    Public Function GetTelehealthCommMessages(FamilyID As Integer) As List(Of TelehealthCommMessage) Implements IFamilyDataService.GetTelehealthCommMessages
        Return Table(Of TelehealthCommMessage).Where(Function(m) m.FamilyID = FamilyID)
    End Function

    Public Function SaveTelehealthCommDocument(Document As TelehealthCommDocument) As Integer Implements IFamilyDataService.SaveTelehealthCommDocument
        Return Table(Of TelehealthCommDocument).Save(Document)
    End Function

    Public Function GetTelehealthCommDocuments(FamilyID As Integer) As List(Of TelehealthCommDocument) Implements IFamilyDataService.GetTelehealthCommDocuments
        Return Table(Of TelehealthCommDocument).Where(Function(d) d.FamilyID = FamilyID)
    End Function

    Public Function SaveTelehealthDocumentContent(Content As TelehealthDocumentContent) As Integer Implements IFamilyDataService.SaveTelehealthDocumentContent
        Return Table(Of TelehealthDocumentContent).Save(Content)
    End Function

    Public Function GetTelehealthDocumentContent(ID As Integer) As TelehealthDocumentContent Implements IFamilyDataService.GetTelehealthDocumentContent
        Return Table(Of TelehealthDocumentContent).Find(ID)
    End Function

    Public Function SaveTelehealthMeetingLink(Link As TelehealthMeetingLink) As Integer Implements IFamilyDataService.SaveTelehealthMeetingLink
        Return Table(Of TelehealthMeetingLink).Save(Link)
    End Function

    Public Function GetTelehealthMeetingLinks(AppointmentID As Integer) As List(Of TelehealthMeetingLink) Implements IFamilyDataService.GetTelehealthMeetingLinks
        Return Table(Of TelehealthMeetingLink).Where(Function(l) l.AppointmentID = AppointmentID)
    End Function

    Public Function GetTelehealthPortalData(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthPortalData) Implements IFamilyDataService.GetTelehealthPortalData
        Return Table(Of TelehealthPortalData).Where(Function(d) d.TelehealthDataTypeID = TelehealthDataTypeID AndAlso If(FamilyID > 0, d.FamilyID.GetValueOrDefault() = FamilyID, d.IndividualID.GetValueOrDefault() = IndividualID))
    End Function

    Public Function GetTelehealthDocumentResults(FamilyID As Integer, IndividualID As Integer, TelehealthDataTypeID As Integer) As List(Of TelehealthDocumentResult) Implements IFamilyDataService.GetTelehealthDocumentResults
        Return Table(Of TelehealthDocumentResult).Where(Function(d) d.TelehealthDataTypeID = TelehealthDataTypeID AndAlso If(FamilyID > 0, d.FamilyID.GetValueOrDefault() = FamilyID, d.IndividualID.GetValueOrDefault() = IndividualID))
    End Function

    Public Function GetTelehealthPortalDocument(TelehealthDocumentID As Integer) As Byte() Implements IFamilyDataService.GetTelehealthPortalDocument
        Dim doc = Table(Of TelehealthDocumentResult).Where(Function(d) d.TelehealthDocumentID = TelehealthDocumentID).FirstOrDefault()
        Return If(doc Is Nothing, Nothing, doc.Content)
    End Function

    ' --- end b8 ---

    Public Function GetSanctionedIndividuals(CaseSanctionID As Integer) As List(Of SanctionedIndividual) Implements IFamilyDataService.GetSanctionedIndividuals
        Dim rows = Table(Of SanctionedIndividual).Where(Function(s) s.CaseSanctionID = CaseSanctionID)
        For Each row In rows
            Dim person = Table(Of Individual).Find(row.IndividualID)
            row.IndividualName = If(person IsNot Nothing, person.FullName, Nothing)
        Next
        Return rows
    End Function

    Public Sub SaveSanctionedIndividuals(IndividualIDs As List(Of Integer), CaseSanctionID As Integer) Implements IFamilyDataService.SaveSanctionedIndividuals
        For Each row In Table(Of SanctionedIndividual).Where(Function(s) s.CaseSanctionID = CaseSanctionID)
            Table(Of SanctionedIndividual).Remove(row.ID)
        Next
        For Each individualID In IndividualIDs
            Table(Of SanctionedIndividual).Save(New SanctionedIndividual With {.CaseSanctionID = CaseSanctionID, .IndividualID = individualID})
        Next
    End Sub

    Public Function GetAlertsForFamily(FamilyID As Integer) As List(Of AlertFamily) Implements IFamilyDataService.GetAlertsForFamily
        Return Table(Of AlertFamily).Where(Function(a) a.FamilyID = FamilyID)
    End Function

    Public Function SaveAlertFamily(Alert As AlertFamily) As Integer Implements IFamilyDataService.SaveAlertFamily
        Return Table(Of AlertFamily).Save(Alert)
    End Function

    Public Function GetFoodPrescriptionDetails(FoodPrescriptionID As Integer) As List(Of FoodPrescriptionDetail) Implements IFamilyDataService.GetFoodPrescriptionDetails
        Throw Lacks("FoodPrescriptionDetail.FoodPrescriptionID")
    End Function

    Public Function GetCarePlanGoalAssigned(ID As Integer) As CarePlanGoalAssigned Implements IFamilyDataService.GetCarePlanGoalAssigned
        Return Table(Of CarePlanGoalAssigned).Find(ID)
    End Function

    Public Function GetCardIssuance(ID As Integer) As CardIssuance Implements IFamilyDataService.GetCardIssuance
        Return Table(Of CardIssuance).Find(ID)
    End Function

    Public Function GetBreastPumpIssuanceContact(ID As Integer) As BreastPumpIssuanceContact Implements IFamilyDataService.GetBreastPumpIssuanceContact
        Return Table(Of BreastPumpIssuanceContact).Find(ID)
    End Function

    Public Function GetNutritionEducationContactDetail(ID As Integer) As NutritionEducationContactDetail Implements IFamilyDataService.GetNutritionEducationContactDetail
        Return Table(Of NutritionEducationContactDetail).Find(ID)
    End Function

    Public Function GetReferralContactDetail(ID As Integer) As ReferralContactDetail Implements IFamilyDataService.GetReferralContactDetail
        Return Table(Of ReferralContactDetail).Find(ID)
    End Function

    Public Function GetBreastFeedingPeerCounseling(ID As Integer) As BreastFeedingPeerCounseling Implements IFamilyDataService.GetBreastFeedingPeerCounseling
        Return Table(Of BreastFeedingPeerCounseling).Find(ID)
    End Function

    Public Function GetDuplicateIndividualLinksByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As List(Of DuplicateIndividualLink) Implements IFamilyDataService.GetDuplicateIndividualLinksByIndividualID
        Return Table(Of DuplicateIndividualLink).Where(Function(l) (l.IndividualID = IndividualID OrElse l.DuplicateIndividualID = IndividualID) AndAlso Not (ActiveOnly AndAlso l.IsUnlinked))
    End Function

    Public Function GetDuplicateIndividualLinksWithCndsIdCountByIndividualID(IndividualID As Integer, ActiveOnly As Boolean) As Integer Implements IFamilyDataService.GetDuplicateIndividualLinksWithCndsIdCountByIndividualID
        Return GetDuplicateIndividualLinksByIndividualID(IndividualID, ActiveOnly).Where(Function(l)
            Dim other = Table(Of Individual).Find(If(l.IndividualID = IndividualID, l.DuplicateIndividualID, l.IndividualID))
            Return other IsNot Nothing AndAlso other.ParticipantID IsNot Nothing AndAlso Text.RegularExpressions.Regex.IsMatch(other.ParticipantID, "^\d{9}[A-Za-z]{1}$")
        End Function).Count()
    End Function

    Public Function AddDuplicateIndividualLink(Link As DuplicateIndividualLink) As Integer Implements IFamilyDataService.AddDuplicateIndividualLink
        Return Table(Of DuplicateIndividualLink).Save(Link)
    End Function

    Public Sub UnlinkDuplicateIndividualLink(ID As Integer) Implements IFamilyDataService.UnlinkDuplicateIndividualLink
        Dim link = Table(Of DuplicateIndividualLink).Find(ID)
        If link IsNot Nothing Then link.IsUnlinked = True
    End Sub


    Public Function GetCallListsWithExtendedProperties(ClinicID As Integer, FirstName As String, LastName As String, Status As CallList.CallListStatus) As List(Of CallList) Implements IFamilyDataService.GetCallListsWithExtendedProperties
        Dim startsWith = Function(name As String, part As String) String.IsNullOrEmpty(part) OrElse (name IsNot Nothing AndAlso name.StartsWith(part, StringComparison.OrdinalIgnoreCase))
        Dim result As New List(Of CallList)
        For Each entry In Table(Of CallList).Where(Function(c) c.ClinicID = ClinicID AndAlso c.lkWaitListRemovalReasonID.HasValue = (Status = CallList.CallListStatus.INACTIVE))
            Dim person = Table(Of Individual).Find(entry.IndividualID)
            If person IsNot Nothing Then entry.IndividualName = person.FullName
            If person Is Nothing OrElse (startsWith(person.FirstName, FirstName) AndAlso startsWith(person.LastName, LastName)) Then result.Add(entry)
        Next
        Return result
    End Function

    Public Sub NotifyCallListForAppointment(CallListID As Integer) Implements IFamilyDataService.NotifyCallListForAppointment
        Dim entry = Table(Of CallList).Find(CallListID)
        If entry IsNot Nothing Then entry.IsNotificationQueued = True
    End Sub

    Public Sub RemoveFromCallList(CallListID As Integer, AppUserID As Integer, WaitListRemovalReasonID As Integer) Implements IFamilyDataService.RemoveFromCallList
        Dim entry = Table(Of CallList).Find(CallListID)
        If entry Is Nothing Then Return
        entry.RemovalDate = Date.Today
        entry.lkWaitListRemovalReasonID = WaitListRemovalReasonID
        entry.LastModifiedByAppUserID = AppUserID
        entry.LastModifiedDate = Date.Now
    End Sub

    Public Function GetWaitListCriteriaSetting(ID As Integer) As WaitListCriteriaSetting Implements IFamilyDataService.GetWaitListCriteriaSetting
        Return Table(Of WaitListCriteriaSetting).Find(ID)
    End Function

    Public Function GetCurrentWaitListCriteriaSetting() As WaitListCriteriaSetting Implements IFamilyDataService.GetCurrentWaitListCriteriaSetting
        Return Table(Of WaitListCriteriaSetting).All().OrderBy(Function(s) s.ID).LastOrDefault()
    End Function

    Public Function GetWaitListCriteria(ID As Integer) As WaitListCriteria Implements IFamilyDataService.GetWaitListCriteria
        Return Table(Of WaitListCriteria).Find(ID)
    End Function

    Public Function GetWaitListCriterias(IncludeInactive As Boolean) As List(Of WaitListCriteria) Implements IFamilyDataService.GetWaitListCriterias
        Return Table(Of WaitListCriteria).Where(Function(c) IncludeInactive OrElse c.IsActive)
    End Function

    Public Function SaveWaitListCriteria(Criteria As WaitListCriteria) As Integer Implements IFamilyDataService.SaveWaitListCriteria
        Return Table(Of WaitListCriteria).Save(Criteria)
    End Function

    Public Function DeleteWaitListCriteria(ID As Integer) As Boolean Implements IFamilyDataService.DeleteWaitListCriteria
        Dim criteria = Table(Of WaitListCriteria).Find(ID)
        If criteria Is Nothing Then Return False
        criteria.IsActive = False
        Table(Of WaitListCriteria).Save(criteria)
        Return True
    End Function

    Public Function SaveMedicaidVerification(Record As MedicaidVerification) As Integer Implements IFamilyDataService.SaveMedicaidVerification
        Return Table(Of MedicaidVerification).Save(Record)
    End Function

    Public Function GetMedicaidVerificationForDate(IndividualID As Integer, Day As Date) As MedicaidVerification Implements IFamilyDataService.GetMedicaidVerificationForDate
        Return Table(Of MedicaidVerification).Where(Function(v) v.IndividualID = IndividualID AndAlso v.EligibilityFromDate.Date <= Day.Date AndAlso v.EligibilityToDate.Date >= Day.Date).LastOrDefault()
    End Function

    Public Function SaveFamilyProxyActivation(Activation As FamilyProxyActivation) As Integer Implements IFamilyDataService.SaveFamilyProxyActivation
        Return Table(Of FamilyProxyActivation).Save(Activation)
    End Function

    Public Function UpdateFamilyProxyActivationInactiveDate(ID As Integer, InactiveDate As Date?) As Boolean Implements IFamilyDataService.UpdateFamilyProxyActivationInactiveDate
        Dim stored = Table(Of FamilyProxyActivation).Find(ID)
        If stored Is Nothing Then Return False
        stored.InactiveDate = InactiveDate
        Table(Of FamilyProxyActivation).Save(stored)
        Return True
    End Function

    Public Function GetParticipantsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of Individual) Implements IFamilyDataService.GetParticipantsByClinicIDList
        Dim FirstDay As New Date(Year, Month, 1)
        Dim LastDay As Date = FirstDay.AddMonths(1).AddDays(-1)
        Dim FamilyIDs = Table(Of Family).Where(Function(f) ClinicIDs.Contains(f.ClinicID)).Select(Function(f) f.ID).ToList()
        Dim CertifiedIDs = Table(Of Certification).Where(Function(c) c.StartDate.Date <= LastDay AndAlso c.EndDate.Date >= FirstDay).Select(Function(c) c.IndividualID).ToList()
        Return Table(Of Individual).Where(Function(i) FamilyIDs.Contains(i.FamilyID) AndAlso CertifiedIDs.Contains(i.ID))
    End Function

    Public Function GetRedeemedFoodCostsByFamily(FamilyID As Integer, IndividualIDs As List(Of Integer)) As Decimal Implements IFamilyDataService.GetRedeemedFoodCostsByFamily
        Return Table(Of FoodInstrument).Where(Function(f) f.FamilyID.GetValueOrDefault() = FamilyID AndAlso f.PaidAmount <> 0D).Sum(Function(f) f.PaidAmount)
    End Function

End Class
