''' <summary>
''' The food screens' jobs through the model (prescriptions, issuance, manual instruments, approved
''' foods, ID and EBT cards, delayed signatures, class attendance) against the data-services stand-in.
''' </summary>
<Collection("DataServices")>
Public Class FoodAreaTests

    Private ReadOnly m_Client As FoodAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FoodAreaClient)()
    End Sub

    <Fact>
    Public Sub PrescribeFoodSavesAndThePrescriptionInEffectIsTheLatestBeforeTheDay()
        Assert.Equal("10|2", m_Client.SavePrescriptionsAndReadInEffect(77001))
    End Sub

    <Fact>
    Public Sub IssuedFoodInstrumentsAreNumberedInOrderAndKeepTheirDetails()
        Assert.Equal("1|3", m_Client.IssueTwoInstruments(77002))
    End Sub

    <Fact>
    Public Sub ManualInstrumentsTakeAReservedSerialBlockAndAreFoundByRangeAndStatus()
        Assert.Equal("3|77003", m_Client.ReserveAndFindByRange(77003))
    End Sub

    <Fact>
    Public Sub PurchaseSizesAreAddedToTheirSubcategoryAndDeleted()
        Assert.Equal("Gallon", m_Client.AddTwoPurchaseSizesDeleteOne(77004))
    End Sub

    <Fact>
    Public Sub AuthorizationTimeframesAreSavedUnderTheirCategoryAndDeleted()
        Assert.Equal("1|0", m_Client.SaveAndDeleteAuthorization(77005, 77006))
    End Sub

    <Fact>
    Public Sub AnIssuedIDCardNumberCountsAsUsedForIDCardsOnly()
        Assert.Equal("False True False", m_Client.IssueIDCardAndCheckNumber("77007000"))
    End Sub

    <Fact>
    Public Sub AnEBTCardIsIssuedToTheAccountTheFamilysRequestOpened()
        Assert.Equal("True True", m_Client.OpenAccountAndIssueCard(77008))
    End Sub

    <Fact>
    Public Sub FarmersMarketDelayedSignaturesAreSavedAndGroupedByParticipation()
        Assert.Equal("1|2|77009", m_Client.InsertAndGroupFarmersMarketDelayedSignatures(77009))
    End Sub

    <Fact>
    Public Sub DelayedSignatureParticipationsAreFoundByFamilyStatusAndClinic()
        Assert.Equal("1|2", m_Client.SaveAndFindDelayedSignatureParticipations(77010))
    End Sub

    <Fact>
    Public Sub EveryClassAttendeeIsQueuedForTheNutritionEducationCommunication()
        Assert.Equal("True|77011 77012", m_Client.QueueNutritionEducationAttendees(77013))
    End Sub

    <Fact>
    Public Sub ApprovedFoodDetailsAreSavedAndFoundByTheirFoodPackage()
        Assert.Equal("4 6", m_Client.SaveFoodsAndReadByClassification(77014))
    End Sub

    <Fact>
    Public Sub AFormulaReturnIsReadBackWithTheFormulaAndCansReturnedToInventory()
        Assert.Equal("Soy formula 77015|Soy formula 77015|4", m_Client.SaveAndReadReturnedFormula(77015))
    End Sub

    <Fact>
    Public Sub AFormulaProductCreatedOnReturnIsFoundByItsSubcategory()
        Assert.Equal("Formula 77016", m_Client.SaveAndFindFormulaProduct(77016))
    End Sub

    <Fact>
    Public Sub TheVendorsCurrentPeerGroupIsTheAssignmentInEffectToday()
        Assert.Equal("77018", m_Client.AssignAndReadCurrentPeerGroup(77017))
    End Sub

    <Fact>
    Public Sub MonthEndSumsEBTBenefitsIssuedBySubcategory()
        Assert.Equal("5|Milk 77019", m_Client.IssueEBTAndSummarizeMonth(77019))
    End Sub

    <Fact>
    Public Sub AFullQuantityAlternatesBetweenTheMonthsOfItsFoodPackage()
        Assert.Equal("5/4 3/4", m_Client.AlternateFullQuantities(77020))
    End Sub

    <Fact>
    Public Sub FarmersMarketBookletsAreReservedHandedOutAndReturnedToTheWarehouse()
        Assert.Equal("2|2|77021-2 77021-3", m_Client.ReserveIssueAndReturnBooklets(77021))
    End Sub

    <Fact>
    Public Sub AFarmersMarketIssuanceSavesItsInstrumentsAndLinksTheParticipationToThem()
        Assert.Equal("True|10", m_Client.SaveFarmersMarketIssuance(77022))
    End Sub

    <Fact>
    Public Sub FarmersAndMarketsAreFoundByNameInTheirSeason()
        Assert.Equal("2|True|Main St Oak Park", m_Client.SaveAndSearchFarmers(77023))
    End Sub

    <Fact>
    Public Sub BenefitsAreAggregatedPerDayAndCappedByTheMaximumPerInstrument()
        Assert.Equal("3 2|1", m_Client.AggregateAndCapBenefits(77024))
    End Sub


    <Fact>
    Public Sub IssuedEBTCardIsListedWithItsHolderAndAFarmersMarketCardAmongTheMarketCards()
        Assert.Equal("600162030 Ann Lee|600262030", m_Client.IssueAndListCards(62030))
    End Sub

    <Fact>
    Public Sub VoidAndPaymentOverrideReasonsAreSeeded()
        Assert.Equal("True|True", m_Client.SeededReasons())
    End Sub

    <Fact>
    Public Sub ApprovedFoodSearchFindsTheMilkSubcategoriesAndActiveOnlyThoseRunningToday()
        Assert.Equal("True/True True/True True/False", m_Client.SearchMilk(77041))
    End Sub

    <Fact>
    Public Sub AMaintainedApprovedFoodKeepsItsOptionalSubcategoryAndItsFoodsQuantities()
        Assert.Equal("Cereal Quantity on a specific check|Breakfast cereal False False|24/30,24/30,24/30", m_Client.MaintainInfantCereal())
    End Sub

    <Fact>
    Public Sub CategoryMaximumsLoadEachCategorysPackageAndKeepAChangedMaximum()
        Assert.Equal("1:2 5:2 2:2 3:2 13:1 20:2|6 5 4", m_Client.CategoryMaximums())
    End Sub

    <Fact>
    Public Sub DefaultPackagesOfAPregnantWomanAnInfantAndAChildListTheirFoods()
        Assert.Equal({"Whole milk 4,Breakfast cereal 36", "Milk-based infant formula 806", "Low-fat milk 4,Breakfast cereal 36"}, m_Client.DefaultPackages())
    End Sub

    <Fact>
    Public Sub StandardPackagesOfferTheirFoodsToTheManualAndVendorInstruments()
        Assert.Equal({"Pregnant woman standard package: Whole milk 4/4/4,Breakfast cereal 36/36/36", "Child 2 to 4 years standard package: Low-fat milk 4/4/4,Breakfast cereal 36/36/36"},
                     m_Client.StandardPackages())
    End Sub

    ''' <summary>Prepare Farmers Market FIs on farmers' market EBT: a certified pregnant woman is issued her benefit in the season, once.</summary>
    <Fact>
    Public Sub AFamilyInTheSeasonIsIssuedItsFarmersMarketBenefitOnItsEBTAccountOnce()
        Assert.Equal("6 checks|30 accepted True|1 participation|0 eligible", m_Client.IssueFarmersMarketEBT("Market45"))
    End Sub
End Class

''' <summary>The food calls of the tests, made in the client's domain.</summary>
Public Class FoodAreaClient
    Inherits MarshalByRefObject

    ''' <summary>Saves prescriptions 10 and 2 days old; answers the age (days) of the one in effect 5 days ago and today.</summary>
    Public Function SavePrescriptionsAndReadInEffect(IndividualID As Integer) As String
        For Each age In {10, 2}
            Dim prescription As New FoodPrescription With {.IndividualID = IndividualID, .FoodClassificationID = 1, .PrescriptionDate = Date.Today.AddDays(-age)}
            prescription.FoodPrescriptionDetails.Add(New FoodPrescriptionDetail With {.FoodSubcategoryID = 5, .Quantity = 2})
            prescription.Save()
        Next
        Dim fiveDaysAgo = FoodPrescription.GetFoodPrescription(IndividualID, Date.Today.AddDays(-5))
        Dim today = FoodPrescription.GetFoodPrescriptions(New List(Of Integer) From {IndividualID}, New List(Of Date) From {Date.Today}).Single().Item2
        Return (Date.Today - fiveDaysAgo.PrescriptionDate).Days & "|" & (Date.Today - today.PrescriptionDate).Days
    End Function

    ''' <summary>Issues two instruments for the family; answers the serial step between them and the second one's saved detail quantity.</summary>
    Public Function IssueTwoInstruments(FamilyID As Integer) As String
        Dim first As New FoodInstrument With {.FamilyID = FamilyID, .ctFICreationStatusID = 1}
        Dim second As New FoodInstrument With {.FamilyID = FamilyID, .ctFICreationStatusID = 1}
        second.FoodInstrumentDetails.Add(New FoodInstrumentDetail With {.FoodSubcategoryID = 8, .Quantity = 3})
        Dim issued = FoodInstrument.IssueFoodInstruments(New List(Of FoodInstrument) From {first, second}, 0D, False)
        Dim details = FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(issued(1).ID)
        Return (issued(1).SerialNumber - issued(0).SerialNumber) & "|" & details.Single().Quantity
    End Function

    ''' <summary>Reserves 3 then 1 serial numbers, saves an instrument under the second; answers the step between the blocks and the family found by range and status.</summary>
    Public Function ReserveAndFindByRange(FamilyID As Integer) As String
        Dim firstBlock = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(1, 3)
        Dim secondBlock = FoodInstrumentConsignment.UpdateFoodInstrumentConsignment(1, 1)
        Dim instrument As New FoodInstrument With {.FamilyID = FamilyID, .ctFICreationStatusID = 6}
        instrument.Save(1, secondBlock)
        Dim found = FoodIssuance.GetFoodInstrumentsBySerialNumberRangeandFICreationStatus(secondBlock, secondBlock, 6, Nothing)
        Return (secondBlock - firstBlock) & "|" & found.Single().FamilyID
    End Function

    ''' <summary>Adds "Quart" and "Gallon" to the subcategory, deletes "Quart"; answers the names left.</summary>
    Public Function AddTwoPurchaseSizesDeleteOne(FoodSubcategoryID As Integer) As String
        Dim size As New FoodPurchaseSize With {.Name = "Quart", .ConversionFactor = 0.25D}
        size.AddFoodPurchaseSize(FoodSubcategoryID)
        Dim quartID = size.ID
        size.Name = "Gallon"
        size.ConversionFactor = 1D
        size.AddFoodPurchaseSize(FoodSubcategoryID)
        Dim quart As New FoodPurchaseSize With {.ID = quartID}
        quart.DeleteFoodPurchaseSize()
        Return String.Join(" ", New FoodPurchaseSize().GetPurchaseSizes(FoodSubcategoryID).Select(Function(s) s.Name))
    End Function

    ''' <summary>Saves a timeframe, counts the subcategory's timeframes, deletes it and counts again.</summary>
    Public Function SaveAndDeleteAuthorization(FoodCategoryID As Integer, FoodSubcategoryID As Integer) As String
        Dim authorization As New FoodSubcategoryAuthorization With {.FoodSubcategoryID = FoodSubcategoryID, .StartDate = Date.Today}
        Dim id = FoodSubcategoryAuthorization.SaveAuthorization(authorization, FoodCategoryID)
        Dim saved = FoodSubcategoryAuthorization.GetAuthorizations(FoodCategoryID, FoodSubcategoryID).Count
        FoodSubcategoryAuthorization.DeleteAuthorization(id, FoodCategoryID)
        Return saved & "|" & FoodSubcategoryAuthorization.GetAuthorizations(FoodCategoryID, FoodSubcategoryID).Count
    End Function

    ''' <summary>Answers whether the number is used (as an ID card) before and after issuing it, and as an EBT card after.</summary>
    Public Function IssueIDCardAndCheckNumber(CardNumber As String) As String
        Dim before = CardIssuance.IsCardNumberAlreadyUsed(CardNumber, 7)
        Call New CardIssuance().IssueIDCard(CardNumber, 77007, 1, Nothing, False)
        Return before & " " & CardIssuance.IsCardNumberAlreadyUsed(CardNumber, 7) & " " & CardIssuance.IsCardNumberAlreadyUsed(CardNumber, 1)
    End Function

    ''' <summary>Opens the family's EBT account and issues a card to it; answers both successes.</summary>
    Public Function OpenAccountAndIssueCard(WicId As Integer) As String
        Dim family As New Family With {.ID = WicId, .WicId = WicId}
        Dim parent As New ParentGuardianCareTaker With {.ID = 1, .FirstName = "Ann"}
        Dim service = DataServicesFactory.GetFoodDataService()
        Dim opened = service.CreateOrUpdateEBA(New EBTUpdateEBARequest(New Clinic With {.ID = 1}, family, Nothing, parent, Nothing))
        Dim issued = service.IssueEBTCard(New EBTCardIssuanceRequest("6001" & WicId, New Clinic With {.ID = 1}, family, Nothing, parent, Nothing))
        Return opened.IsSuccess & " " & issued.IsSuccess
    End Function

    ''' <summary>Inserts one participation covering two instruments; answers participations, entries and the participant after reading the family's entries back.</summary>
    Public Function InsertAndGroupFarmersMarketDelayedSignatures(FamilyID As Integer) As String
        Dim participation As New FarmersMarketParticipation With {.IndividualID = FamilyID}
        Dim waiting = DelayedSignatureFarmersMarketParticipation.CreateDelayedSignatureFarmersMarketParticipation(participation, New FarmersMarketFoodInstrument With {.ID = 1, .FamilyID = FamilyID})
        waiting.FarmersMarketParticipationToFarmersMarketFoodInstruments.Add(New DelayedSignatureFMFoodInstrumentFMParticipation With {.FarmersMarketFoodInstrumentID = 2, .FarmersMarketFoodInstrument = New FarmersMarketFoodInstrument With {.ID = 2, .FamilyID = FamilyID}})
        DelayedSignatureFarmersMarketParticipation.InsertParticipations(New List(Of DelayedSignatureFarmersMarketParticipation) From {waiting})
        Dim entries = DelayedSignatureFMFoodInstrumentFMParticipation.GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByFamilyID(FamilyID)
        Dim grouped = DelayedSignatureFarmersMarketParticipation.CreateDelayedSignatureFarmersMarketParticipations(entries)
        Return grouped.Count & "|" & grouped.Single().FarmersMarketParticipationToFarmersMarketFoodInstruments.Count & "|" & grouped.Single().IndividualID
    End Function

    ''' <summary>
    ''' Saves two entries of one participation on created instruments and one on an issued instrument at
    ''' clinic 5; answers the created participations found and their entries.
    ''' </summary>
    Public Function SaveAndFindDelayedSignatureParticipations(FamilyID As Integer) As String
        Dim created = FoodInstrument.IssueFoodInstruments(New List(Of FoodInstrument) From {
            New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 5, .ctFICreationStatusID = 1},
            New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 5, .ctFICreationStatusID = 1},
            New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 5, .ctFICreationStatusID = 2}}, 0D, False)
        Dim participation As New DelayedSignatureParticipation With {.IndividualID = FamilyID}
        Dim issuedParticipation As New DelayedSignatureParticipation With {.IndividualID = FamilyID + 1}
        DelayedSignatureFoodInstrumentParticipation.SaveorUpdatedelayedSignatureParticipationtoFoodinstruments(New List(Of DelayedSignatureFoodInstrumentParticipation) From {
            New DelayedSignatureFoodInstrumentParticipation With {.FoodInstrumentID = created(0).ID, .DelayedSignatureParticipation = participation},
            New DelayedSignatureFoodInstrumentParticipation With {.FoodInstrumentID = created(1).ID, .DelayedSignatureParticipation = participation},
            New DelayedSignatureFoodInstrumentParticipation With {.FoodInstrumentID = created(2).ID, .DelayedSignatureParticipation = issuedParticipation}})
        Dim found = DelayedSignatureParticipation.GetDelayedSignatureParticipationsbyFamilyIdandCreationStatus(FamilyID, Lookup.FICreationStatusEnum.Created, 5)
        Return found.Count & "|" & found.Single().ParticipationToFoodInstruments.Count
    End Function

    ''' <summary>Queues two attendees of the class; answers the outcome and the individuals queued about the class.</summary>
    Public Function QueueNutritionEducationAttendees(ClassID As Integer) As String
        Dim attendees As New List(Of NutritionEducationClassAttendee) From {
            New NutritionEducationClassAttendee With {.FamilyID = 1, .IndividualID = 77011, .NutritionEducationClassID = ClassID},
            New NutritionEducationClassAttendee With {.FamilyID = 1, .IndividualID = 77012, .NutritionEducationClassID = ClassID}}
        Dim queued = CommunicationQueue.AddOrUpdateNutritionEducationToCommunicationQueue(attendees)
        Dim aboutClass = DataServicesFactory.GetCommonDataService().GetUnsentCommunicationQueue().Where(Function(q) q.ParentID.GetValueOrDefault() = ClassID).Select(Function(q) q.IndividualID)
        Return queued & "|" & String.Join(" ", aboutClass)
    End Function

    ''' <summary>Saves two foods (of seeded subcategories) of the food package and one of another; answers the package's maximum quantities.</summary>
    Public Function SaveFoodsAndReadByClassification(FoodClassificationID As Integer) As String
        Dim foods As New List(Of Food) From {
            New Food With {.FoodClassificationID = FoodClassificationID, .FoodSubcategoryID = 4101, .MaximumQuantity = 4},
            New Food With {.FoodClassificationID = FoodClassificationID, .FoodSubcategoryID = 4103, .MaximumQuantity = 6},
            New Food With {.FoodClassificationID = FoodClassificationID + 1, .FoodSubcategoryID = 4101, .MaximumQuantity = 9}}
        Call New Food().UpdateFoodDetails(foods)
        Return String.Join(" ", Food.GetFoodsByFoodClassificationID(FoodClassificationID).Select(Function(f) f.MaximumQuantity))
    End Function

    ''' <summary>
    ''' Saves a subcategory and a return of it whose 4 cans went back to stock; answers the subcategory
    ''' read back with the return, the description found by the inventory transaction and the cans it moved.
    ''' </summary>
    Public Function SaveAndReadReturnedFormula(Seed As Integer) As String
        Dim subcategory As New FoodSubcategory With {.Description = "Soy formula " & Seed, .IsFormula = True}
        subcategory.SaveFoodSubcategory()
        Dim warehouse As New Warehouse With {.ID = Seed}
        Dim returned = warehouse.FormulaReturn(0, 0, 4)
        Dim formula As New ReturnedFormula With {.FoodSubcategoryID = subcategory.ID, .IndividualID = Seed, .ReturnedInventoryTransactionID = returned.ID}
        Dim id = ReturnedFormula.AddReturnedFormula(formula, Nothing)
        Dim readBack = ReturnedFormula.GetReturnedFormula(id)
        Dim detail = InventoryTransactionDetail.GetInventoryTransactionDetailByInventoryTransactionID(readBack.ReturnedInventoryTransactionID.Value)
        Return FoodSubcategory.GetFoodSubcategory(readBack.FoodSubcategoryID).Description & "|" &
            ReturnedFormula.GetReturnedFoodSubCategoryDescription(returned.ID) & "|" & detail.Quantity
    End Function

    ''' <summary>Saves a product for the subcategory; answers the name of the product found by it.</summary>
    Public Function SaveAndFindFormulaProduct(FoodSubcategoryID As Integer) As String
        Dim product As New Product With {.Name = "Formula " & FoodSubcategoryID, .FoodSubcategoryID = FoodSubcategoryID, .Active = True}
        product.Save()
        Return FoodIssuance.GetProductbyFoodSubcategoryID(FoodSubcategoryID).Name
    End Function

    ''' <summary>Assigns the vendor to a past (ended) and a current peer group; answers the current one.</summary>
    Public Function AssignAndReadCurrentPeerGroup(VendorID As Integer) As String
        Call New PeerGroupAssignment With {.VendorID = VendorID, .PeerGroupID = 1, .StartDate = Date.Today.AddYears(-2), .EndDate = Date.Today.AddYears(-1)}.Save()
        Call New PeerGroupAssignment With {.VendorID = VendorID, .PeerGroupID = VendorID + 1, .StartDate = Date.Today.AddYears(-1).AddDays(1)}.Save()
        Return Vendor.GetCurrentPeerGroupAssignment(VendorID).PeerGroupID.ToString()
    End Function

    ''' <summary>
    ''' Issues 2 and 3 of a subcategory as EBT in a month of its own; answers the month's issued quantity
    ''' and its subcategory.
    ''' </summary>
    Public Function IssueEBTAndSummarizeMonth(Seed As Integer) As String
        Dim subcategory As New FoodSubcategory With {.Description = "Milk " & Seed, .FoodCategoryID = Seed}
        subcategory.SaveFoodSubcategory()
        Dim monthStart As New Date(2100 + (Seed Mod 100), 1, 1)
        Dim instruments As New List(Of FoodInstrument)
        For Each quantity In {2, 3}
            Dim fi As New FoodInstrument With {.IssuedFormat = FoodInstrumentIssuedFormat.EBT, .IssuedDate = monthStart.AddDays(3), .ctFICreationStatusID = 2}
            fi.FoodInstrumentDetails.Add(New FoodInstrumentDetail With {.FoodSubcategoryID = subcategory.ID, .Quantity = quantity})
            instruments.Add(fi)
        Next
        FoodInstrument.IssueFoodInstruments(instruments, 0D, False)
        Dim issued As New List(Of CatHelper), voided As New List(Of CatHelper)
        EBTBenefitActivity.GetEBTBenefitActivityDetails(issued, voided, New ParticipationMonth With {.StartDate = monthStart, .EndDate = monthStart.AddMonths(1).AddDays(-1)}, 1)
        Return issued.Single().CatQuantity & "|" & issued.Single().SubCats.Single().FoodSubCategory.Description
    End Function

    ''' <summary>
    ''' Defines subcategory 3 of the food package (a food of it at most 4) as alternating 5 and 3, prescribes 4 of
    ''' it and of subcategory 9; answers both quantities in the January and the February benefit month.
    ''' </summary>
    Public Function AlternateFullQuantities(Seed As Integer) As String
        Call New Food().UpdateFoodDetails(New List(Of Food) From {New Food With {.FoodClassificationID = Seed, .FoodSubcategoryID = 3, .MaximumQuantity = 4}})
        FoodAlternatingQuantity.SaveAlternatingQuantityDefinition(Seed, New List(Of FoodAlternatingQuantity) From {
            New FoodAlternatingQuantity With {.FoodSubcategoryID = 3, .MaximumQuantity = 4, .Month1Quantity = 5, .Month2Quantity = 3}})
        Dim prescription As New FoodPrescription With {.IndividualID = Seed, .FoodClassificationID = Seed, .PrescriptionDate = New Date(2000, 1, 1)}
        prescription.FoodPrescriptionDetails.Add(New FoodPrescriptionDetail With {.FoodSubcategoryID = 3, .Quantity = 4})
        prescription.FoodPrescriptionDetails.Add(New FoodPrescriptionDetail With {.FoodSubcategoryID = 9, .Quantity = 4})
        prescription.Save()
        Dim prescriptions = FoodPrescription.GetFoodPrescriptions(New List(Of Integer) From {Seed}, New List(Of Date) From {New Date(2030, 1, 1), New Date(2030, 2, 1)})
        FoodAlternatingQuantity.ApplyAlternatingQuantityRules(prescriptions, New List(Of Date) From {New Date(2030, 1, 31), New Date(2030, 2, 28)})
        Return String.Join(" ", prescriptions.Select(Function(p) p.Item2.FoodPrescriptionDetails(0).Quantity & "/" & p.Item2.FoodPrescriptionDetails(1).Quantity))
    End Function

    ''' <summary>
    ''' Puts three booklets in the warehouse, reserves two, hands the first out and returns the second;
    ''' answers the reserved count, the booklets left in the warehouse and those reserved next.
    ''' </summary>
    Public Function ReserveIssueAndReturnBooklets(Seed As Integer) As String
        Dim product As New Product With {.Name = "Booklet " & Seed, .ProductTypeID = ProductTypeEnum.FarmersMarket, .Active = True}
        product.Save()
        For n As Integer = 1 To 3
            Call New Item With {.ProductID = product.ID, .WICSerialNumber = Seed & "-" & n, .WarehouseID = Seed}.Save()
        Next
        Dim reserved = Item.GetAvailableSerialNumbersCount(Seed, 2)
        Item.LowerWarehouseReservationCounts(Seed, New List(Of Item) From {reserved(0)})
        Item.ReturnWarehouseSerializedItems(Seed, New List(Of Item) From {reserved(1)})
        Dim inWarehouse = Item.GetAllAvailableFarmersMarketBookletSerialNumbers(Seed).Count
        Dim again = Item.GetAvailableSerialNumbersCount(Seed, 5)
        Return reserved.Count & "|" & inWarehouse & "|" & String.Join(" ", again.Select(Function(i) i.WICSerialNumber))
    End Function

    ''' <summary>
    ''' Saves a participation with two $5 instruments; answers whether its links name the saved
    ''' instruments and participation, and what the family's instruments are worth.
    ''' </summary>
    Public Function SaveFarmersMarketIssuance(FamilyID As Integer) As String
        Dim instruments As New List(Of FarmersMarketFoodInstrument) From {
            New FarmersMarketFoodInstrument With {.FamilyID = FamilyID, .ObligationAmount = 5D},
            New FarmersMarketFoodInstrument With {.FamilyID = FamilyID, .ObligationAmount = 5D}}
        Dim participation As New FarmersMarketParticipation With {.IndividualID = FamilyID}
        participation.ParticipationToFarmersMarketFoodInstruments.Add(New FarmersMarketFoodInstrumentParticipation)
        participation.ParticipationToFarmersMarketFoodInstruments.Add(New FarmersMarketFoodInstrumentParticipation)
        Dim saved = FarmersMarketFIAndParticipation.SaveData(New List(Of FarmersMarketFIAndParticipation) From {
            New FarmersMarketFIAndParticipation With {.FMFoodInstruments = instruments, .Participation = participation}})
        FarmersMarketFIAndParticipation.PopulateIDs(saved, instruments, New List(Of FarmersMarketParticipation) From {participation})
        Dim links = participation.ParticipationToFarmersMarketFoodInstruments
        Dim linked = participation.ID > 0 AndAlso instruments(0).ID > 0 AndAlso instruments(0).ID <> instruments(1).ID AndAlso
            links(0).FarmersMarketFoodInstrumentID = instruments(0).ID AndAlso links(1).FarmersMarketFoodInstrumentID = instruments(1).ID AndAlso
            links.All(Function(l) l.FarmersMarketParticipationID = participation.ID)
        Return linked & "|" & FarmersMarketFoodInstrument.GetFarmersMarketFoodInstrumentsByFamily(FamilyID).Sum(Function(f) f.ObligationAmount.GetValueOrDefault())
    End Function

    ''' <summary>
    ''' Saves a farmer at two markets and another farmer in the season, and the first farmer in the next
    ''' season; answers the rows found for "smith", whether they share the farmer, and their markets.
    ''' </summary>
    Public Function SaveAndSearchFarmers(SeasonID As Integer) As String
        Dim vendors As New List(Of FarmersMarketVendor) From {
            New FarmersMarketVendor With {.FarmersMarketSeasonID = SeasonID, .FarmerName = "Ann Smith", .FarmerStamp = "S" & SeasonID, .MarketName = "Oak Park", .MarketStamp = "M2" & SeasonID},
            New FarmersMarketVendor With {.FarmersMarketSeasonID = SeasonID, .FarmerName = "Ann Smith", .FarmerStamp = "S" & SeasonID, .MarketName = "Main St", .MarketStamp = "M1" & SeasonID},
            New FarmersMarketVendor With {.FarmersMarketSeasonID = SeasonID, .FarmerName = "Bob Jones", .FarmerStamp = "J" & SeasonID, .MarketName = "Main St", .MarketStamp = "M1" & SeasonID},
            New FarmersMarketVendor With {.FarmersMarketSeasonID = SeasonID + 1, .FarmerName = "Ann Smith", .FarmerStamp = "S" & SeasonID, .MarketName = "Elm Row", .MarketStamp = "M3" & SeasonID}}
        DataServicesFactory.GetFoodDataService().SaveFarmersMarketVendors(vendors)
        Dim found = FarmersMarketVendor.GetFarmersMarketInfoByCriteria("smith", "", SeasonID)
        Return found.Count & "|" & (found(0).FarmerID = found(1).FarmerID) & "|" & String.Join(" ", found.Select(Function(r) r.MarketName))
    End Function

    ''' <summary>
    ''' Aggregates 2 and 2 of a subcategory capped at 3 per instrument and 1 and 1 of one without a cap on
    ''' one day, and 1 of the first on the next day; answers the first day's quantities and the next day's.
    ''' </summary>
    Public Function AggregateAndCapBenefits(Seed As Integer) As String
        Dim capped As New FoodSubcategory With {.ID = Seed, .MaximumQuantityPerFI = 3D}
        Dim uncapped As New FoodSubcategory With {.ID = Seed + 1}
        Dim day = New Date(2030, 3, 1)
        Dim benefits As New List(Of Tuple(Of Date, List(Of FoodIssuanceAggregation))) From {
            Tuple.Create(day, New List(Of FoodIssuanceAggregation) From {New FoodIssuanceAggregation(capped, 2), New FoodIssuanceAggregation(uncapped, 1)}),
            Tuple.Create(day, New List(Of FoodIssuanceAggregation) From {New FoodIssuanceAggregation(capped, 2), New FoodIssuanceAggregation(uncapped, 1)}),
            Tuple.Create(day.AddMonths(1), New List(Of FoodIssuanceAggregation) From {New FoodIssuanceAggregation(capped, 1)})}
        Dim result = FoodIssuance.ApplyFoodDistributionRulesAndAggregateBenefits(benefits)
        Return String.Join(" ", result(0).Item2.Select(Function(a) a.Quantity)) & "|" & String.Join(" ", result(1).Item2.Select(Function(a) a.Quantity))
    End Function


    ''' <summary>
    ''' Issues an EBT card to the family's account and a card to its farmers' market (FMNP) account, as the
    ''' card screens do; the EBT cards listed (number and holder), then the market cards listed.
    ''' </summary>
    Public Function IssueAndListCards(FamilyID As Integer) As String
        Dim service = DataServicesFactory.GetFoodDataService()
        Dim parent As New ParentGuardianCareTaker With {.ID = FamilyID, .FirstName = "Ann", .LastName = "Lee"}
        Dim family As New Family With {.ID = FamilyID, .WicId = FamilyID.ToString(), .ParentGuardian1 = parent, .ParentGuardian1ID = parent.ID}
        DataServicesFactory.GetFamilyDataservice().SaveFamily(family)
        service.CreateOrUpdateEBA(New EBTUpdateEBARequest(New Clinic With {.ID = 1}, family, Nothing, parent, Nothing))
        Assert.True(service.IssueEBTCard(New EBTCardIssuanceRequest("6001" & FamilyID, New Clinic With {.ID = 1}, family, Nothing, parent, Nothing)).IsSuccess)
        service.SaveFarmersMarketEBANumber(New FarmersMarketEBANumber With {.FamilyID = FamilyID, .FMNPAccountNumber = "FM" & FamilyID})
        Dim market As New Family With {.ID = FamilyID, .WicId = "FM" & FamilyID}
        service.CreateOrUpdateEBA(New EBTUpdateEBARequest(New Clinic With {.ID = 1}, market, Nothing, parent, Nothing))
        Dim request As New EBTCardIssuanceRequest("6002" & FamilyID, New Clinic With {.ID = 1}, market, Nothing, parent, Nothing) With {.FamilyIdentifier = "FM" & FamilyID}
        Assert.True(service.IssueEBTCard(request).IsSuccess)
        Dim cards = service.GetCardIssuances(New EBTCardIssuanceFilter(family, True, True)).CardIssuances.Select(Function(c) c.Item2.CardNumber & " " & c.Item2.CardHolderName)
        Dim marketCards = service.GetFarmersMarketCardIssuances(New EBTCardIssuanceFilter(market, True, True)).CardIssuances.Select(Function(c) c.Item2.CardNumber)
        Return String.Join(",", cards) & "|" & String.Join(",", marketCards)
    End Function

    ''' <summary>Whether the void screen offers the seeded void reasons and the override screen reasons that say whether a vendor is named.</summary>
    Public Function SeededReasons() As String
        Dim voidReasons = Lookup.FIVoidReason.GetActiveFIVoidReasons().Select(Function(r) r.Name).ToList()
        Return (voidReasons.Contains("Lost") AndAlso voidReasons.Contains("Issued in error")).ToString() & "|" &
               Tormevo.Model.Configuration.Current.FIOverridePaymentReasons.Any(Function(r) r.SelectVendor.GetValueOrDefault()).ToString()
    End Function

    ''' <summary>
    ''' Search Approved Food for the Milk category after an ended milk subcategory is saved: whether Whole milk, Low-fat milk
    ''' and the ended one are found, all / active only.
    ''' </summary>
    Public Function SearchMilk(Seed As Integer) As String
        Call New FoodSubcategory With {.FoodCategoryID = 401, .Description = "Chocolate milk " & Seed, .EndDate = Date.Today.AddDays(-1)}.SaveFoodSubcategory()
        Dim found = New FoodSubcategory().SearchFoodByName("Milk", Nothing).OrderBy(Function(o) o.Description)
        Dim active = found.Where(Function(f) f.IsActiveNow)
        Return String.Join(" ", {"Whole milk", "Low-fat milk", "Chocolate milk " & Seed}.Select(Function(d) found.Any(Function(f) f.Description = d) & "/" & active.Any(Function(f) f.Description = d)))
    End Function

    ''' <summary>
    ''' Maintain Approved Food Products on Infant cereal, opened and saved as the page does: its category and the distribution
    ''' rule the page sets apart (ID 3); then, with Breakfast cereal its optional subcategory and its foods' medical-documentation
    ''' quantity 30, read back: the optional subcategory, whether it has an alternate, its aggregation flag, its foods' quantities.
    ''' </summary>
    Public Function MaintainInfantCereal() As String
        Dim subcategory = FoodSubcategory.GetFoodSubcategoryMaintenanceONLY(4104)
        Dim rule = Tormevo.Model.Configuration.Current.FoodDistributionRules.Where(Function(r) r.ID = 3).First()
        Dim foods = Food.GetFoodsBySubcategoryMaintenanceONLY(subcategory.ID)
        foods.ForEach(Sub(f) f.MedicalDocumentationQuantity = 30)
        subcategory.ChooseOptionalSubcategory = 4103
        Call New Food().UpdateFoodDetails(foods)
        subcategory.SaveFoodSubcategory()
        Dim kept = FoodSubcategory.GetFoodSubcategoryMaintenanceONLY(4104)
        Return subcategory.FoodCategory.Description & " " & rule.Name & "|" & FoodSubcategory.GetFoodSubcategory(kept.ChooseOptionalSubcategory.Value).Description & " " &
            kept.AlternateSubcategory.HasValue & " " & kept.ExcludeFromFamilyAggregation & "|" &
            String.Join(",", Food.GetFoodsBySubcategoryMaintenanceONLY(4104).Select(Function(f) f.MaximumQuantity & "/" & f.MedicalDocumentationQuantity))
    End Function

    ''' <summary>
    ''' Edit Category Maximums' loads as the page makes them, by the seeded categories' IDs: Pregnant (age 7, amount 1) and as a
    ''' mother of multiples, Breastfeeding (7, 1), Postpartum (7, 1), Infant (1 to 3 months, full formula), Child (1 year, 1):
    ''' each package with its count of foods; then the multiples' milk saved at maximum 6 and medical documentation 5, read
    ''' back with its initial quantity.
    ''' </summary>
    Public Function CategoryMaximums() As String
        Dim category = Function(Name As String) Tormevo.Model.Configuration.Current.WICCategories.Single(Function(w) w.Name = Name).ID
        Dim packages = {FoodClassificationCalculation.GetFoodClassification(category("Pregnant"), 7, 1, False), FoodClassificationCalculation.GetFoodClassification(category("Pregnant"), 7, 1, True),
            FoodClassificationCalculation.GetFoodClassification(category("Breastfeeding"), 7, 1, False), FoodClassificationCalculation.GetFoodClassification(category("Postpartum"), 7, 1, False),
            FoodClassificationCalculation.GetFoodClassification(category("Infant"), 2, 5, False), FoodClassificationCalculation.GetFoodClassification(category("Child"), 5, 1, False)}
        Dim loaded = String.Join(" ", packages.Select(Function(p) p.ID & ":" & Food.GetFoodsByFoodClassificationIDMaintenanceONLY(p.ID).Count))
        Food.UpdateFoodListByFoodCategory(packages(1).ID, 401, 6, 5)
        Dim milk = Food.GetFoodsByFoodClassificationIDMaintenanceONLY(packages(1).ID).Single(Function(f) f.FoodCategoryID = 401)
        Return loaded & "|" & milk.MaximumQuantity & " " & milk.MedicalDocumentationQuantity & " " & milk.InitialQuantity
    End Function

    ''' <summary>
    ''' The default food packages of a pregnant woman, an infant of two months on full formula and a child of three (by the food
    ''' age category of their age): each one's default foods with their initial quantities.
    ''' </summary>
    Public Function DefaultPackages() As String()
        Dim foodsOf = Function(Person As Individual, Category As WicCategory, FormulaGivenAmountID As Integer)
                          Dim age = New FoodClassificationCalculation(Person, Nothing, Date.Today).DetermineAgeCategory()
                          Dim package = FoodClassificationCalculation.GetFoodClassification(Category, age.ID, FormulaGivenAmountID, False)
                          Return String.Join(",", Food.GetDefaultFoodPrescription(package.ID).Select(Function(f) f.GetFoodSubcategory().Description & " " & f.InitialQuantity))
                      End Function
        Return {foodsOf(New Woman With {.DateOfBirth = Date.Today.AddYears(-25)}, WicCategory.Pregnant, 1),
                foodsOf(New Child With {.DateOfBirth = Date.Today.AddMonths(-2)}, WicCategory.Infant, 5),
                foodsOf(New Child With {.DateOfBirth = Date.Today.AddYears(-3)}, WicCategory.Child, 1)}
    End Function

    ''' <summary>
    ''' The standard packages Generate Manual FIs and Vendor Food Instrument Generation offer, each with the foods of its
    ''' instruments (those of an initial quantity): initial / maximum / medical-documentation quantity.
    ''' </summary>
    Public Function StandardPackages() As String()
        Return FoodIssuance.GetStandardPackageTypes().Select(Function(t) t.Name & ": " & String.Join(",",
            Food.GetDefaultFoodPrescription(DataServicesFactory.GetFoodDataService().GetManualTemplate(t.ID).FoodClassificationID.Value).
                Select(Function(f) f.GetFoodSubcategory().Description & " " & f.InitialQuantity & "/" & f.MaximumQuantity & "/" & f.MedicalDocumentationQuantity.Value))).ToArray()
    End Function

    ''' <summary>
    ''' A family made by intake with a certified pregnant woman, issued as Prepare Farmers Market FIs issues on farmers' market
    ''' EBT: the season's period open today (the state's first redemption day of the fiscal year passed), the family's checks
    ''' (its members' benefits up to the family maximum, in the year's denomination), the family's FMNP account opened, one
    ''' instrument of her benefit with her participation, sent to EBT. Answers the checks, the instrument and whether EBT took it, her
    ''' participations in the period and the members eligible afterwards.
    ''' </summary>
    Public Function IssueFarmersMarketEBT(LastName As String) As String
        Dim clinic = AppUser.GetLoggedInUserLocations(1, False).Item1.Single(Function(c) c.ID = 1) ' Clinic.Current once signed in there
        Dim created As New Family With {.ClinicID = 1, .lkLanguageSpokenID = clinic.Configuration.lkLanguageSpokenID, .PhysicalAddress = New Address With {.CountyID = 1},
            .ParentGuardian1 = New ParentGuardianCareTaker With {.FirstName = "Fay", .LastName = LastName}}
        Dim woman As New Woman With {.FirstName = "Fay", .LastName = LastName, .DateOfBirth = #1994-04-04#, .IsWoman = True, .WicCategory = WicCategory.Pregnant}
        Assert.True(created.SaveFamilyAndIndividuals(New List(Of Individual) From {woman}))
        DataServicesFactory.GetCertificationDataService().SaveCertification(New Certification With {.IndividualID = woman.ID, .StartDate = Date.Today, .EndDate = Date.Today.AddMonths(6)})
        Dim family = Tormevo.Model.Family.GetFamily(created.ID)

        Dim season = FoodIssuance.DetermineIfClinicIsInAFarmersMarketSeason(1)
        Dim members = FoodIssuance.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(family)
        Dim state = FoodIssuance.GetFarmersMarketStateEligibilityforCurrentYear()
        ' The page reads the state's rules of FiscalYear.GetCurrent(Federal); SignInTests saves another federal year covering today.
        Dim rules = FiscalYear.GetFederal().Where(Function(y) y.StartDate <= Date.Today AndAlso Date.Today <= y.EndDate).
            Select(Function(y) FarmersMarketStateEligibility.GetFarmersMarketStateEligibility(y.ID, clinic.LocalAgency.StateAgencyID)).First(Function(e) e IsNot Nothing)
        Assert.True(SystemConfiguration.Current.IsFMEBT AndAlso Date.Today >= rules.AvailableStartDate)
        Dim period = season.FarmersMarketRedemptionPeriods.Where(Function(p) p.RedemptionPeriodEndDate >= Date.Today).OrderBy(Function(p) p.RedemptionPeriodStartDate).First()
        Dim checks = Convert.ToInt32(Math.Min(members.Sum(Function(m) CDec(m.MaximumBenefit)), state.MaximumFamilyBenefit.Value) / state.CheckDenomination)

        Dim service = DataServicesFactory.GetFoodDataService()
        Dim member = members.Single()
        Dim account = "M" & member.Individual.Family.WicId
        If service.GetFarmersMarketEBANumber(Nothing, Nothing, Nothing, account).Count = 0 AndAlso service.SaveFarmersMarketEBANumber(New FarmersMarketEBANumber(family.ID, 0, account)) Then
            service.CreateOrUpdateEBA(New EBTUpdateEBARequest(clinic, family, family.AllIndividuals.FirstOrDefault(), family.ParentGuardian1, family.Proxy1) With {.FamilyIdentifier = service.GetFarmersMarketEBANumber(Nothing, family.ID, Nothing, "").First().FMNPAccountNumber})
        End If
        Dim instrument As New FarmersMarketFoodInstrument With {.FirstUseDate = Date.Now, .LastUseDate = Date.Now.AddDays(30), .ExpirationDate = Date.Today.AddDays(65), .ObligationAmount = CDec(member.MaximumBenefit),
            .IssuedDate = Date.Today, .FamilyID = family.ID, .IndividualID = member.Individual.ID, .ClinicID = 1, .PrintName = family.ParentGuardian1.FullName, .FICreationStatusID = 3}
        Dim participation As New FarmersMarketParticipation With {.FarmersMarketRedemptionPeriodID = period.ID, .IndividualID = member.Individual.ID, .ClinicID = family.ClinicID, .FamilyCountyID = family.PhysicalAddress.CountyID,
            .PriorityLevelID = Tormevo.Model.Configuration.Current.PriorityLevels(0).ID,
            .FoodClassificationID = FoodClassification.GetAll().Where(Function(fc) fc.ctWicCategoryID = CInt(member.Individual.GetWICCategory())).OrderByDescending(Function(fc) fc.ctFoodAgeCategoryID).ThenBy(Function(fc) fc.ID).First().ID}
        participation.ParticipationToFarmersMarketFoodInstruments.Add(New FarmersMarketFoodInstrumentParticipation)
        Dim saved = FarmersMarketFIAndParticipation.SaveData(New List(Of FarmersMarketFIAndParticipation) From {New FarmersMarketFIAndParticipation With {.FMFoodInstruments = {instrument}.ToList(), .Participation = participation}})
        FarmersMarketFIAndParticipation.PopulateIDs(saved, {instrument}.ToList(), {participation}.ToList())
        Dim sent = service.IssueFMEBTFoodBenefitsByFamilyIdentifier(1, family.ClinicID, "M" & family.WicId, instrument, FoodInstrumentTypeEnum.FMNP)

        Dim issued = FarmersMarketFoodInstrument.GetFarmersMarketFoodInstrumentsByFamily(family.ID).Single()
        Return checks & " checks|" & issued.ObligationAmount.Value.ToString("0") & " accepted " & (Not sent.IsUnrecoverableFailure) & "|" &
            FoodIssuance.GetCurrentFarmersMarketFoodInstrumentParticipations(family.ID).Where(Function(p) p.FarmersMarketRedemptionPeriodID = period.ID).Count() & " participation|" &
            FoodIssuance.GetEligibleFarmersMarketFoodInstrumentIssuanceMembers(family).Count & " eligible"
    End Function
End Class
