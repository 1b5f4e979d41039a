<Collection("DataServices")>
Public Class ParticipantsAreaTests

    Private ReadOnly m_Client As ParticipantsAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of ParticipantsAreaClient)()
    End Sub

    <Fact>
    Public Sub IssuedIDCardNumberCountsAsUsedOnlyForIDCards()
        Assert.Equal({True, False, False}, m_Client.CardNumberUsed("6019440000000017"))
    End Sub

    <Fact>
    Public Sub ReplacedIDCardKeepsItsDeactivationReason()
        Assert.Equal(2002, m_Client.DeactivateIDCardFor("6019440000000025", FamilyID:=8003, ReasonID:=2002))
    End Sub

    <Fact>
    Public Sub SubmittedCarePlanStatementsAreListedForTheirFamilyOnly()
        Assert.Equal({"Eats well", "Needs iron"}, m_Client.SubmitStatements(8101, 8102, "Eats well", "Needs iron"))
    End Sub

    <Fact>
    Public Sub SavedWomanMeasurementsListLatestFirstInTheUnitsEntered()
        Dim history = m_Client.SaveMeasurements()
        Assert.Equal({"2026-03-01 150 lb 4 oz", "2026-01-15 140 lb 0 oz"}, history)
    End Sub

    <Fact>
    Public Sub DeletedWomanMeasurementLeavesTheHistory()
        Assert.Equal({2, 1}, m_Client.DeleteMeasurement())
    End Sub

    <Fact>
    Public Sub PregnancyTakesTheWomansLatestMeasuredHeight()
        Assert.Equal(165D, m_Client.LatestHeightCentimeters())
    End Sub

    <Fact>
    Public Sub CertificationStatusIsResetFromTheStoredCertifications()
        Assert.Equal({"Certified", "2026-01-01", "Expired"}, m_Client.ResetStatus())
    End Sub

    <Fact>
    Public Sub HeaderDetailsShowTheLatestCertificationAndActiveLinks()
        Assert.Equal({"Certified", "2026-01-01", "1"}, m_Client.HeaderDetails())
    End Sub

    <Fact>
    Public Sub CertificationHistoryListsLatestStartFirst()
        Assert.Equal({"2025-06-01", "2024-06-01"}, m_Client.CertificationHistoryStarts())
    End Sub

    <Fact>
    Public Sub EditedWomanIsStoredAndReadBack()
        Assert.Equal("Rosa Diaz 3", m_Client.UpdateWoman())
    End Sub

    <Fact>
    Public Sub ChildMeasurementsSavedWithApplicationsFormTheHistoryWithGains()
        Assert.Equal({"3000 0", "4500 1500"}, m_Client.ChildHistory())
    End Sub

    <Fact>
    Public Sub OnlyOutcomesOfMultipleBirthsGiveChildrenOfMultiples()
        Assert.Equal({9302, 9303}, m_Client.ChildrenOfMultiples())
    End Sub

    <Fact>
    Public Sub FamilyAssessmentContactsAreListedLatestFirst()
        Assert.Equal({"True", "False"}, m_Client.FamilyAssessments())
    End Sub

    <Fact>
    Public Sub SavedNutritionEducationTopicKeepsItsTypeMethodAndProvider()
        Assert.Equal("Breastfeeding basics|Nutrition Education|1|Learn WIC", m_Client.SaveTopic())
    End Sub

    <Fact>
    Public Sub SavedNutritionEducationProviderIsListed()
        Assert.True(m_Client.SaveProvider("Learn More Online"))
    End Sub

    <Fact>
    Public Sub RefusedNutritionEducationContactsAreStoredWithTheirRefusals()
        Assert.Equal({"Busy", "Busy"}, m_Client.SaveRefusals())
    End Sub

    <Fact>
    Public Sub ParticipantSearchMatchesNamesFromTheirStartUnlessExact()
        Assert.Equal({"Anabel|Ana", "Ana"}, m_Client.SearchParticipants())
    End Sub

    <Fact>
    Public Sub ScannedDocumentsOfAWomanComeFromHerPregnanciesAndTheFamilyIncome()
        Assert.Equal({"ProofOfPregnancy Ultrasound"}, m_Client.WomanScannedDocuments())
    End Sub

    <Fact>
    Public Sub DisassociatedParticipantsAreStored()
        Assert.True(m_Client.Disassociate() > 0)
    End Sub

    <Fact>
    Public Sub ReloadedApplicationIsTheOneLastStored()
        Assert.Equal(4, m_Client.ReloadApplication())
    End Sub

    <Fact>
    Public Sub RiskContactHistoryCarriesTheCertificationItBelongsTo()
        Assert.Equal("2026-01-01 2026-12-31 2", m_Client.RiskContactCertification())
    End Sub

    <Fact>
    Public Sub WomanCertifiedOnThePresumptiveRiskFactorWasPresumptivelyCertified()
        Assert.Equal({True, False}, m_Client.PresumptivelyCertified())
    End Sub

    <Fact>
    Public Sub UpdatedPersonIsWhatTheCndsRegistryLooksUp()
        Assert.Equal("Marisol", m_Client.UpdateCndsPerson())
    End Sub

    <Fact>
    Public Sub ImmunizationRegistryAnswersFromItsRecords()
        Assert.Equal({"Y", "N", "1"}, m_Client.ImmunizationStatus())
    End Sub

    <Fact>
    Public Sub IndividualDataSentToPhalconIsKept()
        Assert.Equal(0, m_Client.SendToPhalcon())
    End Sub

    <Fact>
    Public Sub ExpiredApplicantsFamilyAccountGoesNotCertified()
        Assert.Equal({"True", "2"}, m_Client.InactivateEBA())
    End Sub

    <Fact>
    Public Sub MedianWeightAtBirthIsTheFiftiethPercentile()
        Assert.Equal(50.0, m_Client.BirthWeightPercentile())
    End Sub


    <Fact>
    Public Sub OpenedFamilyCarriesItsIndividualsAndTheLivingOnesByFullName()
        Assert.Equal({"2", "Ana Maria Ruiz", "1"}, m_Client.FamilyMembers(62001))
    End Sub

    <Fact>
    Public Sub TheSameWomanInTwoFamiliesIsFoundAsADualParticipation()
        Assert.Equal("Lucia Perezgrande|Denver East Clinic|True", m_Client.DualParticipation(62010))
    End Sub

    <Fact>
    Public Sub SeededRiskFactorsFillThePickerAndTheSecondClinicTakesATransfer()
        Assert.Equal({"True", "503", "True"}, m_Client.SeededRiskFactorsAndTransfer(62020))
    End Sub
    <Fact>
    Public Sub TransferredIntakeFamilyReopensAtTheNewClinicAndASecondTransferIsRefused()
        Assert.Equal("True|True|2001|False", m_Client.TransferIntakeFamily(LastName:="Mover43"))
    End Sub

    <Fact>
    Public Sub DuplicateLinkPageOpensForTwoIntakePeopleAndLinksThem()
        Assert.Equal("False False|P|True|IsValid|1", m_Client.LinkIntakeDuplicates(LastName:="Twice43"))
    End Sub

End Class

''' <summary>The participant calls of the tests, made in the client's domain.</summary>
Public Class ParticipantsAreaClient
    Inherits MarshalByRefObject

    ''' <summary>Issues an ID card of that number; whether it is used as an ID card, as an EBT card, and another number as an ID card.</summary>
    Public Function CardNumberUsed(CardNumber As String) As Boolean()
        Call New CardIssuance().IssueIDCard(CardNumber, 8001, 1, Nothing, False)
        Return {CardIssuance.IsCardNumberAlreadyUsed(CardNumber, CardIssuance.IDCardTypeAssociationID),
                CardIssuance.IsCardNumberAlreadyUsed(CardNumber, 1),
                CardIssuance.IsCardNumberAlreadyUsed(CardNumber & "9", CardIssuance.IDCardTypeAssociationID)}
    End Function

    ''' <summary>Issues an ID card to the family and deactivates it for the reason, as the replace card popup does; returns the reason of the family's deactivation.</summary>
    Public Function DeactivateIDCardFor(CardNumber As String, FamilyID As Integer, ReasonID As Integer) As Integer
        Dim issued = New CardIssuance().IssueIDCard(CardNumber, FamilyID, 1, Nothing, False)
        Dim deactivation As New CardDeactivation With {.FamilyID = FamilyID, .lkDeactivateReasonID = ReasonID}
        Return deactivation.DeactivateIDCard(issued, False, Nothing).GetIDCardDeactivationsByFamily(FamilyID).Single().lkDeactivateReasonID
    End Function

    ''' <summary>Submits the texts for the family and one for another; returns the family's statements.</summary>
    Public Function SubmitStatements(FamilyID As Integer, OtherFamilyID As Integer, ParamArray Texts As String()) As String()
        Dim day As Date = #2026-02-01#
        For Each entry As String In Texts
            Dim statement As New CarePlanStatement With {.FamilyID = FamilyID, .SummaryStatement = entry, .StatementDate = day}
            statement.SubmitSummaryStatement(statement)
            day = day.AddDays(1)
        Next
        Dim other As New CarePlanStatement With {.FamilyID = OtherFamilyID, .SummaryStatement = "Other", .StatementDate = day}
        other.SubmitSummaryStatement(other)
        Return CarePlanStatement.GetCarePlanStatements(FamilyID, 0).Select(Function(s) s.SummaryStatement).ToArray()
    End Function

    ''' <summary>Saves two contacts of a woman in pounds and ounces; returns her history as date and weight.</summary>
    Public Function SaveMeasurements() As String()
        Dim woman As New Woman With {.ID = 9101}
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2026-01-15#, .Weight = New Weight(MeasurementType.Standard, 140D)})
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2026-03-01#, .Weight = New Weight(MeasurementType.Standard, 150D, 4D)})
        Return woman.GetAnthropometricContactHistoryForWoman().Select(Function(h) h.MeasurementDate.ToString("yyyy-MM-dd") & " " & h.Contact.Weight.Pounds & " lb " & h.Contact.Weight.Ounces & " oz").ToArray()
    End Function

    ''' <summary>Saves two contacts, deletes the first; returns the history counts before and after.</summary>
    Public Function DeleteMeasurement() As Integer()
        Dim woman As New Woman With {.ID = 9102}
        Dim first As New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2026-01-15#}
        woman.SaveWomanAnthropometricContact(first)
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2026-02-15#})
        Dim before As Integer = woman.GetAnthropometricContactHistoryForWoman().Count
        woman.DeleteAnthropometricContactHistoryItem(first.ID)
        Return {before, woman.GetAnthropometricContactHistoryForWoman().Count}
    End Function

    ''' <summary>Saves an older measured height, a newer one and a newest contact without height; returns the pregnancy's pre-pregnancy height.</summary>
    Public Function LatestHeightCentimeters() As Decimal
        Dim woman As New Woman With {.ID = 9103}
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2025-05-01#, .Height = New Length(MeasurementType.Metric, 160D)})
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2025-09-01#, .Height = New Length(MeasurementType.Metric, 165D)})
        woman.SaveWomanAnthropometricContact(New WomanAnthropometricContact(woman.ID) With {.MeasurementDate = #2025-12-01#})
        Return New Pregnancy With {.IndividualID = woman.ID}.GetWomanLatestHeight().TotalCentimeters
    End Function

    Private Shared Sub StoreCertification(IndividualID As Integer, StartDate As Date, EndDate As Date)
        DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = IndividualID, .StartDate = StartDate, .EndDate = EndDate})
    End Sub

    ''' <summary>Status and latest start while a certification runs today; the status once only ended ones are stored.</summary>
    Public Function ResetStatus() As String()
        Dim running As New Individual With {.ID = 9201}
        StoreCertification(running.ID, #2025-01-01#, #2025-06-30#)
        StoreCertification(running.ID, #2026-01-01#, TormevoDate.Today.AddDays(30))
        running.ResetCertificationStatus(WICStatusChangeAction.LevelOfCareChange)
        Dim ended As New Individual With {.ID = 9202}
        StoreCertification(ended.ID, #2024-01-01#, #2024-12-31#)
        ended.ResetCertificationStatus(WICStatusChangeAction.RemoveFromFamily)
        Return {running.WicStatus.ToString(), running.GetRecentCertificationDetails().StartDate.ToString("yyyy-MM-dd"), ended.WicStatus.ToString()}
    End Function

    ''' <summary>A stored woman with a running certification and an active duplicate link: her banner's status, start and link count.</summary>
    Public Function HeaderDetails() As String()
        Dim woman As New Woman With {.FamilyID = 9210, .FirstName = "Ana", .LastName = "Ruiz"}
        woman.UpdateWoman()
        StoreCertification(woman.ID, #2026-01-01#, TormevoDate.Today.AddDays(30))
        DataServicesFactory.GetFamilyDataservice().AddDuplicateIndividualLink(New DuplicateIndividualLink With {.IndividualID = woman.ID, .DuplicateIndividualID = woman.ID + 1000})
        Dim details = woman.GetIndividualHeaderDetails()
        Return {details.Status.ToString(), details.CertificationStartDate.Value.ToString("yyyy-MM-dd"), details.LinkedIndividuals.Count.ToString()}
    End Function

    Public Function CertificationHistoryStarts() As String()
        StoreCertification(9220, #2024-06-01#, #2025-05-31#)
        StoreCertification(9220, #2025-06-01#, #2026-05-31#)
        Return Certification.GetCertificationHistory(9220).Select(Function(h) h.StartDate.ToString("yyyy-MM-dd")).ToArray()
    End Function

    ''' <summary>Stores a new woman with her education; returns her name and education as read back.</summary>
    Public Function UpdateWoman() As String
        Dim woman As New Woman With {.FamilyID = 9230, .FirstName = "Rosa", .LastName = "Diaz", .Education = New Lookup.EducationLevel With {.ID = 3, .Name = "High school"}}
        Assert.True(woman.UpdateWoman())
        Dim stored = Woman.LoadWoman(woman.ID)
        Return stored.FirstName & " " & stored.LastName & " " & stored.EducationID
    End Function

    ''' <summary>Two measurements of a child saved with applications; each history row's weight and gain since the first, in grams.</summary>
    Public Function ChildHistory() As String()
        Dim child As New Child With {.ID = 9240}
        Call New Application With {.IndividualID = child.ID}.AddOrUpdateAnthropometricContact(New ChildAnthropometricContact With {.ChildID = child.ID, .MeasurementDate = #2026-03-01#, .WeightInGrams = 4500D})
        Call New Application With {.IndividualID = child.ID}.AddOrUpdateAnthropometricContact(New ChildAnthropometricContact With {.ChildID = child.ID, .MeasurementDate = #2026-01-01#, .WeightInGrams = 3000D})
        Return child.GetAnthropometricContactHistory().Select(Function(h) CType(h.Contact, ChildAnthropometricContact).WeightInGrams.ToString("0") & " " & CType(h.ActualWeightGain, Weight).TotalWeightInGrams.ToString("0")).ToArray()
    End Function

    ''' <summary>A woman with a single birth and a twin birth; the children of multiples.</summary>
    Public Function ChildrenOfMultiples() As Integer()
        Dim woman As New Woman With {.FamilyID = 9300, .Pregnancies = New List(Of Pregnancy) From {
            New Pregnancy With {.PregnancyOutcomes = New List(Of PregnancyOutcome) From {New PregnancyOutcome With {.ChildID = 9301}}},
            New Pregnancy With {.PregnancyOutcomes = New List(Of PregnancyOutcome) From {New PregnancyOutcome With {.ChildID = 9302}, New PregnancyOutcome With {.ChildID = 9303}}}}}
        woman.UpdateWoman()
        Return PregnancyOutcome.GetChildIDsOfMultiples(woman.ID).ToArray()
    End Function

    ''' <summary>Two assessments of a family (and one of another); the family's smoker answers, latest first.</summary>
    Public Function FamilyAssessments() As String()
        Dim family As New Family With {.ID = 9400}
        Dim first As New FamilyAssessmentContact With {.Family = family, .ContactDate = #2026-01-10#, .HasSmokerInHouse = False}
        first.Save()
        Dim second As New FamilyAssessmentContact With {.Family = family, .ContactDate = #2026-02-10#, .HasSmokerInHouse = True}
        second.Save()
        Call New FamilyAssessmentContact With {.Family = New Family With {.ID = 9401}, .ContactDate = #2026-03-10#}.Save()
        Return FamilyAssessmentContact.GetFamilyAssessmentContacts(family.ID).Select(Function(c) c.HasSmokerInHouse.ToString()).ToArray()
    End Function

    ''' <summary>
    ''' Saves a topic as Nutrition Education Topic Maintenance does (the configuration's first type, by ID; its Class method) with an
    ''' online provider; returns subject, type, method ID and provider as read back.
    ''' </summary>
    Public Function SaveTopic() As String
        Dim topic As New NutritionEducationTopic With {.Subject = "Breastfeeding basics", .NutritionEducationTypeID = Configuration.Current.NutritionEducationTypes.First().ID}
        topic.NutritionEducationTopicMethods = New List(Of NutritionEducationTopicMethod) From {
            New NutritionEducationTopicMethod With {.Method = Configuration.Current.Methods.Single(Function(m) m.Name = "Class"), .NutritionEducationTopic = topic}}
        topic.NutritionEducationTopicProviders = New List(Of NutritionEducationTopicProvider) From {
            New NutritionEducationTopicProvider With {.Provider = New NutritionalEducationProvider With {.Name = "Learn WIC"}, .ExternalCode = "BF1"}}
        Assert.True(topic.SaveOrUpdateNutritionEducationTopic())
        Dim stored = NutritionEducationTopic.GetNutritionEducationTopicByID(topic.ID)
        Return stored.Subject & "|" & stored.Type.Name & "|" & stored.NutritionEducationTopicMethods(0).MethodID & "|" & stored.NutritionEducationTopicProviders(0).Provider.Name
    End Function

    Public Function SaveProvider(Name As String) As Boolean
        Dim provider As New NutritionalEducationProvider With {.Name = Name, .IsActive = True}
        Return provider.SaveOrUpdateNutritionEducationProvider() AndAlso NutritionalEducationProvider.GetNutritionEducationProviders().Any(Function(p) p.ID = provider.ID AndAlso p.Name = Name)
    End Function

    ''' <summary>Refusals for two family members saved in one call; each stored contact's refusal comment.</summary>
    Public Function SaveRefusals() As String()
        Dim contacts As New List(Of NutritionEducationContact)
        For Each individualID In {9501, 9502}
            Dim contact As New NutritionEducationContact With {.IndividualID = individualID, .ContactDate = #2026-02-02#, .WasNutritionEducationOffered = True}
            contact.NutritionEducationContactRefusals.Add(New NutritionEducationContactRefusal With {.RefusedDate = #2026-02-02#, .RefusedComment = "Busy"})
            contacts.Add(contact)
        Next
        Call New NutritionEducationContact().SaveNutrionEducationContact(contacts)
        Return contacts.Select(Function(c) NutritionEducationContact.GetNutritionEducationContact(c.ID).NutritionEducationContactRefusals.Single().RefusedComment).ToArray()
    End Function

    ''' <summary>Stores an application of an individual, then reloads the individual's; its WIC category ID.</summary>
    Public Function ReloadApplication() As Integer
        Dim application As New Application With {.IndividualID = 9601, .WICCategoryID = 4}
        application.UpdateApplicationAsExpired()
        Dim individual As New Individual With {.ID = 9601}
        individual.ReloadApplication()
        Return individual.Application.WICCategoryID
    End Function
    ''' <summary>Two women named Ana... and one other in a family; first names found from their start, then exactly.</summary>
    Public Function SearchParticipants() As String()
        For Each name In {"Anabel", "Ana", "Maria"}
            Call New Woman With {.FamilyID = 9700, .FirstName = name, .LastName = "Quintero", .DateOfBirth = #1990-04-04#}.UpdateWoman()
        Next
        Dim search = Function(Exact As Boolean) String.Join("|", FamilySearch_Result.GetSearchResults(False, True, False, False, "Ana", Exact, "quint", False, Nothing, Nothing, False,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, False, Nothing, False).Select(Function(r) r.FirstName))
        Return {search(False), search(True)}
    End Function

    ''' <summary>A stored woman with a pregnancy's scanned proof; the documents listed for her, by type and title.</summary>
    Public Function WomanScannedDocuments() As String()
        Dim woman As New Woman With {.FamilyID = 9800, .FirstName = "Lia", .Pregnancies = New List(Of Pregnancy) From {
            New Pregnancy With {.ScannedDocuments = New List(Of ScannedDocument) From {New ScannedDocument With {.Title = "Ultrasound"}}}}}
        woman.UpdateWoman()
        Return IndividualScannedDocument.GetIndividualScannedDocuments(9800, woman.ID, True).Select(Function(d) d.DocumentType.ToString() & " " & d.ScannedDocument.Title).ToArray()
    End Function

    Public Function Disassociate() As Integer
        Dim decision As New DisassociateParticipant With {.IndividualID = 9901, .DisassociateOtherStateParticipantID = 77000000001L}
        decision.AddOrUpdate()
        Return decision.ID
    End Function



    ''' <summary>A risk contact saved in a certification's period; its history row's certification start, end and WIC category.</summary>
    Public Function RiskContactCertification() As String
        DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = 9950, .StartDate = #2026-01-01#, .EndDate = #2026-12-31#, .ctWICCategoryID = 2})
        Call New RiskContact With {.Individual = New Individual With {.ID = 9950}, .ContactDate = #2026-02-01#, .RiskContactDetails = New List(Of RiskContactDetail)}.SaveRiskContact()
        Dim row = RiskContact.GetRiskContactHistory(9950).Single()
        Return row.Item2.ToString("yyyy-MM-dd") & " " & row.Item3.ToString("yyyy-MM-dd") & " " & row.Item4
    End Function

    ''' <summary>One woman certified on a contact holding the presumptive factor, one whose such contact was never certified.</summary>
    Public Function PresumptivelyCertified() As Boolean()
        Dim presumptive As New RiskFactor With {.ID = 9960, .IsPresumptive = True, .RiskCode = New RiskCode With {.Code = "PE"}}
        For Each pair In {Tuple.Create(9961, True), Tuple.Create(9962, False)}
            Call New RiskContact With {.Individual = New Individual With {.ID = pair.Item1}, .ContactDate = #2026-02-01#, .IsLockedAfterCertification = pair.Item2,
                .RiskContactDetails = New List(Of RiskContactDetail) From {New RiskContactDetail With {.RiskFactor = presumptive, .RiskFactorID = presumptive.ID}}}.SaveRiskContact()
        Next
        Return {New Woman With {.ID = 9961}.WasEverPresumptivelyCertified(), New Woman With {.ID = 9962}.WasEverPresumptivelyCertified()}
    End Function

    ''' <summary>A person registered in CNDS, renamed and updated there; the first name the registry then gives for its CNDS ID.</summary>
    Public Function UpdateCndsPerson() As String
        Dim woman As New Woman With {.ID = 9970, .FirstName = "Marisa", .LastName = "Ortega", .DateOfBirth = #1992-05-05#}
        Dim created = woman.CreatePersonInCnds()
        Assert.True(created.IsSuccess)
        woman.ParticipantID = created.CreatedPerson.ParticipantId
        woman.FirstName = "Marisol"
        Assert.True(woman.UpdatePersonInCnds().IsSuccess)
        Return woman.LookupPersonInCnds().CreatedPerson.FirstName
    End Function

    ''' <summary>An immunization recorded for one individual: the registry's answer for them and for another, and their record count.</summary>
    Public Function ImmunizationStatus() As String()
        ImmunizationHistoryItem.AddToImmunizationRegistry(New ImmunizationHistoryItem With {.IndividualID = 9980, .CVXCode = "08", .StartDateAndTime = #2026-01-10#})
        Dim contact As New ImmunizationContact
        Dim errorMessage As String = Nothing
        Return {contact.CheckImmunizationStatus(New Individual With {.ID = 9980}, "staff", 1).Item1,
                contact.CheckImmunizationStatus(New Individual With {.ID = 9981}, "staff", 1).Item1,
                ImmunizationHistoryItem.GetImmunizationHistory(New Individual With {.ID = 9980}, "staff", 1, errorMessage).Count.ToString()}
    End Function

    ''' <summary>A woman's data sent to Phalcon with her Phalcon ID; the number of messages not kept.</summary>
    Public Function SendToPhalcon() As Integer
        Dim woman As New Woman With {.ID = 9990, .ParticipantID = "P9990", .FirstName = "Ines", .LastName = "Vega", .DateOfBirth = #1991-01-01#}
        Return Family.SendIndividualDataToPhalcon("staff", New List(Of Individual) From {woman}, 1,
            New Dictionary(Of String, String) From {{"P9990", "PH-1"}}, New Dictionary(Of String, String) From {{"P9990", "CHR-1"}}).Count
    End Function

    ''' <summary>The EBT account update for an expired applicant alone in a family: whether it was sent, and the household status sent.</summary>
    Public Function InactivateEBA() As String()
        Dim response = CertificationTermination.InactivateEBA(New Family With {.ID = 9995, .WicId = 99950}, New Individual With {.ID = 9996}, 1)
        Return {response.IsSuccessfullyCommunicated.ToString(), response.Requests.Single().HouseholdStatusID.ToString()}
    End Function

    ''' <summary>The percentile of a boy's median weight at birth on the weight-for-age reference.</summary>
    Public Function BirthWeightPercentile() As Double
        Dim atBirth = GrowthChartStatistics.Current.Nearest(GrowthIndicator.WeightForAge, Gender.Male, 0)
        Return atBirth.Percentile(atBirth.M)
    End Function


    ''' <summary>A family with a living and a deceased woman, opened as the family screen opens it: its member count and the living members' full names, then the living count of the family as the dashboards' cache reads it.</summary>
    Public Function FamilyMembers(FamilyID As Integer) As String()
        DataServicesFactory.GetFamilyDataservice().SaveFamily(New Family With {.ID = FamilyID, .ClinicID = 1})
        Call New Woman With {.FamilyID = FamilyID, .FirstName = "Ana", .MiddleName = "Maria", .LastName = "Ruiz"}.UpdateWoman()
        Call New Woman With {.FamilyID = FamilyID, .FirstName = "Eva", .LastName = "Ruiz", .DeceasedDate = #2025-01-01#}.UpdateWoman()
        Dim opened As Family = Family.GetFamily(FamilyID)
        Dim cached As Family = Cache.Retrieve(Of Family)(FamilyID)
        Return {opened.AllIndividuals.Count.ToString()}.Concat(opened.LivingIndividuals.Select(Function(i) i.FullName)).Concat({cached.LivingIndividuals.Count.ToString()}).ToArray()
    End Function

    ''' <summary>One woman (same name and birth date) certified in a family at each seeded clinic; the pair found: first name, second clinic, whether both take part at once.</summary>
    Public Function DualParticipation(FirstFamilyID As Integer) As String
        Dim ids As New List(Of Integer)
        For Each pair In {Tuple.Create(FirstFamilyID, 1), Tuple.Create(FirstFamilyID + 1, 2001)}
            DataServicesFactory.GetFamilyDataservice().SaveFamily(New Family With {.ID = pair.Item1, .ClinicID = pair.Item2})
            Dim woman As New Woman With {.FamilyID = pair.Item1, .FirstName = "Lucia", .LastName = "Perezgrande", .DateOfBirth = #1993-03-03#}
            woman.UpdateWoman()
            DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = woman.ID, .StartDate = #2026-01-01#, .EndDate = #2026-06-30#})
            ids.Add(woman.ID)
        Next
        Dim match = DualParticipationDetail.SearchDualParticipations(1).Single(Function(m) ids.Contains(m.Participant1.IndividualID) AndAlso ids.Contains(m.Participant2.IndividualID))
        Return match.Participant1.ParticipantName & "|" & match.Participant2.ClinicName & "|" & match.IsDualParticipation
    End Function

    ''' <summary>Whether the risk-factor picker offers a seeded factor with its priority, the presumptive factor's code, and whether a family moves to the second clinic.</summary>
    Public Function SeededRiskFactorsAndTransfer(FamilyID As Integer) As String()
        DataServicesFactory.GetFamilyDataservice().SaveFamily(New Family With {.ID = FamilyID, .ClinicID = 1})
        Return {RiskContact.GetAvailableRiskCode(0, 0, #2020-01-01#).Any(Function(f) f.RiskCode.Code = "201" AndAlso f.PriorityLevel IsNot Nothing).ToString(),
                RiskContact.GetPresumptiveRiskFactor().RiskCode.Code,
                New ParticipantTransfer().TransferClinic(FamilyID, 1, 2001, Nothing).ToString()}
    End Function
    ''' <summary>
    ''' In-State Clinic to Clinic Transfer of an intake family opened from the family search (the cache) to clinic 2001: the EBT
    ''' account request names the family's WIC ID; reopened from the search, the family is at the new clinic; a second transfer
    ''' from the old clinic is refused (ClinicTransferFail). "moved|account named|clinic reopened|second transfer".
    ''' </summary>
    Public Function TransferIntakeFamily(LastName As String) As String
        Dim opened = Cache.Retrieve(Of Family)(Intake.NewWoman(1, "Tess", LastName).FamilyID)
        Dim transfer As New ParticipantTransfer()
        Dim moved = transfer.TransferClinic(opened.ID, opened.Clinic.ID, 2001, Nothing)
        Dim request As New EBTUpdateEBARequest(New Clinic With {.ID = 2001}, opened, opened.LivingIndividuals.Single(), Nothing, Nothing)
        Family.CreateOrUpdateEBA(New List(Of EBTUpdateEBARequest) From {request})
        Return String.Join("|", moved, Not String.IsNullOrEmpty(opened.WicId) AndAlso request.FamilyIdentifier = opened.WicId,
                           Cache.Retrieve(Of Family)(opened.ID).Clinic.ID, transfer.TransferClinic(opened.ID, 1, 2001, Nothing))
    End Function

    ''' <summary>
    ''' Search Dual Participation finds two people made by intake in families of each clinic (same name and birth date); the
    ''' duplicate-link page opens on the pair (their participant IDs checked against the CNDS format) and links them: "each ID a CNDS
    ''' ID|the duplicate's family WIC ID shown (IndividualDuplicateLinks)|the link's validation|the primary's active links".
    ''' </summary>
    Public Function LinkIntakeDuplicates(LastName As String) As String
        Dim ids = {Intake.NewWoman(1, "Nora", LastName).ID, Intake.NewWoman(2001, "Nora", LastName).ID}
        DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = ids(0), .StartDate = Date.Today, .EndDate = Date.Today.AddMonths(6), .ctWICCategoryID = WICCategoryID.Pregnant})
        Dim pair = DualParticipationDetail.SearchDualParticipations(1).Single(Function(m) ids.Contains(m.Participant1.IndividualID) AndAlso ids.Contains(m.Participant2.IndividualID))
        Dim cnds = Function(p As DualParticipationDetail) Text.RegularExpressions.Regex.IsMatch(p.ParticipantID, "^\d{9}[A-Za-z]{1}$")
        Dim validation = DuplicateIndividualLink.CanAddDuplicateIndividualLink(pair.Participant1.IndividualID, pair.Participant2.IndividualID).ValidationStatus
        Call New DuplicateIndividualLink With {.IndividualID = pair.Participant1.IndividualID, .DuplicateIndividualID = pair.Participant2.IndividualID}.Add()
        Dim certified = If(pair.Participant1.IndividualID = ids(0), pair.Participant1, pair.Participant2)
        Return cnds(pair.Participant1) & " " & cnds(pair.Participant2) & "|" & certified.WICCategory & "|" & (Not String.IsNullOrEmpty(Family.GetFamilyByIndividualId(pair.Participant2.IndividualID).WicId)) & "|" & validation.ToString() & "|" &
            DataServicesFactory.GetFamilyDataservice().GetDuplicateIndividualLinksByIndividualID(pair.Participant1.IndividualID, True).Count
    End Function

End Class
