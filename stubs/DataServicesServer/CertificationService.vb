''' <summary>
''' Stand-in for the certification service's PC study steps: making the data file is recorded in the
''' store, and sending succeeds only while a made file is still unsent. Risk codes and factors,
''' signatures and certifications are kept in the store, and data corrections change them there.
''' </summary>
Public Class CertificationService
    Implements ICertificationDataService

    Public Function ProcessParticipantAndProgramCharacteristicsStudyFile() As Boolean Implements ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFile
        Return StudyFiles.TryAdd(Date.Now, False)
    End Function

    Public Function ProcessParticipantAndProgramCharacteristicsStudyFTP() As Boolean Implements ICertificationDataService.ProcessParticipantAndProgramCharacteristicsStudyFTP
        For Each made As Date In StudyFiles.Where(Function(f) Not f.Value).Select(Function(f) f.Key).ToList()
            If StudyFiles.TryUpdate(made, True, False) Then Return True
        Next
        Return False
    End Function

    Public Function GetRiskCodes() As List(Of RiskCode) Implements ICertificationDataService.GetRiskCodes
        Return Table(Of RiskCode).All()
    End Function

    Public Function GetRiskFactors() As List(Of RiskFactor) Implements ICertificationDataService.GetRiskFactors
        Return Table(Of RiskFactor).All()
    End Function

    Public Function GetSignaturebyId(ID As Integer) As Signature Implements ICertificationDataService.GetSignaturebyId
        Return Table(Of Signature).Find(ID)
    End Function

    Public Function GetTemporaryCertificationsByClinicID(ClinicID As Integer, ByRef BloodworkDueDetails As List(Of BloodworkDueDetail)) As List(Of Certification) Implements ICertificationDataService.GetTemporaryCertificationsByClinicID
        Dim families As New HashSet(Of Integer)(Table(Of Family).Where(Function(f) f.ClinicID = ClinicID).Select(Function(f) f.ID))
        Dim certifications = Table(Of Certification).Where(Function(c) c.TemporaryEndDate.HasValue AndAlso c.Individual IsNot Nothing AndAlso families.Contains(c.Individual.FamilyID))
        Dim certificationIDs As New HashSet(Of Integer)(certifications.Select(Function(c) c.ID))
        BloodworkDueDetails = Table(Of BloodworkDueDetail).Where(Function(d) certificationIDs.Contains(d.CertificationID))
        Return certifications
    End Function

    ''' <summary>
    ''' Makes the data correction the alert names: a certification's end date, a date of birth, a pregnancy's
    ''' estimated delivery date, an applicant's category or a child's gender; or deletes a pregnancy or a participation.
    ''' </summary>
    Public Function UpdateDataItem(Request As UpdateDataItemRequest) As UpdateDataItemResponse Implements ICertificationDataService.UpdateDataItem
        Dim alert = CType(Request.SystemAlertID, SystemAlert)
        Select Case alert
            Case SystemAlert.UpdateCertificationEndDate
                Return Apply(Of Certification)(Request.CertificationID, Sub(c) c.EndDate = Request.Date1Value, "Certification end date changed to " & Request.Date1Value.ToShortDateString() & ".",
                                               Request.IndividualID, Function(c) c.EndDate.ToShortDateString(), Request.Date1Value.ToShortDateString())
            Case SystemAlert.UpdateCustomerDOB
                Return Apply(Of Individual)(Request.IndividualID, Sub(i) i.DateOfBirth = Request.Date1Value, "Date of birth changed to " & Request.Date1Value.ToShortDateString() & ".",
                                            Request.IndividualID, Function(i) i.DateOfBirth.ToShortDateString(), Request.Date1Value.ToShortDateString())
            Case SystemAlert.UpdatePregnancyHistory
                Return Apply(Of Pregnancy)(Request.PregnancyID, Sub(p) Table(Of Pregnancy).Remove(p.ID), "Pregnancy deleted.")
            Case SystemAlert.ChangeEstimatedDeliveryDate
                Return Apply(Of Pregnancy)(Request.PregnancyID, Sub(p) p.LatestEDD = Request.Date1Value.ToString("MM/dd/yyyy"), "Estimated delivery date changed to " & Request.Date1Value.ToShortDateString() & ".")
            Case SystemAlert.DeleteParticipation
                Return Apply(Of Participation)(Request.ParticipationID, Sub(p) p.IsDeleted = True, "Participation deleted.")
            Case SystemAlert.UpdateApplicantCategory
                ' String1Value is the category's code, the WicCategory name.
                Return Apply(Of Application)(Request.ApplicationID, Sub(a) a.WICCategoryID = CInt([Enum].Parse(GetType(WicCategory), Request.String1Value)), "Category changed to " & Request.String1Value & ".")
            Case SystemAlert.GenderChangeExecuted
                ' String1Value is the gender code, "M" or "F".
                Return Apply(Of Individual)(Request.IndividualID, Sub(i) CType(i, Child).GenderValue = Request.String1Value, "Gender changed to " & Request.String1Value & ".")
            Case Else
                Throw New FaultException("Unknown data correction " & Request.SystemAlertID & ".")
        End Select
    End Function

    ''' <summary>Makes the change to the stored record of that ID, keeping an audit row of the value before and after (when Before is given); fails when there is none.</summary>
    Private Shared Function Apply(Of T As ModelBase)(ID As Integer, Change As Action(Of T), Done As String, Optional IndividualID As Integer = 0, Optional Before As Func(Of T, String) = Nothing, Optional After As String = Nothing) As UpdateDataItemResponse
        Dim row As T = Table(Of T).Find(ID)
        If row IsNot Nothing Then
            Dim audit As UpdateDataItemAudit = If(Before Is Nothing, Nothing, New UpdateDataItemAudit With {.IndividualID = IndividualID, .ValueBeforeChange = Before(row), .ValueAfterChange = After, .CreatedDate = Date.Now})
            Change(row)
            If audit IsNot Nothing Then Table(Of UpdateDataItemAudit).Save(audit)
        End If
        Return New UpdateDataItemResponse With {.Success = row IsNot Nothing, .Messages = {If(row Is Nothing, "No " & GetType(T).Name & " " & ID & " found.", Done)}.ToList()}
    End Function

    ' Certifications and their terminations
    Public Function GetCertification(ID As Integer) As Certification Implements ICertificationDataService.GetCertification
        Return Table(Of Certification).Find(ID)
    End Function

    Public Function GetCertificationsByIndividualID(IndividualID As Integer) As List(Of Certification) Implements ICertificationDataService.GetCertificationsByIndividualID
        Return Table(Of Certification).Where(Function(c) c.IndividualID = IndividualID)
    End Function

    Public Function SaveCertification(Certification As Certification) As Integer Implements ICertificationDataService.SaveCertification
        Return Table(Of Certification).Save(Certification)
    End Function

    Public Function GetCertificationTermination(CertificationID As Integer) As CertificationTermination Implements ICertificationDataService.GetCertificationTermination
        Return Table(Of CertificationTermination).Where(Function(t) t.CertificationID = CertificationID).LastOrDefault()
    End Function

    Public Function SaveCertificationTermination(Termination As CertificationTermination) As Integer Implements ICertificationDataService.SaveCertificationTermination
        Return Table(Of CertificationTermination).Save(Termination)
    End Function

    ' ID card issuances
    Public Function GetCardIssuances(FamilyID As Integer?, FosterIndividualID As Integer?) As List(Of CardIssuance) Implements ICertificationDataService.GetCardIssuances
        If FosterIndividualID.HasValue Then Return Table(Of CardIssuance).Where(Function(c) c.FosterIndividualID.GetValueOrDefault() = FosterIndividualID.Value)
        Return Table(Of CardIssuance).Where(Function(c) c.FamilyID = FamilyID.GetValueOrDefault() AndAlso Not c.FosterIndividualID.HasValue)
    End Function

    Public Function SaveCardIssuance(CardIssuance As CardIssuance) As Integer Implements ICertificationDataService.SaveCardIssuance
        Return Table(Of CardIssuance).Save(CardIssuance)
    End Function

    Public Function GetCardDeactivations(FamilyID As Integer?, FosterIndividualID As Integer?) As List(Of CardDeactivation) Implements ICertificationDataService.GetCardDeactivations
        If FosterIndividualID.HasValue Then Return Table(Of CardDeactivation).Where(Function(d) d.CardIssuance IsNot Nothing AndAlso d.CardIssuance.FosterIndividualID.GetValueOrDefault() = FosterIndividualID.Value)
        Return Table(Of CardDeactivation).Where(Function(d) d.FamilyID = FamilyID.GetValueOrDefault() AndAlso (d.CardIssuance Is Nothing OrElse Not d.CardIssuance.FosterIndividualID.HasValue))
    End Function

    Public Function SaveCardDeactivation(CardDeactivation As CardDeactivation) As Integer Implements ICertificationDataService.SaveCardDeactivation
        Return Table(Of CardDeactivation).Save(CardDeactivation)
    End Function

    ' Food-benefit and M-O operations
    Public Function GetMedicalDocumentation(ActivityId As Integer) As MedicalDocumentation Implements ICertificationDataService.GetMedicalDocumentation
        Return Table(Of MedicalDocumentation).Find(ActivityId)
    End Function

    ' Appointments, clinic hours and calendar operations
    Public Function SaveRiskContact(Contact As RiskContact) As Integer Implements ICertificationDataService.SaveRiskContact
        Dim id As Integer = Table(Of RiskContact).Save(Contact)
        If Contact.RiskContactDetails IsNot Nothing Then Contact.RiskContactDetails.ForEach(Sub(d) Table(Of RiskContactDetail).Save(d))
        Return id
    End Function

    ' Each contact with the certification it belongs to: the latest one of the individual started
    ' on or before the contact date, else the first one after it; with none, the contact date twice
    ' and the individual's own WIC category.
    Public Function GetRiskContactHistory(IndividualID As Integer) As List(Of Tuple(Of RiskContact, Date, Date, Integer)) Implements ICertificationDataService.GetRiskContactHistory
        Dim certifications = Table(Of Certification).Where(Function(c) c.IndividualID = IndividualID OrElse (c.Individual IsNot Nothing AndAlso c.Individual.ID = IndividualID)).OrderBy(Function(c) c.StartDate).ToList()
        Dim result As New List(Of Tuple(Of RiskContact, Date, Date, Integer))
        For Each contact In Table(Of RiskContact).Where(Function(r) r.Individual IsNot Nothing AndAlso r.Individual.ID = IndividualID).OrderBy(Function(r) r.ContactDate)
            Dim certification = If(certifications.LastOrDefault(Function(c) c.StartDate <= contact.ContactDate), certifications.FirstOrDefault())
            If certification IsNot Nothing Then
                result.Add(Tuple.Create(contact, certification.StartDate, certification.EndDate, certification.ctWICCategoryID))
            Else
                Dim categoryID As Integer = If(TypeOf contact.Individual Is Woman OrElse TypeOf contact.Individual Is Child, CInt(contact.Individual.GetWICCategory()), 0)
                result.Add(Tuple.Create(contact, contact.ContactDate, contact.ContactDate, categoryID))
            End If
        Next
        Return result
    End Function

    Public Function GetBreastPumpIssuanceContacts(IndividualID As Integer) As List(Of BreastPumpIssuanceContact) Implements ICertificationDataService.GetBreastPumpIssuanceContacts
        ' Each with its inventory transaction (and the transaction's item and type), as the return and follow-up screens read it.
        Dim contacts = Table(Of BreastPumpIssuanceContact).Where(Function(c) c.IndividualID = IndividualID)
        For Each contact In contacts.Where(Function(c) c.InventoryTransactionID <> 0)
            Dim transaction = Table(Of InventoryTransaction).Find(contact.InventoryTransactionID)
            If transaction IsNot Nothing Then contact.InventoryTransaction = New InventoryService().GetInventoryTransactionByItemID(transaction.ItemID).First(Function(t) t.ID = transaction.ID)
        Next
        Return contacts
    End Function

    Public Function SaveBreastPumpIssuanceContact(Contact As BreastPumpIssuanceContact) As Integer Implements ICertificationDataService.SaveBreastPumpIssuanceContact
        Return Table(Of BreastPumpIssuanceContact).Save(Contact)
    End Function

    Public Function GetBreastPumpIssuanceQuestions() As List(Of BreastPumpIssuanceQuestion) Implements ICertificationDataService.GetBreastPumpIssuanceQuestions
        Return Table(Of BreastPumpIssuanceQuestion).All()
    End Function

    Public Function GetActiveCertificationDetails(IndividualID As Integer) As CertificationDetail Implements ICertificationDataService.GetActiveCertificationDetails
        Dim cert = Table(Of Certification).Where(Function(c) c.Individual IsNot Nothing AndAlso c.Individual.ID = IndividualID AndAlso
                                                      c.StartDate <= Date.Today AndAlso c.EndDate >= Date.Today).LastOrDefault()
        If cert Is Nothing Then Return Nothing
        Return New CertificationDetail With {.ID = cert.ID, .StartDate = cert.StartDate, .EndDate = cert.EndDate, .IsHighRisk = cert.IsHighRisk,
                                             .PriorityLevelID = cert.ctPriorityLevelID, .WICCategoryID = cert.ctWICCategoryID}
    End Function

    Public Function SaveApplication(Application As Application) As Application Implements ICertificationDataService.SaveApplication
        If Application.DietaryContact IsNot Nothing Then Application.DietaryContactID = Table(Of DietaryContact).Save(Application.DietaryContact)
        If Application.RiskContact IsNot Nothing Then Application.RiskContactID = Table(Of RiskContact).Save(Application.RiskContact)
        ' A woman's contact is kept in the table her measurements are read from (GetWomanAnthropometricContacts), once.
        If TypeOf Application.AnthropometricContact Is WomanAnthropometricContact Then
            Application.AnthropometricContactID = Table(Of WomanAnthropometricContact).Save(CType(Application.AnthropometricContact, WomanAnthropometricContact))
        ElseIf Application.AnthropometricContact IsNot Nothing Then
            Application.AnthropometricContactID = Table(Of AnthropometricContact).Save(Application.AnthropometricContact)
        End If
        Table(Of Application).Save(Application)
        Return Application
    End Function

    Public Function GetStudyAssessmentAnswers() As List(Of AssessmentAnswer) Implements ICertificationDataService.GetStudyAssessmentAnswers
        Return StudyAnswers.Values.OrderBy(Function(a) a.AssessmentQuestionID).ToList()
    End Function

    Public Function SaveStudyAssessmentAnswers(Answers As List(Of AssessmentAnswer)) As Boolean Implements ICertificationDataService.SaveStudyAssessmentAnswers
        For Each answer In Answers
            StudyAnswers(answer.AssessmentQuestionID) = answer
        Next
        Return True
    End Function

    Public Function GetBreastFeedingContacts(IndividualID As Integer, IsWoman As Boolean) As List(Of BreastFeedingContact) Implements ICertificationDataService.GetBreastFeedingContacts
        Return Table(Of BreastFeedingContact).Where(Function(c) If(IsWoman, c.IndividualID = IndividualID, c.ChildID.Equals(IndividualID)))
    End Function

    Public Function GetAdjunctProgram(ID As Integer) As AdjunctProgram Implements ICertificationDataService.GetAdjunctProgram
        Return Table(Of AdjunctProgram).Find(ID)
    End Function

    Public Sub SaveBreastPumpIssuanceQuestions(Questions As List(Of BreastPumpIssuanceQuestion), DeletedAnswerIDs As List(Of Integer)) Implements ICertificationDataService.SaveBreastPumpIssuanceQuestions
        For Each question In Questions
            If question.BreastPumpIssuanceQuestionAnswers IsNot Nothing Then
                For Each answer In question.BreastPumpIssuanceQuestionAnswers.Where(Function(a) DeletedAnswerIDs.Contains(a.ID)).ToList()
                    question.BreastPumpIssuanceQuestionAnswers.Remove(answer)
                Next
            End If
            Table(Of BreastPumpIssuanceQuestion).Save(question)
        Next
    End Sub

    Public Function GetApplicationByIndividualID(IndividualID As Integer) As Application Implements ICertificationDataService.GetApplicationByIndividualID
        Return LinkApplication(IndividualID)
    End Function

    Public Function GetCertificationReportsByClinicIDList(Month As Integer, Year As Integer, ClinicIDs As List(Of Integer)) As List(Of CertificationReport) Implements ICertificationDataService.GetCertificationReportsByClinicIDList
        Return Table(Of CertificationReport).Where(Function(r) r.Month = Month AndAlso r.Year = Year AndAlso ClinicIDs.Contains(r.ClinicID))
    End Function

    Public Function SaveImmunizationContact(Contact As ImmunizationContact, ApplicationID As Integer) As Integer Implements ICertificationDataService.SaveImmunizationContact
        Dim id As Integer = Table(Of ImmunizationContact).Save(Contact)
        Dim stored = Table(Of Application).Find(ApplicationID)
        If stored IsNot Nothing Then
            stored.ImmunizationContactID = id
            Table(Of Application).Save(stored)
        End If
        Return id
    End Function

    Public Function SaveSignature(Signature As Signature) As Integer Implements ICertificationDataService.SaveSignature
        Return Table(Of Signature).Save(Signature)
    End Function

    ''' <summary>
    ''' The external program's enrolment is the adjunct details saved for the individual in a
    ''' program of that name: enrolled when one holds the identifier asked about, unknown when
    ''' only others are held, not enrolled when none is.
    ''' </summary>
    Public Function VerifyExternalAdjunctProgramParticipation(Criteria As AdjunctProgramVerificationCriteria) As AdjunctProgramVerificationResponse Implements ICertificationDataService.VerifyExternalAdjunctProgramParticipation
        Dim held = Table(Of AdjunctDetail).Where(Function(d) d.IndividualID = Criteria.IndividualId AndAlso
                                                 String.Equals(If(d.AdjunctProgram?.ProgramName, Table(Of AdjunctProgram).Find(d.AdjunctProgramID)?.ProgramName), Criteria.ProgramName, StringComparison.OrdinalIgnoreCase))
        If held.Any(Function(d) String.Equals(d.ExternalProgramIdentifier, Criteria.ProgramID, StringComparison.OrdinalIgnoreCase)) Then
            Return New AdjunctProgramVerificationResponse With {.Result = 1}
        ElseIf held.Any() Then
            Return New AdjunctProgramVerificationResponse With {.Result = 0, .Description = "The program identifier does not match the one the program holds for this person."}
        End If
        Return New AdjunctProgramVerificationResponse With {.Result = 2}
    End Function

    ''' <summary>True when a card of that number and card type association was already issued.</summary>
    Public Function IsCardNumberAlreadyUsed(CardNumber As String, CardTypeAssociationID As Integer) As Boolean Implements ICertificationDataService.IsCardNumberAlreadyUsed
        Return Table(Of CardIssuance).Where(Function(c) c.CardTypeAssociationID = CardTypeAssociationID AndAlso String.Equals(c.CardNumber, CardNumber, StringComparison.OrdinalIgnoreCase)).Any()
    End Function

    ''' <summary>Stores a woman's height and weight contact; returns its ID.</summary>
    Public Function SaveWomanAnthropometricContact(Contact As WomanAnthropometricContact) As Integer Implements ICertificationDataService.SaveWomanAnthropometricContact
        Return Table(Of WomanAnthropometricContact).Save(Contact)
    End Function

    ''' <summary>The stored height and weight contacts of that woman.</summary>
    Public Function GetWomanAnthropometricContacts(IndividualID As Integer) As List(Of WomanAnthropometricContact) Implements ICertificationDataService.GetWomanAnthropometricContacts
        Return Table(Of WomanAnthropometricContact).Where(Function(c) c.IndividualID = IndividualID)
    End Function

    ''' <summary>
    ''' Deletes the woman's height and weight contact of that ID; the applications that held it no longer do,
    ''' as the database's foreign key sets their reference to null.
    ''' </summary>
    Public Sub DeleteWomanAnthropometricContact(ID As Integer) Implements ICertificationDataService.DeleteWomanAnthropometricContact
        Table(Of WomanAnthropometricContact).Remove(ID)
        ' A child's contact is kept in another table under its own IDs, so only a woman's is matched.
        For Each holder In Table(Of Application).Where(Function(a) a.AnthropometricContactID = ID AndAlso TypeOf a.AnthropometricContact Is WomanAnthropometricContact)
            holder.AnthropometricContactID = 0
            holder.AnthropometricContact = Nothing
        Next
    End Sub

    ''' <summary>Sets the weight at delivery (grams) of the stored pregnancy; False when there is none.</summary>
    Public Function UpdatePregnancyWeightAtDelivery(PregnancyID As Integer, WeightInGrams As Decimal) As Boolean Implements ICertificationDataService.UpdatePregnancyWeightAtDelivery
        Dim stored = Table(Of Pregnancy).Find(PregnancyID)
        If stored Is Nothing Then Return False
        stored.WeightAtDelivery = New Weight(MeasurementType.Metric, 0D, WeightInGrams)
        Table(Of Pregnancy).Save(stored)
        Return True
    End Function

    ''' <summary>The stored height and weight contacts of that child (saved with the applications).</summary>
    Public Function GetChildAnthropometricContacts(ChildID As Integer) As List(Of ChildAnthropometricContact) Implements ICertificationDataService.GetChildAnthropometricContacts
        Return Table(Of AnthropometricContact).All().OfType(Of ChildAnthropometricContact)().Where(Function(c) c.ChildID = ChildID).ToList()
    End Function

    ''' <summary>Every stored adjunct program.</summary>
    Public Function GetAdjunctPrograms() As List(Of AdjunctProgram) Implements ICertificationDataService.GetAdjunctPrograms
        Return Table(Of AdjunctProgram).All()
    End Function

    ''' <summary>The expected dates of delivery recorded for that pregnancy.</summary>
    Public Function GetEDDHistory(PregnancyID As Integer) As List(Of EDDHistory) Implements ICertificationDataService.GetEDDHistory
        Return Table(Of EDDHistory).Where(Function(h) h.PregnancyID = PregnancyID)
    End Function

    Public Function GetCertificationSignatureByID(ID As Integer) As CertificationSignature Implements ICertificationDataService.GetCertificationSignatureByID
        Return Table(Of CertificationSignature).Find(ID)
    End Function

    Public Function GetUpdateDataItemAuditByID(ID As Integer) As UpdateDataItemAudit Implements ICertificationDataService.GetUpdateDataItemAuditByID
        Return Table(Of UpdateDataItemAudit).Find(ID)
    End Function

    ' The immunization registry: the immunizations recorded in it, kept here.
    Private Shared ReadOnly ImmunizationRegistry As New System.Collections.Concurrent.ConcurrentQueue(Of ImmunizationHistoryItem)

    Public Function CheckImmunizationStatus(IndividualID As Integer, UserName As String, ClinicID As Integer) As Tuple(Of String, String) Implements ICertificationDataService.CheckImmunizationStatus
        Return Tuple.Create(If(ImmunizationRegistry.Any(Function(i) i.IndividualID = IndividualID), "Y", "N"), CType(Nothing, String))
    End Function

    Public Function GetImmunizationHistory(IndividualID As Integer, UserName As String, ClinicID As Integer) As List(Of ImmunizationHistoryItem) Implements ICertificationDataService.GetImmunizationHistory
        Return ImmunizationRegistry.Where(Function(i) i.IndividualID = IndividualID).OrderByDescending(Function(i) i.StartDateAndTime).ToList()
    End Function

    Public Sub AddImmunizationHistoryItem(Item As ImmunizationHistoryItem) Implements ICertificationDataService.AddImmunizationHistoryItem
        ImmunizationRegistry.Enqueue(Item)
    End Sub

End Class
