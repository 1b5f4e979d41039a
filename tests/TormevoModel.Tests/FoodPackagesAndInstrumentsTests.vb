''' <summary>
''' The breastfeeding packages of Edit Category Maximums, Edit Alternating Quantities read back, the manual
''' instruments' Pending status and the fictional participants of Vendor Food Instrument Generation; a
''' Pending manual instrument's foods in FI details, through the model against the data-services stand-in, as the pages
''' take them.
''' </summary>
<Collection("DataServices")>
Public Class FoodPackagesAndInstrumentsTests

    Private ReadOnly m_Client As FoodPackagesAndInstrumentsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FoodPackagesAndInstrumentsClient)()
    End Sub

    <Fact>
    Public Sub EditCategoryMaximumsFindsAndSavesTheBreastfeedingPackageOfEachFormulaAmount()
        Assert.Equal("None: Whole milk 6/5, Breakfast cereal 36/35|Minimal: Whole milk 6/5, Breakfast cereal 36/35|" &
                     "Partial: Whole milk 6/5, Breakfast cereal 36/35|Full: Whole milk 4/3, Breakfast cereal 36/35", m_Client.BreastfeedingCategoryMaximums())
    End Sub

    <Fact>
    Public Sub EditAlternatingQuantitiesReopensASavedRowWithItsMaximumAndBothMonths()
        Assert.Equal("6 4 8", m_Client.AlternatingQuantityReopened(Month1Quantity:=4))
    End Sub

    <Fact>
    Public Sub GeneratedManualInstrumentsArePendingOnceThePrintIsConfirmedAndCanBeVoided()
        Assert.Equal("Created|Pending Pending True", m_Client.GenerateAndConfirmManualInstruments(Count:=2))
    End Sub

    <Fact>
    Public Sub FIDetailsOfAPendingManualInstrumentListItsFoodsWithQuantities()
        Assert.Equal("Pending: Whole milk 4, Breakfast cereal 36", m_Client.PendingManualInstrumentFoods())
    End Sub

    <Fact>
    Public Sub RePrintManualFIsListsACreatedManualInstrument()
        Assert.Equal("Child 2 to 4 years standard package Created", m_Client.ManualInstrumentToReprint(ManualTemplateID:=4102))
    End Sub

    <Fact>
    Public Sub AFictionalParticipantAddedAtAnEBTClinicIsIssuedAnEducationalBuyAndEdited()
        Assert.Equal("Edu Buyer49 False|True 1|Edu Buyer49b", m_Client.EducationalBuyOfANewFictionalParticipant("EB49001"))
    End Sub

    <Fact>
    Public Sub GeneratedComplianceBuyInstrumentsAreReadBackOnline()
        Assert.Equal("2 True", m_Client.GenerateComplianceBuyInstruments(Count:=2))
    End Sub

End Class

''' <summary>The calls of FoodPackagesAndInstrumentsTests, made in the client's domain.</summary>
Public Class FoodPackagesAndInstrumentsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Edit Category Maximums for a breastfeeding woman (age category 7) with each formula amount it offers but "Not
    ''' applicable": the package's foods as the page loads them, each saved with its maximum and a medical documentation
    ''' quantity one below it, read back as "maximum/medical documentation".
    ''' </summary>
    Public Function BreastfeedingCategoryMaximums() As String
        Dim breastfeeding = Tormevo.Model.Configuration.Current.WICCategories.Single(Function(w) w.Name = "Breastfeeding").ID
        Return String.Join("|", Lookup.FormulaGivenAmount.GetAllFormulaGivenAmount().Where(Function(a) a.ID <> 1).Select(Function(a)
            Dim package = FoodClassificationCalculation.GetFoodClassification(breastfeeding, 7, a.ID, False)
            For Each row In Food.GetFoodsByFoodClassificationIDMaintenanceONLY(package.ID)
                Food.UpdateFoodListByFoodCategory(package.ID, row.GetFoodSubcategory().FoodCategoryID, row.MaximumQuantity, row.MaximumQuantity - 1)
            Next
            Return a.Name & ": " & String.Join(", ", Food.GetFoodsByFoodClassificationIDMaintenanceONLY(package.ID).Select(Function(f) f.GetFoodSubcategory().Description & " " & f.MaximumQuantity & "/" & f.MedicalDocumentationQuantity))
        End Function))
    End Function

    ''' <summary>
    ''' Edit Alternating Quantities on the package of a fully breastfeeding woman (formula amount None): whole milk added with
    ''' its first month's quantity and saved as the page saves it (no maximum), then reopened: "maximum month1 month2", the
    ''' second month as the page's row shows it (twice the maximum less the first).
    ''' </summary>
    Public Function AlternatingQuantityReopened(Month1Quantity As Integer) As String
        Dim package = FoodClassificationCalculation.GetFoodClassification(WICCategoryID.Breastfeeding, 7, 2, False)
        Dim milk = FoodSubcategory.GetFoodSubcategoriesActiveNow(401).Single(Function(s) s.Description = "Whole milk")
        Dim maximum = Food.GetMaximumFoodQuantityBySubCategory(package.ID, milk.ID)
        FoodAlternatingQuantity.SaveAlternatingQuantityDefinition(package.ID, New List(Of FoodAlternatingQuantity) From {
            New FoodAlternatingQuantity With {.FoodSubcategoryID = milk.ID, .FoodClassificationID = package.ID, .Month1Quantity = Month1Quantity, .Month2Quantity = maximum + (maximum - Month1Quantity)}})
        Dim row = FoodAlternatingQuantity.GetAlternatingQuantitiesByFoodClassificationID(package.ID).Single()
        Return row.MaximumQuantity & " " & row.Month1Quantity & " " & (row.MaximumQuantity + (row.MaximumQuantity - row.Month1Quantity))
    End Function

    ''' <summary>
    ''' Generate Manual FIs with the pregnant woman's standard package: the instruments saved under a reserved serial block,
    ''' read back in their creation status and printed, then the print confirmation's Start New Batch; FI details of the
    ''' first: "status read back|status ID's name, status carried, Void offered (not one of the voided statuses 4 to 8)".
    ''' </summary>
    Public Function GenerateAndConfirmManualInstruments(Count As Integer) As String
        Dim start = GenerateManualInstruments(Count)
        Dim generated = FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(CLng(start), CLng(start + Count - 1), FoodInstrumentCreationStatus.InventoryNotUpdated, Nothing)
        FoodInstrument.UpdatePrintDates(generated)
        FoodIssuance.UpdateFoodInstrumentFICreationStatustoPending(CLng(start), CLng(start + Count - 1))
        Dim details = FoodInstrument.GetFoodInstrumentBySerialNumber(CLng(start))
        Dim voidable = Not {4, 5, 6, 7, 8}.Contains(details.ctFICreationStatusID)
        Return String.Join(",", generated.Select(Function(f) f.FICreationStatus.Name).Distinct()) & "|" &
            Tormevo.Model.Configuration.Current.FICreationStatuses.Single(Function(s) s.ID = details.ctFICreationStatusID).Name & " " & details.FICreationStatus.Name & " " & voidable
    End Function

    ''' <summary>
    ''' Generate Manual FIs with the pregnant woman's standard package: one instrument generated and confirmed (Pending), then
    ''' FI details of it (FIDetailsForInvestigateSearchScreen): its details read as the page reads them, "status: description
    ''' quantity of each".
    ''' </summary>
    Public Function PendingManualInstrumentFoods() As String
        Dim start = GenerateManualInstruments(1)
        FoodIssuance.UpdateFoodInstrumentFICreationStatustoPending(CLng(start), CLng(start))
        Dim instrument = FoodInstrument.GetFoodInstrumentBySerialNumber(CLng(start))
        Return instrument.FICreationStatus.Name & ": " & String.Join(", ", FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(instrument.ID).
            Select(Function(d) d.FoodSubcategory.Description & " " & d.QuantityString(Date.Today, Date.Now)))
    End Function

    ''' <summary>Generate Manual FIs' instruments of the pregnant woman's standard package, saved under a reserved serial block; returns its first number.</summary>
    Private Function GenerateManualInstruments(Count As Integer) As Decimal
        Dim template = FoodIssuance.GetStandardPackageTypes().Single(Function(t) t.ID = 4101)
        Dim start = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(1, Count)
        For n = 0 To Count - 1
            Dim instrument As New FoodInstrument With {.ctFICreationStatusID = FoodInstrumentCreationStatus.InventoryNotUpdated, .ManualTemplateID = template.ID, .ClinicID = 1, .PrintDate = Date.Today}
            instrument.FoodInstrumentDetails.AddRange(Food.GetDefaultFoodPrescription(template.FoodClassificationID.Value).Select(Function(f) New FoodInstrumentDetail With {.FoodSubcategoryID = f.FoodSubcategoryID, .Quantity = f.InitialQuantity}))
            instrument.Save(1, start + n)
        Next
        Return start
    End Function

    ''' <summary>
    ''' A manual instrument of the standard package created (not printed) under a reserved serial number; Re Print Manual
    ''' FIs' search of that number: each unused instrument found, as "template name status name".
    ''' </summary>
    Public Function ManualInstrumentToReprint(ManualTemplateID As Integer) As String
        Dim serial = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(1, 1)
        Call New FoodInstrument With {.ctFICreationStatusID = FoodInstrumentCreationStatus.Created, .ManualTemplateID = ManualTemplateID, .ClinicID = 1}.Save(1, serial)
        Dim templates = ManualTemplate.GetAllManualTemplateTypes()
        Return String.Join("|", FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(CLng(serial), CLng(serial), 1, Nothing).
            Where(Function(f) Not f.FirstUseDate.HasValue AndAlso Not f.LastUseDate.HasValue).
            Select(Function(f) templates.Single(Function(t) t.ID = f.ManualTemplateID.Value).Name & " " & f.FICreationStatus.Name))
    End Function

    ''' <summary>
    ''' Vendor Food Instrument Generation's educational buy: a fictional participant added in its popup at a new EBT clinic (the
    ''' EBT account made, then the participant saved as an educational buy one), picked from the page's list, an educational buy
    ''' of the pregnant woman's standard package saved and its instrument issued to the participant's account, read back as the
    ''' page reads the participant's dates to spend; then the participant's last name edited and saved.
    ''' "listed name, also a compliance buy one|issued, date pairs to spend|name listed after the edit".
    ''' </summary>
    Public Function EducationalBuyOfANewFictionalParticipant(FamilyIdentifier As String) As String
        Dim clinic As New Clinic With {.ClinicName = "Educational Buy Clinic 49", .DisplayName = "Educational Buy Clinic 49", .LocalAgencyID = 1, .IsEBTEnabled = True}
        clinic.Save()
        Dim added As New MockParticipant With {.FirstName = "Edu", .LastName = "Buyer49", .FamilyIdentifier = FamilyIdentifier, .ClinicID = clinic.ID, .IsEducationalBuy = True}
        If EBTResponseMessage.IsFailure(DataServicesFactory.GetFoodDataService().CreateOrUpdateEBA(New EBTUpdateEBARequest(clinic, added))) Then Return "no account"
        added.Save()

        Dim picked = MockParticipant.GetEducationalBuyParticipants().Single(Function(m) m.FamilyIdentifier = FamilyIdentifier)
        Dim listed = picked.FullName & " " & MockParticipant.GetComplianceBuyParticipants().Any(Function(m) m.ID = picked.ID)
        Dim pickedClinic = Clinic.GetClinicByID(picked.ClinicID)
        Dim template = FoodIssuance.GetStandardPackageTypes().Single(Function(t) t.ID = 4101)
        Dim buy As New EducationalBuy With {.MockParticipantID = picked.ID}
        buy.EducationalBuyDetails.Add(New EducationalBuyDetail With {.ManualTemplateID = template.ID, .FirstUseDate = Date.Today, .LastUseDate = Date.Today.AddDays(30)})
        buy.EducationalBuyFoodInstrumentDetails.AddRange(Food.GetDefaultFoodPrescription(template.FoodClassificationID.Value).Select(Function(f) New EducationalBuyFoodInstrumentDetail With {.FoodSubcategoryID = f.FoodSubcategoryID, .Quantity = f.InitialQuantity}))
        buy = EducationalBuy.InsertOrUpdateEducationalBuy(buy)
        Dim instrument As New FoodInstrument With {.MockParticipantID = buy.MockParticipantID, .ManualTemplateID = buy.EducationalBuyDetails(0).ManualTemplateID, .SerialNumber = buy.EducationalBuyDetails(0).FISerialNumber,
            .PrintName = picked.FullNameToPrintOnCheck, .FirstName = picked.FirstNameMiddleInitial, .LastName = picked.LastName, .IssuedDate = Date.Today, .FirstUseDate = Date.Today, .LastUseDate = Date.Today.AddDays(30)}
        instrument.FoodInstrumentDetails.AddRange(buy.EducationalBuyFoodInstrumentDetails.Select(Function(d) New FoodInstrumentDetail With {.FoodSubcategoryID = d.FoodSubcategoryID, .Quantity = d.Quantity}))
        Dim issued = FoodInstrument.IssueEBTFoodBenefitsByMockParticipantIdentifier(1, pickedClinic.ID, picked.FamilyIdentifier, New List(Of FoodInstrument) From {instrument}, FoodInstrumentTypeEnum.CashValue)
        Dim readBack = (pickedClinic.IsEBTEnabled.Value AndAlso issued.IsSuccessfullyCommunicated AndAlso Not issued.IsUnrecoverableFailure) & " " & picked.GetDatesToSpendForUnExpiredIssuedFoodInstruments().Count

        picked.LastName = "Buyer49b"
        picked.Save()
        Return listed & "|" & readBack & "|" & MockParticipant.GetEducationalBuyParticipants().Single(Function(m) m.ID = picked.ID).FullName
    End Function

    ''' <summary>
    ''' Vendor Food Instrument Generation's compliance buy at an EBT clinic: the instruments generated online, then read back by
    ''' their serial range as the page reads them (created, made online): "count found, all of the range".
    ''' </summary>
    Public Function GenerateComplianceBuyInstruments(Count As Integer) As String
        Dim instruments = Enumerable.Range(0, Count).Select(Function(n) New FoodInstrument With {.ctFICreationStatusID = FoodInstrumentCreationStatus.Created, .ClinicID = 1,
            .FirstUseDate = Date.Today, .LastUseDate = Date.Today.AddDays(30)}).ToList()
        Dim range = ComplianceBuy.GenerateFoodInstrumentForComplianceBuy(instruments, True).Split("-"c)
        Dim found = FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(Long.Parse(range.First), Long.Parse(range.Last), FoodInstrumentCreationStatus.Created, True)
        Return found.Count & " " & (Long.Parse(range.Last) - Long.Parse(range.First) + 1 = Count)
    End Function

End Class
