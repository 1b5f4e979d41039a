''' <summary>
''' The food benefit screens' jobs (card replacement, issuance, month-end close, void details, vendor
''' purchases), through the model's business objects against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class FoodIssuanceJoinsTests

    Private ReadOnly m_Client As FoodIssuanceJoinsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FoodIssuanceJoinsClient)()
    End Sub

    ''' <summary>Issue EBT card, Replace with a reason: the new card is listed and the old one is listed only as deactivated, for that reason.</summary>
    <Fact>
    Public Sub ReplacedCardIsListedAndOldOneIsNot()
        Assert.Equal("600227101|600127101 Lost", m_Client.ReplaceCard(FamilyID:=27101))
    End Sub

    ''' <summary>EBT month-end close: an unpaid expired instrument of the open month is counted, a paid one and one still usable are not.</summary>
    <Fact>
    Public Sub UnpaidInstrumentOfOpenMonthIsCounted()
        Assert.Equal(1, m_Client.ExpiredCount(ParticipationMonthID:=27201))
    End Sub

    ''' <summary>Prepare food instruments, Issue: the issued instrument's foods show in its month's benefit summary.</summary>
    <Fact>
    Public Sub IssuedInstrumentAppearsInItsMonthsBenefitSummary()
        Assert.Equal("3", m_Client.IssueAndSummarize())
    End Sub

    ''' <summary>Search EBT transactions by vendor: a redemption row carries the purchases type and opens its purchase lines.</summary>
    <Fact>
    Public Sub RedemptionRowOpensAsPurchase()
        Assert.Equal("True 1 Purchase", m_Client.SeededRedemptionRow())
    End Sub

    ''' <summary>Food instrument details (from Void FI): a voided instrument shows the reason it was voided for.</summary>
    <Fact>
    Public Sub VoidedInstrumentShowsItsVoidReason()
        Assert.Equal("Stolen", m_Client.VoidAndReadReason(FamilyID:=27401, VoidReasonID:=2002))
    End Sub

End Class

''' <summary>The calls of FoodIssuanceJoinsTests, made in the client's domain.</summary>
Public Class FoodIssuanceJoinsClient
    Inherits MarshalByRefObject

    ''' <summary>Issues a card to the family's account and replaces it for the first active reason offered (as the card screen does): "listed cards|deactivated cards with their reasons".</summary>
    Public Function ReplaceCard(FamilyID As Integer) As String
        Dim service = DataServicesFactory.GetFoodDataService()
        Dim parent As New ParentGuardianCareTaker With {.ID = FamilyID, .FirstName = "Ann"}
        Dim family As New Family With {.ID = FamilyID, .WicId = FamilyID.ToString(), .ParentGuardian1 = parent, .ParentGuardian1ID = parent.ID}
        DataServicesFactory.GetFamilyDataservice().SaveFamily(family)
        service.CreateOrUpdateEBA(New EBTUpdateEBARequest(New Clinic With {.ID = 1}, family, Nothing, parent, Nothing))
        service.IssueEBTCard(New EBTCardIssuanceRequest("6001" & FamilyID, New Clinic With {.ID = 1}, family, Nothing, parent, Nothing))
        Dim old = service.GetCardIssuances(New EBTCardIssuanceFilter(family, True, True)).CardIssuances.Single().Item2
        Dim reason = Configuration.Current.DeactivateReason.First(Function(r) r.IsActive)
        Assert.True(service.ReplaceEBTCard(New EBTCardReplacementRequest(old.CardNumber, "6002" & FamilyID, New Clinic With {.ID = 1}, family, Nothing, old.ParentGuardianCareTaker, Nothing, old.ID, CShort(reason.ID))).IsSuccess)
        Dim cards = service.GetCardIssuances(New EBTCardIssuanceFilter(family, True, True))
        Return String.Join(",", cards.CardIssuances.Select(Function(c) c.Item1)) & "|" & String.Join(",", cards.CardDeactivations.Select(Function(d) d.CardNumberAsReturnedByEBTSystem & " " & d.DeactivateReason.Name))
    End Function

    ''' <summary>Two expired instruments of the month, one unpaid and one paid, and an unpaid one still usable: the expired count of the close.</summary>
    Public Function ExpiredCount(ParticipationMonthID As Integer) As Integer
        For Each paid In {CType(Nothing, Decimal?), 5D}
            DataServicesFactory.GetFoodDataService().SaveFoodInstrument(1, New FoodInstrument With {.ClinicID = 1, .ParticipationMonthID = ParticipationMonthID, .PaidAmount = paid, .IsExpired = True})
        Next
        DataServicesFactory.GetFoodDataService().SaveFoodInstrument(1, New FoodInstrument With {.ClinicID = 1, .ParticipationMonthID = ParticipationMonthID, .LastUseDate = Date.Today.AddDays(10)})
        Return FoodIssuance.GetTotalFoodInstrumentsExpired(ParticipationMonthID, 1)
    End Function

    ''' <summary>Issues an instrument (3 of a new subcategory) first usable in March 2027 as the issuance does; its quantity in March's summary of benefits issued.</summary>
    Public Function IssueAndSummarize() As String
        Dim SubcategoryID = DataServicesFactory.GetFoodDataService().SaveFoodSubcategory(New FoodSubcategory With {.FoodCategoryID = 27301, .Description = "Cheese"})
        Dim parameter As New FoodIssuanceParameter With {.ClinicID = 1}
        parameter.FoodInstrumentsNormal.Add(New FoodInstrument With {.ClinicID = 1, .FirstUseDate = #3/10/2027#, .LastUseDate = #4/9/2027#, .IssuedDate = Date.Now,
            .FoodInstrumentDetails = New List(Of FoodInstrumentDetail) From {New FoodInstrumentDetail With {.FoodSubcategoryID = SubcategoryID, .Quantity = 3}}})
        FoodIssuanceParameter.ReplacementIssuance(1, New List(Of FoodIssuanceParameter) From {parameter})
        Dim march = DataServicesFactory.GetFoodDataService().GetParticipationMonthsInRange(3, 2027, 3, 2027).Single()
        Dim issued As New List(Of CatHelper), voided As New List(Of CatHelper), redeemed As New List(Of CatHelper)
        MonthEndClose.GetFoodBenefitDetails(issued, voided, redeemed, march, 1)
        Return String.Join(",", issued.SelectMany(Function(c) c.SubCats).Where(Function(s) s.FoodSubCategory.ID = SubcategoryID).Select(Function(s) s.DisplayOfSubCatQuantity))
    End Function

    ''' <summary>The seeded redemption's row in the vendor search of its day: "is a purchase, purchase lines, its transaction type as the override pages name it".</summary>
    Public Function SeededRedemptionRow() As String
        Dim rows = EBTRedemptionTransaction.GetAllEBTTransactionDetailsForVendorView(New EBTTransactionByVendorSearchCriteria With {.StartDate = #1/15/2025#, .EndDate = #1/15/2025#, .StartRow = "1", .TakeRecordCount = 30})
        Dim row = rows.Single(Function(r) r.ActivityId = 27001)
        Dim purchase = New EBTRedemptionTransaction().GetEBTRedemptionTransactionDetails(row.ActivityId).Item1
        Return (row.ActivityTypeID = JournalActivityTypes.Purchases) & " " & purchase.EBTRedemptionTransactionDetails.Count & " " &
            Configuration.Current.EBTRedemptionTransactionTypes.Where(Function(t) t.ID = purchase.ctEBTRedemptionTransactionTypeID).FirstOrDefault.Name
    End Function

    ''' <summary>Voids an instrument of the family for the reason; the void reason the details screen reads.</summary>
    Public Function VoidAndReadReason(FamilyID As Integer, VoidReasonID As Integer) As String
        Dim instrument As New FoodInstrument With {.FamilyID = FamilyID, .ClinicID = 1, .IssuedDate = Date.Today}
        instrument.Save(1)
        FoodIssuance.VoidSelectedFoodInstruments(1, New List(Of Integer) From {instrument.ID}, VoidReasonID, Date.Today)
        Return FoodIssuance.GetFoodInstrumentVoid(instrument.ID).FIVoidReason.Name
    End Function

End Class
