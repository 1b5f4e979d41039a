''' <summary>
''' Month-end close counts and the participations of a signed issuance,
''' through the model's business objects against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class MonthEndCountAndParticipationsTests

    Private ReadOnly m_Client As MonthEndCountAndParticipationsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of MonthEndCountAndParticipationsClient)()
    End Sub

    ''' <summary>EBT month-end close: four instruments with foods of two categories, one paid and one voided, close as 4 issued, 1 redeemed, 1 voided.</summary>
    <Fact>
    Public Sub InstrumentsOfTwoCategoriesAreCountedOnce()
        Assert.Equal("4|1|1", m_Client.CloseMonthOfTwoCategoryInstruments(ParticipationMonthID:=33501))
    End Sub

    ''' <summary>Prepare food instruments, Issue, then the print-and-sign popup's Save: each member issued for the month has its participation.</summary>
    <Fact>
    Public Sub IssuedAndSignedFamilyHasItsParticipations()
        Assert.Equal("Eve,Tom", m_Client.IssueAndSign(LastName:="Issued33", FoodClassificationIDs:={2, 21}))
    End Sub

    ''' <summary>
    ''' Prepare Food Instruments, once compliance buys and a manual instrument (of no family) are stored, for a family with its
    ''' issuance day (the 20th, half benefits the first month) and two months' frequency set in their popups: each month's
    ''' instrument holds the members' prescribed foods, and issuing both months again after signing is disregarded.
    ''' </summary>
    <Fact>
    Public Sub PreparedMonthsHoldPrescribedFoodsAndAreIssuedOnce()
        Assert.Equal("Whole milk 2, Breakfast cereal 36, Milk-based infant formula 403, Low-fat milk 2|" &
                     "Whole milk 4, Breakfast cereal 72, Milk-based infant formula 806, Low-fat milk 4|6 of 6 disregarded",
                     m_Client.PrepareIssueAndSignTwice(IssuanceDay:=20, FoodClassificationIDs:={4, 10, 21}))
    End Sub

End Class

''' <summary>The calls of MonthEndCountAndParticipationsTests, made in the client's domain.</summary>
Public Class MonthEndCountAndParticipationsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Four instruments of the month, each with a milk and a cereal food, the first paid and the second voided; counts and
    ''' closes the month as the month-end close screen does (the sums of the summaries' CatQuantity): the saved
    ''' "issued|redeemed|voided" counts.
    ''' </summary>
    Public Function CloseMonthOfTwoCategoryInstruments(ParticipationMonthID As Integer) As String
        Dim service = DataServicesFactory.GetFoodDataService()
        Dim milk = service.SaveFoodSubcategory(New FoodSubcategory With {.FoodCategoryID = 401, .Description = "Milk 335"})
        Dim cereal = service.SaveFoodSubcategory(New FoodSubcategory With {.FoodCategoryID = 402, .Description = "Cereal 335"})
        Dim instruments = Enumerable.Range(0, 4).Select(Function(i) New FoodInstrument With {.ClinicID = 1, .ParticipationMonthID = ParticipationMonthID, .PaidAmount = If(i = 0, 12.5D, CType(Nothing, Decimal?)),
            .FoodInstrumentDetails = New List(Of FoodInstrumentDetail) From {New FoodInstrumentDetail With {.FoodSubcategoryID = milk, .Quantity = 2}, New FoodInstrumentDetail With {.FoodSubcategoryID = cereal, .Quantity = 1}}}).ToList()
        instruments.ForEach(Sub(f) f.Save(1))
        FoodIssuance.VoidSelectedFoodInstruments(1, New List(Of Integer) From {instruments(1).ID}, 2001, Date.Today)

        Dim issued As New List(Of CatHelper), voided As New List(Of CatHelper), redeemed As New List(Of CatHelper)
        MonthEndClose.GetFoodBenefitDetails(issued, voided, redeemed, New ParticipationMonth With {.ID = ParticipationMonthID}, 1)
        Call New MonthEndClose With {.ParticipationMonthID = ParticipationMonthID, .StateAgencyID = 1, .MonthClosedOnDateTime = Date.Now,
            .FoodIssuedCount = CInt(issued.Sum(Function(e) e.CatQuantity)), .FoodRedeemedCount = CInt(redeemed.Sum(Function(e) e.CatQuantity)), .FoodVoidedCount = CInt(voided.Sum(Function(e) e.CatQuantity))}.Save()
        Dim closed = MonthEndClose.GetMonthEndCloseByParticipationMonth(ParticipationMonthID, 1)
        Return closed.FoodIssuedCount & "|" & closed.FoodRedeemedCount & "|" & closed.FoodVoidedCount
    End Function

    ''' <summary>
    ''' Issues this month's instrument to a new family of a woman and a child as Prepare Food Instruments' Issue does, fills
    ''' the issuance's participations as its CreateParticipations does (each member issued for the month at the family's
    ''' clinic, with the food package of the member's prescription, FoodClassificationIDs in member order, read by ID; no
    ''' certification, so counted in the month issued) and signs as the print-and-sign popup does: the first names of the
    ''' members with a participation this month.
    ''' </summary>
    Public Function IssueAndSign(LastName As String, FoodClassificationIDs As Integer()) As String
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = "Eve", .LastName = LastName, .DateOfBirth = #1991-03-04#, .IsWoman = True},
            New Child With {.FirstName = "Tom", .LastName = LastName, .DateOfBirth = #2024-05-06#, .IsChild = True}}
        Dim created As New Family With {.ClinicID = 1}
        Assert.True(created.SaveFamilyAndIndividuals(members))
        Dim family = Tormevo.Model.Family.GetFamily(created.ID)
        Dim month = ParticipationMonth.GetParticipationMonth(Date.Today)

        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
        parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = month.StartDate, .LastUseDate = month.EndDate, .IssuedDate = Date.Now})
        Dim issued = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {parameter}).Single().IssuedFoodInstruments

        For Each member In members
            Dim package = FoodClassification.GetByID(FoodClassificationIDs(members.IndexOf(member)))
            parameter.ParticipationsTemporaryStorage.Add(New DelayedSignatureParticipation With {.OperationalParticipationMonthID = month.ID, .ParticipationMonthID = month.ID,
                .IndividualID = member.ID, .ClinicID = family.Clinic.ID, .FamilyCountyID = Participation.DetermineCountyID(family, 0), .IsMedicaid = Participation.DetermineMedicaid(member, Nothing, family),
                .ctPriorityLevelID = Tormevo.Model.Configuration.Current.PriorityLevels.Item(0).ID, .FoodClassificationID = package.ID})
        Next
        Participation.DisregardSecondParticipationInMonth(parameter.ParticipationsTemporaryStorage, FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID))

        Dim signature As New Signature With {.LocalFilePath = "Signature_" & family.ID & ".png", .DateTimeCaptured = Date.Now}
        signature.Save()
        FoodIssuance.SignFoodInstruments(signature.ID, issued, parameter.ParticipationsTemporaryStorage)
        Dim counted = FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID).Select(Function(p) p.IndividualID).ToList()
        Return String.Join(",", members.Where(Function(m) counted.Contains(m.ID)).Select(Function(m) m.FirstName))
    End Function

    ''' <summary>
    ''' Compliance buys of two fictional participants and a manual instrument stored first (instruments of no family), then a
    ''' new family of a postpartum woman, an infant and a child, certified and prescribed their packages' foods two months ago
    ''' (FoodClassificationIDs in member order), with its issuance day and a two-month frequency saved as the popups save them,
    ''' issued twice as the page issues: the months from the day read back (the page's look-up of the family's most recent
    ''' instrument in the first finding none), each month's foods as FamilyAggregationHelper fills
    ''' them, an instrument a month, the members' participations signed. Answers the first issuance's foods, a month each, and
    ''' how many of the second issuance's participations are disregarded.
    ''' </summary>
    Public Function PrepareIssueAndSignTwice(IssuanceDay As Integer, FoodClassificationIDs As Integer()) As String
        Call New VoidAndComplianceBuyClient().ComplianceBuysToPrint("CB65001", "CB65002")
        Dim manual = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(1, 1)
        Call New FoodInstrument With {.ctFICreationStatusID = FoodInstrumentCreationStatus.InventoryNotUpdated, .ManualTemplateID = 4101, .ClinicID = 1, .PrintDate = Date.Today}.Save(1, manual)
        Dim members As New List(Of Individual) From {
            New Woman With {.FirstName = "Pia", .LastName = "Prepared42", .DateOfBirth = #1993-02-03#, .IsWoman = True},
            New Child With {.FirstName = "Ian", .LastName = "Prepared42", .DateOfBirth = Date.Today.AddMonths(-2), .IsChild = True},
            New Child With {.FirstName = "Cy", .LastName = "Prepared42", .DateOfBirth = #2023-04-05#, .IsChild = True}}
        Dim created = SaveCertifiedFamily(members, FoodClassificationIDs)
        Dim family = Tormevo.Model.Family.GetFamily(created.ID)
        family.IssuanceDay = IssuanceDay
        family.UpdateFamilyIssuanceDay(False)
        family.IssuanceFrequencyID = 2
        family.UpdateIssuanceFrequency()

        family = Tormevo.Model.Family.GetFamily(created.ID)
        Dim day As New FamilyIssuanceDay(FoodIssuance.GetFamilyIssuanceDays(family.ID)(0).IssuanceDay)
        Dim first, last As Date
        day.DetermineCurrentMonthIssuanceDays(first, last)
        Assert.Null(DataServicesFactory.GetFoodDataService().GetMostRecentFIbyFamilyID(family.ID, first, last))
        Dim months = {Tuple.Create(first, last), day.GetNextFoodIssuanceAggregationDates(first, last)}.Take(family.IssuanceFrequency.NumberOfMonths).ToList()
        Dim issued = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(family)
        issued.ForEach(Sub(m) m.FirstBenefitProration = FoodIssuance.GetFirstMonthBenefitProration(day.IssuanceDay))
        Dim prescriptions = FoodPrescription.GetFoodPrescriptions(issued.Select(Function(m) m.Individual.ID).ToList(), months.Select(Function(m) m.Item1).ToList())
        FoodAlternatingQuantity.ApplyAlternatingQuantityRules(prescriptions, months.Select(Function(m) m.Item2).ToList())

        Dim issue = Function() As FoodIssuanceParameter
                        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
                        For Each span In months
                            Dim foods = FoodIssuance.AggregateMonthlyFoodPrescriptions(issued, prescriptions, span.Item1, months.IndexOf(span) = 0)
                            parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.FamilyID = family.ID, .ClinicID = 1, .FirstUseDate = span.Item1, .LastUseDate = span.Item2, .IssuedDate = Date.Now,
                                .PrintName = family.ParentGuardian1.FullName, .FoodInstrumentDetails = foods.Select(Function(a) New FoodInstrumentDetail With {.FoodSubcategoryID = a.FoodSubCategory.ID, .Quantity = a.Quantity}).ToList()})
                            Dim participationMonthID = ParticipationMonth.GetParticipationMonth(span.Item2).ID
                            parameter.ParticipationsTemporaryStorage.AddRange(issued.Select(Function(m) New DelayedSignatureParticipation With {.OperationalParticipationMonthID = participationMonthID,
                                .ParticipationMonthID = participationMonthID, .IndividualID = m.Individual.ID, .ClinicID = family.Clinic.ID, .FoodClassificationID = m.RetrieveFoodPrescription(span.Item1).FoodClassificationID}))
                        Next
                        Participation.DisregardSecondParticipationInMonth(parameter.ParticipationsTemporaryStorage, FoodIssuance.GetCurrentFoodInstrumentParticipations(family.ID))
                        Dim instruments = FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {parameter}).Single().IssuedFoodInstruments
                        Dim signature As New Signature With {.LocalFilePath = "Signature_" & family.ID & ".png", .DateTimeCaptured = Date.Now}
                        signature.Save()
                        FoodIssuance.SignFoodInstruments(signature.ID, instruments, parameter.ParticipationsTemporaryStorage)
                        parameter.FoodInstrumentsNormal = instruments
                        Return parameter
                    End Function
        Dim firstIssuance = issue()
        Dim again = issue().ParticipationsTemporaryStorage
        Return String.Join("|", firstIssuance.FoodInstrumentsNormal.Select(Function(fi) String.Join(", ", fi.FoodInstrumentDetails.Select(Function(d) d.FoodSubcategory.Description & " " & d.Quantity)))) &
            "|" & again.Where(Function(p) p.IsDisregarded).Count() & " of " & again.Count & " disregarded"
    End Function

    ''' <summary>
    ''' Saves a new family of those members at clinic 1, the first its parent/guardian 1, each member certified and prescribed its
    ''' package's default foods two months ago (FoodClassificationIDs in member order); the family saved.
    ''' </summary>
    Public Shared Function SaveCertifiedFamily(Members As List(Of Individual), FoodClassificationIDs As Integer()) As Family
        Dim created As New Family With {.ClinicID = 1, .ParentGuardian1 = New ParentGuardianCareTaker With {.FirstName = Members(0).FirstName, .LastName = Members(0).LastName}}
        Assert.True(created.SaveFamilyAndIndividuals(Members))
        For Each member In Members
            DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = member.ID, .StartDate = Date.Today.AddMonths(-2), .EndDate = Date.Today.AddMonths(6)})
            Dim prescription As New FoodPrescription With {.IndividualID = member.ID, .FoodClassificationID = FoodClassificationIDs(Members.IndexOf(member)), .PrescriptionDate = Date.Today.AddMonths(-2)}
            prescription.FoodPrescriptionDetails = Food.GetDefaultFoodPrescription(prescription.FoodClassificationID).Select(Function(f) New FoodPrescriptionDetail With {
                .FoodSubcategory = f.GetFoodSubcategory(), .FoodSubcategoryID = f.FoodSubcategoryID, .Quantity = CInt(f.InitialQuantity)}).ToList()
            prescription.Save()
        Next
        Return created
    End Function

End Class
