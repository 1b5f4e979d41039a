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
        ' Each as GetFamily gives it, with its individuals.
        Return Table(Of Family).Where(Function(f) FamilyIDs.Contains(f.ID)).Select(Function(f) GetFamily(f.ID)).ToList()
    End Function

    Public Sub SaveCndsTxHistory(Record As CndsTransactionHistory) Implements IFamilyDataService.SaveCndsTxHistory
        Table(Of CndsTransactionHistory).Save(Record)
    End Sub


    Public Function GetFamily(FamilyID As Integer) As Family Implements IFamilyDataService.GetFamily
        ' The family with its clinic, its issuance frequency and its stored individuals; the living ones are those with no deceased date.
        Dim family = LinkIssuanceFrequency(LinkClinic(Table(Of Family).Find(FamilyID)))
        If family Is Nothing Then Return Nothing
        family.AllIndividuals = GetIndividuals(FamilyID)
        family.LivingIndividuals = family.AllIndividuals.Where(Function(i) Not i.DeceasedDate.HasValue).ToList()
        family.DeceasedIndividuals = family.AllIndividuals.Where(Function(i) i.DeceasedDate.HasValue).ToList()
        Return family
    End Function

    Public Function SaveFamily(Family As Family) As Integer Implements IFamilyDataService.SaveFamily
        ' A family saved without a WIC ID keeps the one it was given, or gets one (1,000,000 after its ID), as the state database numbers them.
        If String.IsNullOrEmpty(Family.WicId) Then Family.WicId = Table(Of Family).Find(Family.ID)?.WicId
        ' Its parent/guardian 1 is kept under an ID of its own, which the family holds as ParentGuardian1ID.
        If Family.ParentGuardian1 IsNot Nothing Then Family.ParentGuardian1ID = Table(Of ParentGuardianCareTaker).Save(Family.ParentGuardian1)
        Dim id = Table(Of Family).Save(Family)
        If String.IsNullOrEmpty(Family.WicId) Then Family.WicId = (1000000 + id).ToString()
        Return id
    End Function

    Public Function GetIndividual(IndividualID As Integer) As Individual Implements IFamilyDataService.GetIndividual
        ' With its family (and the family's clinic and issuance frequency) and its application.
        Dim individual = Table(Of Individual).Find(IndividualID)
        If individual Is Nothing Then Return Nothing
        individual.Family = LinkIssuanceFrequency(LinkClinic(Table(Of Family).Find(individual.FamilyID)))
        LinkApplication(IndividualID)
        Return individual
    End Function

    Public Function GetIndividuals(FamilyID As Integer) As List(Of Individual) Implements IFamilyDataService.GetIndividuals
        Return Table(Of Individual).Where(Function(i) i.FamilyID = FamilyID).Select(Function(i) GetIndividual(i.ID)).ToList()
    End Function

    Public Function GetParticipantComments(FamilyID As Integer, IndividualID As Integer, IsFosterChild As Boolean, IsChild As Boolean, CommentType As ParticipantCommentType) As Dictionary(Of ParticipantCommentType, List(Of CommentThread)) Implements IFamilyDataService.GetParticipantComments
        ' The threads of that type about the individual and, unless the individual is a foster child (whose
        ' comments are the child's own), those about the whole family.
        Dim threads = Table(Of CommentThread).Where(Function(t) t.ParticipantCommentType = CommentType AndAlso
            ((t.IndividualID.HasValue AndAlso t.IndividualID.Value = IndividualID) OrElse (Not IsFosterChild AndAlso Not t.IndividualID.HasValue AndAlso t.FamilyID = FamilyID)))
        For Each thread In threads
            thread.Comments = Table(Of Comment).Where(Function(c) c.CommentThreadID = thread.ID)
        Next
        Return New Dictionary(Of ParticipantCommentType, List(Of CommentThread)) From {{CommentType, threads}}
    End Function

    Public Function GetParentGuardianCareTaker(ParentGuardianCareTakerID As Integer) As ParentGuardianCareTaker Implements IFamilyDataService.GetParentGuardianCareTaker
        ' Kept on its own or as a family's first or second parent/guardian.
        Return If(Table(Of ParentGuardianCareTaker).Find(ParentGuardianCareTakerID),
                  Table(Of Family).All().SelectMany(Function(f) {f.ParentGuardian1, f.ParentGuardian2}).OfType(Of ParentGuardianCareTaker)().FirstOrDefault(Function(p) p.ID = ParentGuardianCareTakerID))
    End Function

    Public Function GetProxy(ProxyID As Integer) As Proxy Implements IFamilyDataService.GetProxy
        Return Table(Of Proxy).Find(ProxyID)
    End Function

    Public Function GetScheduledAppointmentsForFamily(FamilyID As Integer) As List(Of Appointment) Implements IFamilyDataService.GetScheduledAppointmentsForFamily
        Return LinkedAppointments(Function(a) a.FamilyID = FamilyID AndAlso Not a.IsCancelled AndAlso a.ScheduledDate.Date >= Date.Today)
    End Function

    Public Function GetApplicationsByIndividualID(IndividualID As Integer) As List(Of Application) Implements IFamilyDataService.GetApplicationsByIndividualID
        Return Table(Of Application).Where(Function(a) a.IndividualID = IndividualID)
    End Function

    Public Function GetDietaryContactsByIndividualID(IndividualID As Integer) As List(Of DietaryContact) Implements IFamilyDataService.GetDietaryContactsByIndividualID
        Return Table(Of DietaryContact).Where(Function(d) d.IndividualID = IndividualID)
    End Function

    Public Function SaveDietaryContact(Contact As DietaryContact) As Integer Implements IFamilyDataService.SaveDietaryContact
        Return Table(Of DietaryContact).Save(Contact)
    End Function

    Public Function GetAssessmentQuestions(Category As WicCategory, DietaryAgeCategoryID As Integer) As List(Of AssessmentQuestion) Implements IFamilyDataService.GetAssessmentQuestions
        Return Table(Of AssessmentQuestion).Where(Function(q) (Not q.WICCategoryID.HasValue OrElse q.WICCategoryID.Value = CInt(Category)) AndAlso
            (Not q.DietaryAgeCategoryID.HasValue OrElse q.DietaryAgeCategoryID.Value = DietaryAgeCategoryID)).OrderBy(Function(q) q.SortOrder).ToList()
    End Function

    Public Function GetAllActiveAssessmentQuestions() As List(Of AssessmentQuestion) Implements IFamilyDataService.GetAllActiveAssessmentQuestions
        Return Table(Of AssessmentQuestion).All()
    End Function

    Public Function GetParticipationsByFoodInstrumentID(FoodInstrumentID As Integer) As List(Of Participation) Implements IFamilyDataService.GetParticipationsByFoodInstrumentID
        ' The participations the instrument was issued for: its family's members in its participation month.
        Dim instrument As FoodInstrument = Table(Of FoodInstrument).Find(FoodInstrumentID)
        If instrument Is Nothing OrElse Not instrument.FamilyID.HasValue Then Return New List(Of Participation)
        Dim memberIDs = Table(Of Individual).Where(Function(i) i.FamilyID = instrument.FamilyID.Value).Select(Function(i) i.ID).ToList()
        Return Table(Of Participation).Where(Function(p) memberIDs.Contains(p.IndividualID) AndAlso p.ParticipationMonthID = instrument.ParticipationMonthID)
    End Function

    Public Function GetParticipationCountByStateAgencyAndMonth(StateAgencyID As Integer, Month As Integer, Year As Integer) As Integer Implements IFamilyDataService.GetParticipationCountByStateAgencyAndMonth
        ' The live participations of that month in the state agency's clinics.
        Dim monthIDs = Table(Of ParticipationMonth).Where(Function(m) m.Month = Month AndAlso m.Year = Year).Select(Function(m) m.ID).ToList()
        Return Table(Of Participation).Where(Function(p) monthIDs.Contains(p.ParticipationMonthID) AndAlso Not p.IsDeleted AndAlso Not p.IsDisregarded AndAlso StateAgencyIDOfIndividual(p.IndividualID) = StateAgencyID).Count
    End Function

    Public Function GetParticipationCountByStateMonthFoodClassifications(StateAgencyID As Integer, ParticipationMonthID As Integer, FoodClassificationIDs As List(Of Integer)) As Integer Implements IFamilyDataService.GetParticipationCountByStateMonthFoodClassifications
        Return Table(Of Participation).Where(Function(p) p.ParticipationMonthID = ParticipationMonthID AndAlso Not p.IsDeleted AndAlso Not p.IsDisregarded AndAlso
            FoodClassificationIDs.Contains(p.FoodClassificationID) AndAlso StateAgencyIDOfIndividual(p.IndividualID) = StateAgencyID).Count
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
        Return LookupTable(Of Lookup.RiskFactorAssignmentType).All()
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
        ' Active organizations offering the program (when one is given), found by county, by ZIP code, or within
        ' Miles of the participant (else of the clinic); each one's Miles is its distance from that point.
        Dim fromLatitude = If(Latitude, ClinicLatitude), fromLongitude = If(Longitude, ClinicLongitude)
        Dim found = Table(Of Organization).Where(Function(o) o.IsActive AndAlso (Not ProgramID.HasValue OrElse (o.ReferralProgramIDs IsNot Nothing AndAlso o.ReferralProgramIDs.Contains(ProgramID.Value))))
        Select Case SearchType
            Case "County"
                Return found.Where(Function(o) o.PhysicalAddress IsNot Nothing AndAlso o.PhysicalAddress.CountyID.GetValueOrDefault() = CountyID).ToList()
            Case "ZIP Code"
                Return found.Where(Function(o) o.PhysicalAddress IsNot Nothing AndAlso String.Equals(o.PhysicalAddress.ZipCode, ZipCode)).ToList()
        End Select
        Dim near As New List(Of Organization)
        For Each o In found.Where(Function(x) x.PhysicalAddress IsNot Nothing AndAlso x.PhysicalAddress.Latitude.HasValue AndAlso x.PhysicalAddress.Longitude.HasValue AndAlso fromLatitude.HasValue AndAlso fromLongitude.HasValue)
            ' Great-circle distance in miles.
            Dim rad = Function(d As Decimal) CDbl(d) * Math.PI / 180
            Dim dLat = rad(o.PhysicalAddress.Latitude.Value - fromLatitude.Value), dLon = rad(o.PhysicalAddress.Longitude.Value - fromLongitude.Value)
            Dim h = Math.Sin(dLat / 2) ^ 2 + Math.Cos(rad(fromLatitude.Value)) * Math.Cos(rad(o.PhysicalAddress.Latitude.Value)) * Math.Sin(dLon / 2) ^ 2
            Dim distance As Double = 2 * 3958.8 * Math.Asin(Math.Sqrt(h))
            If Miles.HasValue AndAlso distance > Miles.Value Then Continue For
            o.Miles = distance.ToString("0.0")
            near.Add(o)
        Next
        Return near.OrderBy(Function(o) CDbl(o.Miles)).ToList()
    End Function

    Public Function GetReferralContactsByIndividualIDs(IndividualIDs As List(Of Integer)) As List(Of ReferralContact) Implements IFamilyDataService.GetReferralContactsByIndividualIDs
        Return Table(Of ReferralContact).Where(Function(r) IndividualIDs.Contains(r.IndividualID)).Select(AddressOf LinkReferralContact).ToList()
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
        Return Table(Of FoodPrescriptionDetail).Where(Function(d) d.FoodPrescriptionID = FoodPrescriptionID)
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
        Dim detail = Table(Of ReferralContactDetail).Find(ID)
        If detail IsNot Nothing Then LinkReferralContact(detail.ReferralContact)
        Return detail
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
        entry.RemovalReason = LookupTable(Of Lookup.WaitListRemovalReason).Find(WaitListRemovalReasonID)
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

    Public Function GetFormulaIssuancesByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of FoodInstrument) Implements IFamilyDataService.GetFormulaIssuancesByClinicIDList
        Dim isFormula = Function(d As FoodInstrumentDetail) If(d.FoodSubcategory, Table(Of FoodSubcategory).Find(d.FoodSubcategoryID))?.IsFormula = True
        Return Table(Of FoodInstrument).Where(Function(fi) fi.ClinicID.HasValue AndAlso ClinicIDs.Contains(fi.ClinicID.Value) AndAlso
                                                  fi.FirstUseDate.HasValue AndAlso fi.FirstUseDate.Value.Month = Month AndAlso fi.FirstUseDate.Value.Year = Year AndAlso
                                                  fi.FoodInstrumentDetails IsNot Nothing AndAlso fi.FoodInstrumentDetails.Any(isFormula))
    End Function

    Public Sub UpdateIndividualWicStatus(IndividualID As Integer, Status As WicStatus) Implements IFamilyDataService.UpdateIndividualWicStatus
        Dim individual = Table(Of Individual).Find(IndividualID)
        If individual Is Nothing Then Return
        individual.WicStatus = Status
        individual.IsCertified = Status = WicStatus.Certified OrElse Status = WicStatus.Participating OrElse Status = WicStatus.Active
    End Sub

    ' The CNDS person registry: the persons kept in the store, each under a CNDS ID of nine digits
    ' and a check letter made from its record ID.
    Private Shared Function CndsID(RecordID As Integer) As String
        Dim digits = RecordID.ToString("D9")
        Return digits & ChrW(AscW("A"c) + digits.Sum(Function(c) AscW(c) - AscW("0"c)) Mod 26)
    End Function

    Public Function CreatePersonInCnds(Person As CndsPerson) As CreateCndsPersonResponse Implements IFamilyDataService.CreatePersonInCnds
        If String.IsNullOrEmpty(Person.FirstName) OrElse String.IsNullOrEmpty(Person.LastName) OrElse Not Person.DateOfBirth.HasValue Then
            Return New CreateCndsPersonResponse With {.IsSuccess = False, .Message = "The registry needs a first name, a last name and a date of birth."}
        End If
        Person.ID = 0
        Dim id = Table(Of CndsPerson).Save(Person)
        Person.ParticipantId = CndsID(id)
        Return New CreateCndsPersonResponse With {.IsSuccess = True, .CreatedPerson = Person}
    End Function

    Public Function SearchPersonInCnds(Person As CndsPerson) As SearchCndsPersonResponse Implements IFamilyDataService.SearchPersonInCnds
        Dim matches = Table(Of CndsPerson).Where(Function(p) String.Equals(p.FirstName, Person.FirstName, StringComparison.OrdinalIgnoreCase) AndAlso
                                                 String.Equals(p.LastName, Person.LastName, StringComparison.OrdinalIgnoreCase) AndAlso Nullable.Equals(p.DateOfBirth, Person.DateOfBirth))
        Return New SearchCndsPersonResponse With {.IsSuccess = True, .MatchingPersons = New ObjectModel.ObservableCollection(Of CndsPerson)(matches)}
    End Function

    Public Function LookupPersonByCndsId(CndsID As String) As CreateCndsPersonResponse Implements IFamilyDataService.LookupPersonByCndsId
        Return New CreateCndsPersonResponse With {.IsSuccess = True,
            .CreatedPerson = Table(Of CndsPerson).Where(Function(p) String.Equals(p.ParticipantId, CndsID, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()}
    End Function

    Public Function MergePersonInCnds(FromParticipantID As String, ToParticipantID As String, IndividualID As Integer) As MergeCndsPersonResponse Implements IFamilyDataService.MergePersonInCnds
        Dim source = Table(Of CndsPerson).Where(Function(p) String.Equals(p.ParticipantId, FromParticipantID, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
        Dim target = Table(Of CndsPerson).Where(Function(p) String.Equals(p.ParticipantId, ToParticipantID, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
        If source Is Nothing OrElse target Is Nothing Then
            Return New MergeCndsPersonResponse With {.IsSuccess = False, .Message = "The registry holds no person with CNDS ID " & If(source Is Nothing, FromParticipantID, ToParticipantID) & "."}
        End If
        Table(Of CndsPerson).Remove(source.ID)
        target.IndividualId = IndividualID
        Return New MergeCndsPersonResponse With {.IsSuccess = True}
    End Function

    Public Function GetHisData(IndividualID As Integer) As His.HisDataResponse Implements IFamilyDataService.GetHisData
        Dim kept As His.outResults = Nothing
        If Not HisRecords.TryGetValue(IndividualID, kept) Then
            kept = New His.outResults With {.status = {New His.status With {.statusId = "01", .statusMessage = "The health information system holds no record of this person."}}}
        End If
        Return New His.HisDataResponse With {.return = New His.HisDataReturn With {.outresults = {kept}}}
    End Function

    Public Function TransferIndividualToFamily(IndividualID As Integer, ToFamilyID As Integer) As Boolean Implements IFamilyDataService.TransferIndividualToFamily
        Dim individual = Table(Of Individual).Find(IndividualID)
        If individual Is Nothing OrElse Table(Of Family).Find(ToFamilyID) Is Nothing Then Return False
        individual.FamilyID = ToFamilyID
        individual.Family = Nothing
        Return True
    End Function

    Public Function TransferIndividualToNewFamily(IndividualID As Integer) As Integer Implements IFamilyDataService.TransferIndividualToNewFamily
        Dim individual = Table(Of Individual).Find(IndividualID)
        If individual Is Nothing Then Return 0
        Dim fromFamily = Table(Of Family).Find(individual.FamilyID)
        Dim newFamilyID = SaveFamily(New Family With {.ClinicID = If(fromFamily Is Nothing, 0, fromFamily.ClinicID)})
        individual.FamilyID = newFamilyID
        individual.Family = Nothing
        Return newFamilyID
    End Function

    ''' <summary>
    ''' Stored classes from today on with an attendee of the family.
    ''' </summary>
    Public Function GetScheduledNutritionEducationClassesForFamily(FamilyID As Integer) As List(Of NutritionEducationClass) Implements IFamilyDataService.GetScheduledNutritionEducationClassesForFamily
        Return Table(Of NutritionEducationClass).Where(Function(c) c.ScheduledDate.Date >= Date.Today AndAlso c.NutritionEducationClassAttendees IsNot Nothing AndAlso
                                                            c.NutritionEducationClassAttendees.Any(Function(a) a.FamilyID = FamilyID))
    End Function

    ''' <summary>
    ''' For each member of the family with stored appointments but none scheduled on or after
    ''' FromDate: the type of their last kept appointment, possible from that appointment's date
    ''' plus the configuration's start offset to its date plus the end offset.
    ''' </summary>
    Public Function GetNextPossibleAppointmentsForFamily(FamilyID As Integer, FromDate As Date) As List(Of Tuple(Of Integer, Date, Date, Integer)) Implements IFamilyDataService.GetNextPossibleAppointmentsForFamily
        Dim configuration = If(Table(Of SystemConfiguration).All().FirstOrDefault(), New SystemConfiguration())
        Dim result As New List(Of Tuple(Of Integer, Date, Date, Integer))
        Dim appointments = Table(Of Appointment).Where(Function(a) a.FamilyID = FamilyID AndAlso Not a.IsCancelled)
        For Each member In appointments.GroupBy(Function(a) a.IndividualID).OrderBy(Function(g) g.Key)
            If member.Any(Function(a) a.ScheduledDate.Date >= FromDate.Date) Then Continue For
            Dim last = member.OrderBy(Function(a) a.ScheduledDate).Last()
            result.Add(Tuple.Create(member.Key, last.ScheduledDate.Date.AddDays(configuration.NextPossibleAppointmentStartDateOffset),
                                    last.ScheduledDate.Date.AddDays(configuration.NextPossibleAppointmentEndDateOffset), last.AppointmentTypeID))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Applicants still on the call list (not removed) in the criteria's clinic, local agency or
    ''' state agency; then, criterion by criterion, those whose certification has the WIC
    ''' category or priority level, who are high risk (certification or individual), or whose
    ''' age is not over the years/months/days.
    ''' </summary>
    Public Function GetWaitListParticipationCounts(Criteria As WaitOrCallListCriteria, CriterionNames As List(Of String)) As List(Of Integer) Implements IFamilyDataService.GetWaitListParticipationCounts
        Dim inLocation = Function(entry As CallList) As Boolean
                             If Criteria.ClinicID.HasValue Then Return entry.ClinicID = Criteria.ClinicID.Value
                             Dim clinic = Table(Of Clinic).Find(entry.ClinicID)
                             If Criteria.LocalAgencyID.HasValue Then Return clinic IsNot Nothing AndAlso clinic.LocalAgencyID = Criteria.LocalAgencyID.Value
                             If Criteria.StateAgencyID.HasValue Then
                                 Dim agency = If(clinic Is Nothing, Nothing, Table(Of LocalAgency).Find(clinic.LocalAgencyID))
                                 Return agency IsNot Nothing AndAlso agency.StateAgencyID = Criteria.StateAgencyID.Value
                             End If
                             Return True
                         End Function
        Dim entries = Table(Of CallList).Where(Function(c) Not c.lkWaitListRemovalReasonID.HasValue AndAlso inLocation(c))
        Dim counts As New List(Of Integer) From {entries.Count}
        For Each name In If(CriterionNames, New List(Of String))
            Select Case name
                Case "WICCategory"
                    If Criteria.WICCategoryID.HasValue Then
                        entries = entries.Where(Function(c)
                                                    Dim cert = Table(Of Certification).Find(c.CertificationID)
                                                    Dim category = If(cert IsNot Nothing, cert.ctWICCategoryID, If(c.WicCategory Is Nothing, 0, c.WicCategory.ID))
                                                    Return category = Criteria.WICCategoryID.Value
                                                End Function).ToList()
                    End If
                Case "PriorityLevel"
                    If Criteria.PriorityLevelID.HasValue Then
                        entries = entries.Where(Function(c)
                                                    Dim cert = Table(Of Certification).Find(c.CertificationID)
                                                    Return cert IsNot Nothing AndAlso cert.ctPriorityLevelID = Criteria.PriorityLevelID.Value
                                                End Function).ToList()
                    End If
                Case "HighRisk"
                    If Criteria.HighRisk.GetValueOrDefault() Then
                        entries = entries.Where(Function(c)
                                                    Dim cert = Table(Of Certification).Find(c.CertificationID)
                                                    Dim person = Table(Of Individual).Find(c.IndividualID)
                                                    Return (cert IsNot Nothing AndAlso cert.IsHighRisk) OrElse (person IsNot Nothing AndAlso person.IsHighRisk)
                                                End Function).ToList()
                    End If
                Case "RiskScore"
                    If Criteria.RiskScore.GetValueOrDefault() > 0 Then
                        ' An applicant's risk score: how many risk factors their risk contacts assigned.
                        entries = entries.Where(Function(c) Table(Of RiskContact).Where(Function(r) r.Individual IsNot Nothing AndAlso r.Individual.ID = c.IndividualID).
                                                    Sum(Function(r) If(r.RiskContactDetails?.Count, 0)) >= Criteria.RiskScore.Value).ToList()
                    End If
                Case "Age"
                    If Criteria.AgeInYear.HasValue OrElse Criteria.AgeInMonth.HasValue OrElse Criteria.AgeInDay.HasValue Then
                        entries = entries.Where(Function(c)
                                                    Dim person = Table(Of Individual).Find(c.IndividualID)
                                                    If person Is Nothing Then Return False
                                                    Dim oldest = person.DateOfBirth.Date.AddYears(Criteria.AgeInYear.GetValueOrDefault()).AddMonths(Criteria.AgeInMonth.GetValueOrDefault()).AddDays(Criteria.AgeInDay.GetValueOrDefault())
                                                    Return oldest >= Date.Today
                                                End Function).ToList()
                    End If
            End Select
            counts.Add(entries.Count)
        Next
        Return counts
    End Function

    ''' <summary>The stored income contact of that ID, with its income and adjunct details; Nothing when there is none.</summary>
    Public Function GetIncomeContact(IncomeContactID As Integer) As IncomeContact Implements IFamilyDataService.GetIncomeContact
        Return Table(Of IncomeContact).Find(IncomeContactID)
    End Function

    ''' <summary>Stores a family assessment contact; returns its ID.</summary>
    Public Function SaveFamilyAssessmentContact(Contact As FamilyAssessmentContact) As Integer Implements IFamilyDataService.SaveFamilyAssessmentContact
        Return Table(Of FamilyAssessmentContact).Save(Contact)
    End Function

    ''' <summary>The stored assessment contacts of that family.</summary>
    Public Function GetFamilyAssessmentContacts(FamilyID As Integer) As List(Of FamilyAssessmentContact) Implements IFamilyDataService.GetFamilyAssessmentContacts
        Return Table(Of FamilyAssessmentContact).Where(Function(c) c.Family IsNot Nothing AndAlso c.Family.ID = FamilyID)
    End Function

    ''' <summary>Stores an individual (woman or child) of a family; returns its ID.</summary>
    Public Function SaveIndividual(Individual As Individual) As Integer Implements IFamilyDataService.SaveIndividual
        ' As SaveFamily, an individual keeps or gets a participant ID (2,000,000 after its ID; not a CNDS ID), found by it from then on.
        If String.IsNullOrEmpty(Individual.ParticipantID) Then Individual.ParticipantID = Table(Of Individual).Find(Individual.ID)?.ParticipantID
        Dim id = Table(Of Individual).Save(Individual)
        If String.IsNullOrEmpty(Individual.ParticipantID) Then Individual.ParticipantID = (2000000 + id).ToString()
        IndividualIDs(Individual.ParticipantID) = id
        Return id
    End Function

    ''' <summary>The stored women with a pregnancy delivered on that date that has an outcome without a child.</summary>
    Public Function GetWomenWithUnlinkedPregnancyOutcomes(DeliveryDate As Date) As List(Of Woman) Implements IFamilyDataService.GetWomenWithUnlinkedPregnancyOutcomes
        Return Table(Of Individual).All().OfType(Of Woman)().Where(Function(w) w.Pregnancies IsNot Nothing AndAlso w.Pregnancies.Any(Function(p) p.DeliveryDate.HasValue AndAlso p.DeliveryDate.Value.Date = DeliveryDate.Date AndAlso
            p.PregnancyOutcomes IsNot Nothing AndAlso p.PregnancyOutcomes.Any(Function(o) Not o.ChildID.HasValue))).ToList()
    End Function

    ''' <summary>The stored participants (and parents/guardians) matching every criterion given; names match from their start unless exact, a date of birth within 30 days unless exact.</summary>
    Public Function SearchFamilies(IsParentOrGuardian As Boolean, IsParticipant As Boolean, IsCaretaker As Boolean, IsProxy As Boolean, FirstName As String, IsFirstNameExact As Boolean, LastName As String, IsLastNameExact As Boolean, MiddleName As String, DateOfBirth As Date?, IsDateOfBirthExact As Boolean, ParticipantID As String, WicCategory As String, TelephoneNumber As String, AliasName As String, FamilyWicID As String, SSN As String, MedicaidNumber As String, LocationID As Short, LocationEntityID As Integer, IsOnlineApplicantSearch As Boolean, EBTCardNumber As String, ShowActive As Boolean) As List(Of FamilySearch_Result) Implements IFamilyDataService.SearchFamilies
        Dim results As New List(Of FamilySearch_Result)
        ' An EBT card number finds the families it was issued to; an online applicant is a woman whose pregnancy came in online.
        Dim cardFamilies = Table(Of CardIssuance).Where(Function(c) String.Equals(c.CardNumber, If(EBTCardNumber, "").Trim())).Select(Function(c) c.FamilyID).ToList()
        Dim isOnlineApplicant = Function(Person As Individual) TypeOf Person Is Woman AndAlso DirectCast(Person, Woman).Pregnancies IsNot Nothing AndAlso
                                    DirectCast(Person, Woman).Pregnancies.Any(Function(p) p.OnlineApplicantStatusID.HasValue)
        Dim nameMatches = Function(Value As String, Wanted As String, Exact As Boolean) String.IsNullOrWhiteSpace(Wanted) OrElse
            (Value IsNot Nothing AndAlso If(Exact, String.Equals(Value.Trim(), Wanted.Trim(), StringComparison.OrdinalIgnoreCase), Value.Trim().StartsWith(Wanted.Trim(), StringComparison.OrdinalIgnoreCase)))
        Dim digits = Function(Value As String) New String(If(Value, "").Where(AddressOf Char.IsDigit).ToArray())
        Dim dateMatches = Function(Value As Date?) Not DateOfBirth.HasValue OrElse (Value.HasValue AndAlso
            If(IsDateOfBirthExact, Value.Value.Date = DateOfBirth.Value.Date, Math.Abs((Value.Value.Date - DateOfBirth.Value.Date).TotalDays) <= 30))
        Dim familyMatches = Function(Family As Family) As Boolean
                                If Family Is Nothing Then Return String.IsNullOrWhiteSpace(FamilyWicID) AndAlso String.IsNullOrWhiteSpace(TelephoneNumber) AndAlso LocationID = 0 AndAlso String.IsNullOrWhiteSpace(EBTCardNumber)
                                If Not String.IsNullOrWhiteSpace(EBTCardNumber) AndAlso Not cardFamilies.Contains(Family.ID) Then Return False
                                If Not String.IsNullOrWhiteSpace(FamilyWicID) AndAlso Family.WicId.ToString() <> FamilyWicID.Trim() Then Return False
                                If Not String.IsNullOrWhiteSpace(TelephoneNumber) AndAlso Not If(Family.Telephones, New List(Of Phone)).Any(Function(p) digits(p.Number) = digits(TelephoneNumber)) Then Return False
                                Select Case CType(LocationID, LocationContext)
                                    Case LocationContext.Clinic
                                        Return Family.ClinicID = LocationEntityID
                                    Case LocationContext.LocalAgency
                                        Dim clinic = Table(Of Clinic).Find(Family.ClinicID)
                                        Return clinic IsNot Nothing AndAlso clinic.LocalAgencyID = LocationEntityID
                                End Select
                                Return True
                            End Function
        If IsParticipant Then
            For Each person As Individual In Table(Of Individual).All()
                Dim family As Family = Table(Of Family).Find(person.FamilyID)
                If Not (nameMatches(person.FirstName, FirstName, IsFirstNameExact) AndAlso nameMatches(person.LastName, LastName, IsLastNameExact) AndAlso
                        nameMatches(person.MiddleName, MiddleName, False) AndAlso dateMatches(person.DateOfBirth) AndAlso familyMatches(family)) Then Continue For
                If Not String.IsNullOrWhiteSpace(ParticipantID) AndAlso Not String.Equals(person.ParticipantID, ParticipantID.Trim(), StringComparison.OrdinalIgnoreCase) Then Continue For
                If Not String.IsNullOrWhiteSpace(SSN) AndAlso digits(person.SSN) <> digits(SSN) Then Continue For
                If Not String.IsNullOrWhiteSpace(MedicaidNumber) AndAlso Not String.Equals(person.MedicaidNumber, MedicaidNumber.Trim(), StringComparison.OrdinalIgnoreCase) Then Continue For
                If Not String.IsNullOrWhiteSpace(AliasName) AndAlso Not (TypeOf person Is Woman AndAlso nameMatches(DirectCast(person, Woman).AliasName, AliasName, False)) Then Continue For
                If ShowActive AndAlso person.DeceasedDate.HasValue Then Continue For
                If IsOnlineApplicantSearch AndAlso Not isOnlineApplicant(person) Then Continue For
                Dim code As String = CategoryCode(person)
                If Not String.IsNullOrEmpty(WicCategory) AndAlso code <> WicCategory Then Continue For
                results.Add(New FamilySearch_Result With {.ID = person.ID, .FamilyID = person.FamilyID, .Family = Nothing, .FirstName = person.FirstName, .MiddleName = person.MiddleName,
                    .LastName = person.LastName, .WicID = If(family Is Nothing, 0, family.WicId), .WicCategory = code, .Role = "I",
                    .CanNavigateToWoman = person.IsWoman, .CanNavigateToChildOrInfant = person.IsChild, .CanNavigateToFamilyFolder = True, .IsOnlineApplicant = isOnlineApplicant(person)})
            Next
        End If
        If IsParentOrGuardian AndAlso String.IsNullOrWhiteSpace(ParticipantID) AndAlso String.IsNullOrWhiteSpace(MedicaidNumber) Then
            For Each family As Family In Table(Of Family).All().Where(Function(f) f.ParentGuardian1ID > 0)
                Dim guardian = Table(Of ParentGuardianCareTaker).Find(family.ParentGuardian1ID)
                If guardian Is Nothing OrElse Not (nameMatches(guardian.FirstName, FirstName, IsFirstNameExact) AndAlso nameMatches(guardian.LastName, LastName, IsLastNameExact) AndAlso
                        nameMatches(guardian.MiddleName, MiddleName, False) AndAlso dateMatches(guardian.DateOfBirth) AndAlso familyMatches(family)) Then Continue For
                If Not String.IsNullOrWhiteSpace(SSN) AndAlso digits(guardian.SSN) <> digits(SSN) Then Continue For
                If Not String.IsNullOrWhiteSpace(AliasName) AndAlso Not nameMatches(guardian.AliasName, AliasName, False) Then Continue For
                results.Add(New FamilySearch_Result With {.ID = guardian.ID, .FamilyID = family.ID, .FirstName = guardian.FirstName, .MiddleName = guardian.MiddleName,
                    .LastName = guardian.LastName, .WicID = family.WicId, .WicCategory = String.Empty, .Role = "P", .CanNavigateToFamilyFolder = True})
            Next
        End If
        ' Caretakers and proxies are found through the families they act for, as the family's people ("P").
        If (IsCaretaker OrElse IsProxy) AndAlso String.IsNullOrWhiteSpace(ParticipantID) AndAlso String.IsNullOrWhiteSpace(MedicaidNumber) Then
            For Each family As Family In Table(Of Family).All()
                Dim people As New List(Of Tuple(Of Integer, String, String, String, Date?))
                If IsCaretaker AndAlso family.CareTaker IsNot Nothing Then people.Add(New Tuple(Of Integer, String, String, String, Date?)(family.CareTaker.ID, family.CareTaker.FirstName, family.CareTaker.MiddleName, family.CareTaker.LastName, family.CareTaker.DateOfBirth))
                If IsProxy Then
                    For Each proxy In {family.Proxy1, family.Proxy2}.Where(Function(p) p IsNot Nothing)
                        people.Add(New Tuple(Of Integer, String, String, String, Date?)(proxy.ID, proxy.FirstName, proxy.MiddleName, proxy.LastName, proxy.DateOfBirth))
                    Next
                End If
                For Each person In people.Where(Function(p) nameMatches(p.Item2, FirstName, IsFirstNameExact) AndAlso nameMatches(p.Item4, LastName, IsLastNameExact) AndAlso
                                                            nameMatches(p.Item3, MiddleName, False) AndAlso dateMatches(p.Item5) AndAlso familyMatches(family))
                    results.Add(New FamilySearch_Result With {.ID = person.Item1, .FamilyID = family.ID, .FirstName = person.Item2, .MiddleName = person.Item3,
                        .LastName = person.Item4, .WicID = family.WicId, .WicCategory = String.Empty, .Role = "P", .CanNavigateToFamilyFolder = True})
                Next
            Next
        End If
        Return results
    End Function

    ''' <summary>The FNS participant category code of an individual: P, B, N (women), I (infants), C (children).</summary>
    Private Shared Function CategoryCode(Person As Individual) As String
        Dim category As WicCategory? = Nothing
        If TypeOf Person Is Woman Then category = DirectCast(Person, Woman).WicCategory
        If TypeOf Person Is Child Then category = DirectCast(Person, Child).WicCategory
        If Not category.HasValue OrElse category.Value = WicCategory.None Then Return String.Empty
        Select Case category.Value
            Case WicCategory.Pregnant
                Return "P"
            Case WicCategory.Breastfeeding, WicCategory.BreastfeedingPostpartum, WicCategory.PostpartumOrBreastfeeding
                Return "B"
            Case WicCategory.NonBreastfeeding, WicCategory.Postpartum, WicCategory.NonNursingPostpartum
                Return "N"
            Case WicCategory.Infant, WicCategory.BirthInfant
                Return "I"
            Case Else
                Return "C"
        End Select
    End Function

    ''' <summary>Stores a decision that two participants are not the same person; returns its ID.</summary>
    Public Function SaveDisassociateParticipant(Disassociation As DisassociateParticipant) As Integer Implements IFamilyDataService.SaveDisassociateParticipant
        Return Table(Of DisassociateParticipant).Save(Disassociation)
    End Function

    Public Function TransferFamilyClinic(FamilyID As Integer, FromClinicID As Integer, ToClinicID As Integer, CommentThreadID As Integer?) As Boolean Implements IFamilyDataService.TransferFamilyClinic
        Dim family = Table(Of Family).Find(FamilyID)
        Dim receiving = Table(Of Clinic).Find(ToClinicID)
        If family Is Nothing OrElse receiving Is Nothing OrElse family.ClinicID <> FromClinicID Then Return False
        family.ClinicID = ToClinicID
        LinkClinic(family)
        Table(Of Family).Save(family)
        Return True
    End Function

    ' The CNDS person registry: the persons kept in the store, each under a CNDS ID of nine digits
    ' and a check letter made from its record ID.

    Public Function UpdatePersonInCnds(Person As CndsPerson) As CreateCndsPersonResponse Implements IFamilyDataService.UpdatePersonInCnds
        Dim kept = Table(Of CndsPerson).Where(Function(p) String.Equals(p.ParticipantId, Person.ParticipantId, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
        If kept Is Nothing Then
            Return New CreateCndsPersonResponse With {.IsSuccess = False, .Message = "The registry holds no person with CNDS ID " & Person.ParticipantId & "."}
        End If
        Person.ID = kept.ID
        Table(Of CndsPerson).Save(Person)
        Return New CreateCndsPersonResponse With {.IsSuccess = True, .CreatedPerson = Person}
    End Function

    Public Function SearchDualParticipations(LocalAgencyID As Integer) As List(Of DualParticipationMatch) Implements IFamilyDataService.SearchDualParticipations
        Dim rows = DualParticipationRows()
        Dim disassociated = Table(Of DisassociateParticipant).All()
        Dim result As New List(Of DualParticipationMatch)
        For i = 0 To rows.Count - 1
            For j = i + 1 To rows.Count - 1
                Dim a = rows(i)
                Dim b = rows(j)
                If a.IndividualID = b.IndividualID OrElse Not String.Equals(a.ParticipantName, b.ParticipantName, StringComparison.OrdinalIgnoreCase) OrElse a.DateofBirth <> b.DateofBirth Then Continue For
                If LocalAgencyID > 0 AndAlso a.LocalAgencyID <> LocalAgencyID AndAlso b.LocalAgencyID <> LocalAgencyID Then Continue For
                If disassociated.Any(Function(d) (d.IndividualID = a.IndividualID AndAlso (d.DisassociateIndividualID.GetValueOrDefault() = b.IndividualID OrElse d.DisassociateOtherStateParticipantID.GetValueOrDefault() = b.IndividualID)) OrElse
                                         (d.IndividualID = b.IndividualID AndAlso (d.DisassociateIndividualID.GetValueOrDefault() = a.IndividualID OrElse d.DisassociateOtherStateParticipantID.GetValueOrDefault() = a.IndividualID))) Then Continue For
                Dim overlap = a.CertificationStartDate.HasValue AndAlso a.CertificationEndDate.HasValue AndAlso b.CertificationStartDate.HasValue AndAlso b.CertificationEndDate.HasValue AndAlso
                              a.CertificationStartDate.Value <= b.CertificationEndDate.Value AndAlso b.CertificationStartDate.Value <= a.CertificationEndDate.Value
                result.Add(New DualParticipationMatch With {.Participant1 = a, .Participant2 = b, .IsDualParticipation = overlap})
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' A row for each stored individual: the name, birth date, family, clinic and local agency, and the
    ''' latest certification (its period and WIC category, by the one letter of its code that the screens keep).
    ''' </summary>
    Private Shared Function DualParticipationRows() As List(Of DualParticipationDetail)
        Return Table(Of Individual).All().Select(Function(person)
            Dim family = Table(Of Family).Find(person.FamilyID)
            Dim clinic = If(family Is Nothing, Nothing, Table(Of Clinic).Find(family.ClinicID))
            Dim agency = If(clinic Is Nothing, Nothing, Table(Of LocalAgency).Find(clinic.LocalAgencyID))
            Dim guardian = If(family Is Nothing, Nothing, If(family.ParentGuardian1, Table(Of ParentGuardianCareTaker).Find(family.ParentGuardian1ID)))
            Dim latest = Table(Of Certification).Where(Function(c) c.IndividualID = person.ID).OrderByDescending(Function(c) c.StartDate).FirstOrDefault()
            Return New DualParticipationDetail With {
                .IndividualID = person.ID, .ParticipantID = person.ParticipantID, .ParticipantName = person.FullName,
                .DateofBirth = person.DateOfBirth.ToString("yyyy-MM-dd"), .Gender = If(TypeOf person Is Child, DirectCast(person, Child).Gender.ToString(), If(TypeOf person Is Woman, "Female", Nothing)),
                .FamilyWicID = person.FamilyID, .ParentGuardianName = If(guardian Is Nothing, Nothing, guardian.FullName),
                .ClinicAlternateID = If(clinic Is Nothing, 0, clinic.AlternateId), .ClinicName = If(clinic Is Nothing, Nothing, clinic.ClinicName),
                .LocalAgencyID = If(clinic Is Nothing, 0, clinic.LocalAgencyID), .LocalAgencyName = If(agency Is Nothing, Nothing, agency.LocalAgencyName),
                .CertificationStartDate = If(latest Is Nothing, CType(Nothing, Date?), latest.StartDate), .CertificationEndDate = If(latest Is Nothing, CType(Nothing, Date?), latest.EndDate),
                .WICCategory = If(latest Is Nothing, Nothing, If(latest.WicCategory, LookupTable(Of Lookup.WICCategory).Find(latest.ctWICCategoryID))?.CategoryCode?.Substring(0, 1))}
        End Function).ToList()
    End Function

    Public Function GetRedeemedFoodCostsByFamily(FamilyID As Integer, IndividualIDs As List(Of Integer)) As Decimal Implements IFamilyDataService.GetRedeemedFoodCostsByFamily
        Return Table(Of FoodInstrument).Where(Function(f) f.FamilyID.GetValueOrDefault() = FamilyID AndAlso f.PaidAmount.GetValueOrDefault() <> 0D).Sum(Function(f) f.PaidAmount)
    End Function

End Class
