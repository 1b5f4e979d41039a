''' <summary>
''' The finance, inventory and caseload screens' jobs, through the model's business objects against the stand-in.
''' </summary>
<Collection("DataServices")>
Public Class FinanceAreaTests

    Private ReadOnly m_Client As FinanceAreaClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of FinanceAreaClient)()
    End Sub

    ''' <summary>Add/edit inventory product: the product's food subcategory link is saved, found again and moved to another subcategory.</summary>
    <Fact>
    Public Sub ProductSubcategoryLinkIsFoundByProduct()
        Assert.Equal("81", m_Client.LinkProductToSubcategory(ProductID:=7701, SubcategoryID:=81))
        Assert.Equal("82", m_Client.LinkProductToSubcategory(ProductID:=7701, SubcategoryID:=82))
        Assert.Equal("", m_Client.LinkedSubcategory(ProductID:=7702))
    End Sub

    ''' <summary>EBCI invoice adjustment and Manage EBCI: the saved adjustments of an invoice add up.</summary>
    <Fact>
    Public Sub InvoiceAdjustmentsAddUp()
        m_Client.Adjust(InvoiceID:=5501, Amount:=75D)
        m_Client.Adjust(InvoiceID:=5501, Amount:=25.5D)
        m_Client.Adjust(InvoiceID:=5502, Amount:=10D)
        Assert.Equal(100.5D, m_Client.TotalAdjustment(5501))
    End Sub

    ''' <summary>Configure initial obligation percentage: the percentages saved are listed by their calculation date.</summary>
    <Fact>
    Public Sub ObligationPercentagesGoByCalculationDate()
        m_Client.SavePercentage(#1/15/2031#, 0.4D)
        m_Client.SavePercentage(#1/15/2031#, 0.6D)
        m_Client.SavePercentage(#2/15/2031#, 0.9D)
        Assert.Equal(#2/15/2031#, m_Client.LatestCalculationDate())
        Assert.Equal({0.4D, 0.6D}, m_Client.PercentagesOn(#1/15/2031#))
    End Sub

    ''' <summary>Chart of accounts: a chart row keeps its level codes, and one without the expense flag counts as revenue.</summary>
    <Fact>
    Public Sub ChartRowKeepsLevelsAndUnflaggedRowIsRevenue()
        Assert.Equal("Admin|100-200", m_Client.SaveChartRow(FiscalYearID:=6601))
    End Sub

    ''' <summary>Fund selector: the calendar and agency fiscal years are those of their year types.</summary>
    <Fact>
    Public Sub FiscalYearsOfEachKind()
        Assert.Equal({2032, 2033}, m_Client.CalendarAndAgencyYears(2032, 2033))
    End Sub

    ''' <summary>Fund breakdown by grant: a local agency sees its amount in the fund's latest allocation.</summary>
    <Fact>
    Public Sub LocalAgencyBreakdownIsItsLatestAllocation()
        Assert.Equal(3000D, m_Client.LocalAgencyBreakdown(FundID:=8801, FiscalYearID:=8802, LocalAgencyID:=3))
    End Sub

    ''' <summary>Communication journal entry: the queued communication's result tells when and how it was sent, with the document.</summary>
    <Fact>
    Public Sub CommunicationResultShowsHowItWasSent()
        Assert.Equal("Email, Phone|<doc/>|Answered", m_Client.SendAndReadResult())
    End Sub

    ''' <summary>Issue stamp: the new WIC ID goes into the vendor's WIC ID history.</summary>
    <Fact>
    Public Sub NewStampIsTheVendorsWicID()
        Assert.Equal("54321", m_Client.IssueStamp(VendorID:=9901, WicId:="54321"))
    End Sub

    ''' <summary>Inventory audit: the audit is saved with its lines and header, and a UPC already on it can't be added again.</summary>
    <Fact>
    Public Sub AuditKeepsItsLinesAndRefusesADuplicateUpc()
        Assert.Equal("1|4|False|True", m_Client.SaveAuditWithUpc(UpcID:=4401, StatusID:=4))
    End Sub

    ''' <summary>Inventory audit close: the vendor has an open inventory audit until the audit of its investigation is completed.</summary>
    <Fact>
    Public Sub VendorHasOpenAuditUntilItIsCompleted()
        Assert.Equal("True|False", m_Client.OpenAuditBeforeAndAfterCompletion(VendorID:=9902))
    End Sub

    ''' <summary>Caseload eligibility data set: the detail rows are filtered by the zip code typed (zip, or zip and plus-four).</summary>
    <Fact>
    Public Sub EligibleDetailsAreFilteredByZipCode()
        Dim id = m_Client.SaveZipDataSet()
        Assert.Equal({10}, m_Client.CountsForZip(id, "46201"))
        Assert.Equal({20}, m_Client.CountsForZip(id, "462021234"))
    End Sub

    ''' <summary>Caseload allocation: a formula's placeholders are counted by kind and worked out over the saved caseload of the agency.</summary>
    <Fact>
    Public Sub CaseloadFormulaRunsOverTheSavedCaseload()
        Assert.Equal("1|0|130", m_Client.RunCaseloadFormula(LocalAgencyID:=7711, FiscalYearID:=7712))
    End Sub

    ''' <summary>Year-end closing: the unallocated transactions are those of the category in the fiscal year not allocated yet.</summary>
    <Fact>
    Public Sub UnallocatedTransactionsOfTheCategoryAndYear()
        Assert.Equal({40D}, m_Client.UnallocatedAmounts(2043))
    End Sub

    ''' <summary>Manage grant: state Farmers Market admin funds match the federal ones when they reach the configured percent.</summary>
    <Fact>
    Public Sub StateFMAdminFundsMatchAtTheConfiguredPercent()
        Assert.Equal("True|False", m_Client.MatchingStateFunds(StateAgencyID:=7721, FundID:=7722, FiscalYearID:=7723))
    End Sub

    ''' <summary>Local agency NSA charts: the agency's NSA expenditures are summed by month of the fiscal year.</summary>
    <Fact>
    Public Sub NSACostIsSummedByMonth()
        Assert.Equal("7731:10=150|7731:11=70", m_Client.NSACostByMonth(LocalAgencyID:=7731, EndYear:=2041))
    End Sub

    ''' <summary>Federal financial report SF-425: the fund's grants, the federal funds authorized and the expenditures of the period.</summary>
    <Fact>
    Public Sub SF425FiguresComeFromTheSavedGrantsAndSpending()
        Assert.Equal("2|False|1500|200|1300", m_Client.SF425Figures(StateAgencyID:=7741, FundID:=7742, EndYear:=2042))
    End Sub

    ''' <summary>Caseload eligibility data set: an uploaded CSV file is saved as a data set with its rows.</summary>
    <Fact>
    Public Sub UploadedCsvBecomesADataSetWithItsRows()
        Assert.Equal("True|12|34", m_Client.UploadEligibleCsv())
    End Sub

    ''' <summary>Generate FNS-798: an uploaded report file replaces the content of the saved report of that name.</summary>
    <Fact>
    Public Sub UploadedFNS798FileReplacesTheSavedReportsContent()
        Assert.Equal("File was imported successfully.|edited|True", m_Client.UploadFNS798(ParticipationMonthID:=7751))
    End Sub

    ''' <summary>Inventory audit: an assessed violation with a disqualifying penalty leads to a disqualification.</summary>
    <Fact>
    Public Sub DisqualifyingViolationLeadsToDisqualification()
        Assert.Equal("DisqualificationIllegalCompliance|None", m_Client.NavigationAfterAssessment())
    End Sub

    ''' <summary>Month-end closing: the agency's closed months are those closed and not reopened.</summary>
    <Fact>
    Public Sub ClosedMonthsLeaveOutReopenedOnes()
        Assert.Equal("7761|7761|False", m_Client.ClosedMonths(StateAgencyID:=7760))
    End Sub

    ''' <summary>Search inventory requests: the requests to the warehouse in the status chosen, with the status's name.</summary>
    <Fact>
    Public Sub TransferRequestsAreFoundByWarehouseAndStatus()
        Assert.Equal("Approved", m_Client.SearchTransferRequests(ToWarehouseID:=7771))
    End Sub

    ''' <summary>Breast pump and transfer screens: an item's inventory transactions come back in order, with their types.</summary>
    <Fact>
    Public Sub ItemTransactionsComeBackInOrderWithTheirTypes()
        Assert.Equal("10,7", m_Client.ItemTransactionTypes(WarehouseID:=7781, ItemID:=7782))
    End Sub


    ''' <summary>Request search: no status or product type picked (Nothing) finds the requests of every status.</summary>
    <Fact>
    Public Sub TransferRequestSearchWithNothingPickedFindsEveryStatus()
        Assert.Equal("Approved,Request New", m_Client.SearchTransferRequestsWithNothingPicked(ToWarehouseID:=3171))
    End Sub

    ''' <summary>Breast pump return: the loan contact carries its issuance transaction (the type the return screen reads, the warehouse, the item).</summary>
    <Fact>
    Public Sub BreastPumpContactCarriesItsIssuanceTransaction()
        Assert.Equal("7 3172 BP-3173", m_Client.IssueBreastPumpAndReadContact(WarehouseID:=3172, ItemID:=3173, IndividualID:=3174))
    End Sub

    ''' <summary>Issuing the item to the family that reserved it releases the reservation; a transfer puts the item in the other warehouse.</summary>
    <Fact>
    Public Sub IssuingAReservedItemReleasesItAndATransferMovesIt()
        Assert.Equal(0, m_Client.ReserveThenIssue(WarehouseID:=3175, ItemID:=3176, FamilyID:=3177))
        Assert.Equal(3179, m_Client.TransferItem(FromWarehouseID:=3178, ToWarehouseID:=3179, ItemID:=3180))
    End Sub

    ''' <summary>Month-end close: the month's food benefits come back issued and redeemed, by food category.</summary>
    <Fact>
    Public Sub MonthEndCloseListsTheMonthsBenefitsByCategory()
        Assert.Equal("2 5|0|1 2", m_Client.MonthBenefitSummaries(ParticipationMonthID:=3181, SubcategoryID:=3182))
    End Sub

    ''' <summary>Manage Grant: a new grant of the first seeded grant type saves and is found by that type, with no documents or letters yet.</summary>
    <Fact>
    Public Sub NewGrantIsFoundByTheTypeChosen()
        Assert.Equal("1|Grant 4301|0|0", m_Client.SaveNewGrant("Grant 4301"))
    End Sub

    ''' <summary>
    ''' Maintain Chart of Accounts, then Record Reserve or Encumbrance: an entry of the seeded fund in the current state fiscal
    ''' year is the program level of a reserve and of an encumbrance (by the seeded method) in the year the reserve page takes.
    ''' </summary>
    <Fact>
    Public Sub ChartEntryTakesAReserveAndAnEncumbrance()
        Assert.Equal("250|100 by 1", m_Client.ReserveAndEncumber(LocalAgencyID:=1))
    End Sub

    ''' <summary>Case sanction with a claim, then Participant Collections: the claim is listed, and an adjustment of the seeded type lowers it and is named by that type.</summary>
    <Fact>
    Public Sub ClaimIsListedAndAdjusted()
        Assert.Equal("100|75|Adjustment", m_Client.AdjustClaim(WICID:=4302, Claim:=100D, Adjustment:=-25D))
    End Sub

End Class

''' <summary>The calls of FinanceAreaTests, made in the client's domain.</summary>
Public Class FinanceAreaClient
    Inherits MarshalByRefObject

    ''' <summary>Links the product to the subcategory as the popup does (the existing link changed, or a new one); returns the link read back.</summary>
    Public Function LinkProductToSubcategory(ProductID As Integer, SubcategoryID As Integer) As String
        Dim link = FoodSubcategoryProduct.GetFoodSubcategoryToProductbyProductId(ProductID)
        If link IsNot Nothing Then
            link.FoodSubcategoryID = SubcategoryID
        Else
            link = New FoodSubcategoryProduct With {.ProductID = ProductID, .FoodSubcategoryID = SubcategoryID}
        End If
        link.Save()
        Return LinkedSubcategory(ProductID)
    End Function

    Public Function LinkedSubcategory(ProductID As Integer) As String
        Dim link = FoodSubcategoryProduct.GetFoodSubcategoryToProductbyProductId(ProductID)
        Return If(link Is Nothing, "", CStr(link.FoodSubcategoryID))
    End Function

    Public Sub Adjust(InvoiceID As Integer, Amount As Decimal)
        Call New StateAgencyInvoiceAdjustment With {.StateAgencyInvoiceID = InvoiceID, .Amount = Amount, .AdjustmentDate = Date.Today}.SaveAdjustment()
    End Sub

    Public Function TotalAdjustment(InvoiceID As Integer) As Decimal
        Return StateAgencyInvoiceAdjustment.GetTotalAdjustmentAmount(InvoiceID)
    End Function

    Public Sub SavePercentage(CalculationDate As Date, Percentage As Decimal)
        Call New ObligationRedemptionPercentage With {.CalculationDate = CalculationDate, .RedemptionPercentage = Percentage}.Save()
    End Sub

    Public Function LatestCalculationDate() As Date
        Return ObligationRedemptionPercentage.GetObligationRedemptionPercentageCalCulationDates().First()
    End Function

    Public Function PercentagesOn(CalculationDate As Date) As Decimal()
        Return ObligationRedemptionPercentage.GetObligationRedemptionPercentagesbyCalculationDate(CalculationDate).Select(Function(p) p.RedemptionPercentage).ToArray()
    End Function

    ''' <summary>Saves an expense row and a row without the flag; returns the revenue row's level 1 name and its key.</summary>
    Public Function SaveChartRow(FiscalYearID As Integer) As String
        Call New LevelInfo With {.FiscalYearID = FiscalYearID, .IsExpense = True, .Level1 = New Level1 With {.Name = "Food", .Code = "900"}}.Save()
        Call New LevelInfo With {.FiscalYearID = FiscalYearID, .IsExpense = Nothing,
                                 .Level1 = New Level1 With {.Name = "Admin", .Code = "100"}, .Level2 = New Level2 With {.Name = "Rent", .Code = "200"}}.Save()
        Dim revenue = LevelInfo.GetRevenueLevelInfos(FiscalYearID).Single()
        Return revenue.Level1.Name & "|" & LevelInfo.GetLevelInfoString(revenue)
    End Function

    ''' <summary>Saves a calendar year ending in CalendarEndYear and an agency year ending in AgencyEndYear; returns the end years each kind lists.</summary>
    Public Function CalendarAndAgencyYears(CalendarEndYear As Integer, AgencyEndYear As Integer) As Integer()
        FiscalYear.SaveOrUpdateFiscalYear(New FiscalYear With {.YearTypeID = YearTypeEnum.CFY, .StartDate = New Date(CalendarEndYear, 1, 1), .EndDate = New Date(CalendarEndYear, 12, 31)})
        FiscalYear.SaveOrUpdateFiscalYear(New FiscalYear With {.YearTypeID = YearTypeEnum.IndianaFY, .StartDate = New Date(AgencyEndYear - 1, 7, 1), .EndDate = New Date(AgencyEndYear, 6, 30)})
        Return {FiscalYear.GetCalendar().Single(Function(y) y.EndDate.Year = CalendarEndYear).EndDate.Year,
                FiscalYear.GetAgency().Single(Function(y) y.EndDate.Year = AgencyEndYear).EndDate.Year}
    End Function

    ''' <summary>Saves two versions of the fund's allocation; returns the local agency's breakdown amount.</summary>
    Public Function LocalAgencyBreakdown(FundID As Integer, FiscalYearID As Integer, LocalAgencyID As Integer) As Decimal
        Call New FundAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID,
            .FundAllocationDetails = New List(Of FundAllocationDetail) From {New FundAllocationDetail With {.LocalAgencyID = LocalAgencyID, .AllocationAmount = 1000D}}}.AddOrUpdate()
        Call New FundAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID,
            .FundAllocationDetails = New List(Of FundAllocationDetail) From {New FundAllocationDetail With {.LocalAgencyID = LocalAgencyID, .AllocationAmount = 3000D},
                                                                              New FundAllocationDetail With {.LocalAgencyID = LocalAgencyID + 1, .AllocationAmount = 500D}}}.AddOrUpdate()
        Return FundAllocation.GetBreakdownByFiscalYear(FundID, FiscalYearID, LocalAgencyID).Single().Item2
    End Function

    Public Function SendAndReadResult() As String
        Dim queue As New CommunicationQueue With {.CommunicationSent = True, .CommunicationSentEmail = True, .CommunicationSentPhone = True,
                                                 .CommunicationSentDate = Date.Today, .AutoDialerCallOutcome = "Answered"}
        queue.ID = CommunicationQueue.AddOrUpdateToCommunicationQueue(queue)
        DataServicesFactory.GetCommonDataservice().AddOrUpdateToCommunicationQueueResults(queue, "<doc/>")
        Dim result = CommunicationResults.GetCommunicationResultByID(queue.ID)
        Return result.SentTo & "|" & result.Content & "|" & result.AutoDialerResponse
    End Function

    Public Function IssueStamp(VendorID As Integer, WicId As String) As String
        Dim vendor As New Vendor With {.ID = VendorID}
        vendor.AddNewWicId(WicId)
        Return Vendor.GetVendorWIC(VendorID).VendorWICId
    End Function

    ''' <summary>Saves an audit with a UPC line and a status; returns lines read back | status | can the UPC be added | can another be added.</summary>
    Public Function SaveAuditWithUpc(UpcID As Integer, StatusID As Integer) As String
        Dim audit As New InventoryAudit With {.InventoryAuditStatusID = StatusID,
            .InventoryAuditDetails = New List(Of InventoryAuditDetail) From {New InventoryAuditDetail With {.UPCID = UpcID}}}
        audit.Save()
        Dim read = InventoryAudit.GetInventoryAudit(audit.ID)
        Return read.InventoryAuditDetails.Count & "|" & read.InventoryAuditStatusID & "|" &
               InventoryAudit.CanAddUpcByID(UpcID, read.InventoryAuditDetails) & "|" & InventoryAudit.CanAddUpcByID(UpcID + 1, read.InventoryAuditDetails)
    End Function

    Public Function OpenAuditBeforeAndAfterCompletion(VendorID As Integer) As String
        Dim investigation = New Investigation With {.VendorID = VendorID, .OpenedDate = Date.Today}.Save()
        Dim audit As New InventoryAudit With {.InvestigationID = investigation.ID}
        audit.Save()
        Dim before = New Vendor With {.ID = VendorID}.HasExistingOpenInventoryAudit
        audit.CompletedDate = Date.Today
        audit.CompletedByAppUserID = 1
        audit.Save()
        Return before & "|" & New Vendor With {.ID = VendorID}.HasExistingOpenInventoryAudit
    End Function

    Public Function SaveZipDataSet() As Integer
        Dim data As New PotentialEligible With {.PotentialEligibleTypeID = 5, .TrackingDate = Date.Today,
            .PotentialEligibleDetail = New List(Of PotentialEligibleDetail) From {
                New PotentialEligibleDetail With {.ZipCode = "46201", .Count = 10, .WICCategoryID = 1},
                New PotentialEligibleDetail With {.ZipCode = "46202", .ZipCodePlus4 = "1234", .Count = 20, .WICCategoryID = 1}}}
        data.Save(Nothing)
        Return data.ID
    End Function

    Public Function CountsForZip(ID As Integer, Zip As String) As Integer()
        Return PotentialEligibleDetail.GetPage(0, 10, Nothing, New PotentialEligibleDetailFilter With {.PotentialEligibleID = ID, .ZipCode = Zip}).Select(Function(d) d.Count).ToArray()
    End Function

    ''' <summary>Saves the agency's caseload and the formula "placeholder * 2 + 10"; returns agency placeholders | clinic placeholders | value.</summary>
    Public Function RunCaseloadFormula(LocalAgencyID As Integer, FiscalYearID As Integer) As String
        CaseloadLocalAgency.SaveList(New List(Of CaseloadLocalAgency) From {New CaseloadLocalAgency With {.LocalAgencyID = LocalAgencyID, .FiscalYearID = FiscalYearID, .CaseloadAmount = 60D}})
        Dim formula As New Algorithm With {.Name = "Double", .ctAlgorithmDomainID = 1, .AlgorithmStack = New List(Of AlgorithmStack) From {
            New AlgorithmStack With {.StackOrder = 0, .ctAlgorithmPlaceholderID = 1},
            New AlgorithmStack With {.StackOrder = 1, .ctAlgorithmOperatorID = 3},
            New AlgorithmStack With {.StackOrder = 2, .Operand = 2D},
            New AlgorithmStack With {.StackOrder = 3, .ctAlgorithmOperatorID = 1},
            New AlgorithmStack With {.StackOrder = 4, .Operand = 10D}}}
        formula.Save()
        Dim calculation As New CaseloadAlgorithm(formula.ID)
        Return calculation.CountOfAgencyPlaceholders & "|" & calculation.CountOfClinicPlaceholders & "|" & calculation.Execute(FiscalYearID, LocalAgencyID, Nothing)
    End Function

    ''' <summary>Saves transactions in and out of the fiscal year ending in EndYear, allocated or not, of two categories; returns the unallocated state warrant amounts.</summary>
    Public Function UnallocatedAmounts(EndYear As Integer) As Decimal()
        Dim year As New FiscalYear With {.YearTypeID = YearTypeEnum.FFY, .StartDate = New Date(EndYear - 1, 10, 1), .EndDate = New Date(EndYear, 9, 30)}
        FiscalYear.SaveOrUpdateFiscalYear(year)
        Dim warrant = CInt(StateAccountingPreTransaction.AccountingPreTransactionCategory.StateWarrant)
        Call New StateAccountingPreTransaction With {.AccountingPreTransactionCategoryID = warrant, .Amount = 40D, .StartDate = New Date(EndYear, 1, 5)}.Save()
        Call New StateAccountingPreTransaction With {.AccountingPreTransactionCategoryID = warrant, .Amount = 50D, .StartDate = New Date(EndYear, 1, 6), .IsAllocated = True}.Save()
        Call New StateAccountingPreTransaction With {.AccountingPreTransactionCategoryID = warrant, .Amount = 60D, .StartDate = New Date(EndYear, 11, 1)}.Save()
        Call New StateAccountingPreTransaction With {.AccountingPreTransactionCategoryID = CInt(StateAccountingPreTransaction.AccountingPreTransactionCategory.USDA), .Amount = 70D, .StartDate = New Date(EndYear, 1, 7)}.Save()
        Return StateAccountingUnallocatedTransaction.GetUnallocatedTransactionsByFiscalYear(StateAccountingPreTransaction.AccountingPreTransactionCategory.StateWarrant, year).Select(Function(t) t.TransactionAmount).ToArray()
    End Function

    ''' <summary>With 50% configured and a state grant of 600 in the fund: matches 1000 federal | matches 1400 federal.</summary>
    Public Function MatchingStateFunds(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As String
        Dim configuration = SystemConfiguration.Current
        Dim percent = configuration.MinStateMatchingFMAdminPercent
        configuration.MinStateMatchingFMAdminPercent = 50D
        configuration.Save()
        Try
            DataServicesFactory.GetFinanceDataService().SaveGrant(New Grant With {.StateAgencyID = StateAgencyID, .GrantTypeID = 2, .GrantTitle = "State FM admin",
                .GrantAllocations = New List(Of GrantAllocation) From {New GrantAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID, .AllocationAmount = 600D}}})
            Dim federal = Function(amount As Decimal) New List(Of GrantAllocation) From {New GrantAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID, .AllocationAmount = amount}}
            Return GrantAllocation.DoMatchingStateFMAdminFundsExist(federal(1000D), StateAgencyID) & "|" & GrantAllocation.DoMatchingStateFMAdminFundsExist(federal(1400D), StateAgencyID)
        Finally
            configuration.MinStateMatchingFMAdminPercent = percent
            configuration.Save()
        End Try
    End Function

    ''' <summary>Saves NSA and food expenditures of the agency in the fiscal year ending in EndYear (and one after it); returns agency:month=cost lines.</summary>
    Public Function NSACostByMonth(LocalAgencyID As Integer, EndYear As Integer) As String
        Dim year As New FiscalYear With {.YearTypeID = YearTypeEnum.FFY, .StartDate = New Date(EndYear - 1, 10, 1), .EndDate = New Date(EndYear, 9, 30)}
        FiscalYear.SaveOrUpdateFiscalYear(year)
        Dim nsa As New LevelInfo With {.FiscalYearID = year.ID, .ExpenseRevenueCategoryID = ExpenseRevenueCategoriesEnum.NSA, .IsExpense = True}
        nsa.Save()
        Dim food As New LevelInfo With {.FiscalYearID = year.ID, .ExpenseRevenueCategoryID = ExpenseRevenueCategoriesEnum.Food, .IsExpense = True}
        food.Save()
        For Each t In {Tuple.Create(nsa.ID, New Date(EndYear - 1, 10, 3), 100D), Tuple.Create(nsa.ID, New Date(EndYear - 1, 10, 20), 50D),
                       Tuple.Create(nsa.ID, New Date(EndYear - 1, 11, 2), 70D), Tuple.Create(food.ID, New Date(EndYear - 1, 11, 2), 900D),
                       Tuple.Create(nsa.ID, New Date(EndYear, 10, 2), 500D)}
            Call New StateAccountingTransaction With {.LocalAgencyID = LocalAgencyID, .LevelInfoID = t.Item1, .TransactionDateTime = t.Item2, .TransactionAmount = t.Item3}.SaveTransaction()
        Next
        Return String.Join("|", LocalAgency.GetNSACostForLocalAgencies(False, year, 13, True, LocalAgencyID).Select(Function(c) c.Item1 & ":" & c.Item2 & "=" & c.Item3.ToString("0")))
    End Function

    ''' <summary>Saves two grants of the fund and year and the fund's spending; returns grants | single award | authorized | expenditures | unobligated.</summary>
    Public Function SF425Figures(StateAgencyID As Integer, FundID As Integer, EndYear As Integer) As String
        Dim year As New FiscalYear With {.YearTypeID = YearTypeEnum.FFY, .StartDate = New Date(EndYear - 1, 10, 1), .EndDate = New Date(EndYear, 9, 30)}
        FiscalYear.SaveOrUpdateFiscalYear(year)
        For Each amount In {1000D, 500D}
            DataServicesFactory.GetFinanceDataService().SaveGrant(New Grant With {.StateAgencyID = StateAgencyID, .GrantTypeID = 1, .GrantTitle = "Federal " & amount,
                .GrantStartDate = year.StartDate, .GrantEndDate = year.EndDate,
                .GrantAllocations = New List(Of GrantAllocation) From {New GrantAllocation With {.FundID = FundID, .FiscalYearID = year.ID, .AllocationAmount = amount}}})
        Next
        Call New StateAccountingTransaction With {.StateAgencyID = StateAgencyID, .FundID = FundID, .TransactionDateTime = New Date(EndYear - 1, 12, 1), .TransactionAmount = 200D}.SaveTransaction()
        Call New StateAccountingTransaction With {.StateAgencyID = StateAgencyID, .FundID = FundID, .TransactionDateTime = New Date(EndYear, 11, 1), .TransactionAmount = 999D}.SaveTransaction()
        Dim report As New FederalFinancialReportSF425(StateAgencyID, FundID, year, FederalFinancialReportSF425.ReportTypeEnum.Final, Date.MinValue)
        Return report.GrantsInfo.Count & "|" & report.IsSingleAwardReport & "|" & report.TotalFederalFundsAuthorized.ToString("0") & "|" &
               report.FederalShareOfExpenditures.ToString("0") & "|" & report.UnobligatedBalance.ToString("0")
    End Function

    ''' <summary>Uploads a CSV file of two rows; returns the result | the rows' counts as stored under the new data set.</summary>
    Public Function UploadEligibleCsv() As String
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "eligible_" & Guid.NewGuid().ToString("N") & ".csv")
        IO.File.WriteAllText(path, "ZipCode,WICCategoryID,Count" & vbCrLf & "46301,1,12" & vbCrLf & "46302,2,34" & vbCrLf)
        Try
            Dim data As New PotentialEligible With {.PotentialEligibleTypeID = 5}
            Dim message As String = Nothing
            Dim result = data.ProcessPotentialEligibleData(path, message)
            Dim counts = PotentialEligibleDetail.GetPage(0, 10, Nothing, New PotentialEligibleDetailFilter With {.PotentialEligibleID = data.ID}).Select(Function(d) d.Count)
            Return result & "|" & String.Join("|", counts)
        Finally
            IO.File.Delete(path)
        End Try
    End Function

    ''' <summary>Saves a report named as a file, uploads an edited file of that name; returns the message | the stored content | imported.</summary>
    Public Function UploadFNS798(ParticipationMonthID As Integer) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim name = "fns798_" & ParticipationMonthID & ".xls"
        Dim report As New FNS798Report With {.ParticipationMonthID = ParticipationMonthID, .Filename = name, .GeneratedDate = Date.Now}
        report.Save(Text.Encoding.ASCII.GetBytes("generated"))
        Dim path = IO.Path.Combine(folder, name)
        IO.File.WriteAllText(path, "edited")
        Try
            Dim message = FNS798Report.Report798.Upload798Report(path)
            Dim stored = Text.Encoding.ASCII.GetString(DataServicesFactory.GetFinanceDataService().GetFNS798Report(ParticipationMonthID, name))
            Return message & "|" & stored & "|" & FNS798Report.GetFNS798ReportByParticipationMonthID(ParticipationMonthID).Single().IsImported
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Function

    ''' <summary>The navigation after an assessed disqualifying violation | after an assessed violation with a fine only.</summary>
    Public Function NavigationAfterAssessment() As String
        Dim disqualifying As New VendorViolation With {.IsAssessed = True, .Violation = New Violation With {.Category = "Compliance",
            .ViolationPenalties = New List(Of ViolationPenalty) From {New ViolationPenalty With {.DisqualificationPeriod = 12}}}}
        Dim fined As New VendorViolation With {.IsAssessed = True, .Violation = New Violation With {.Category = "Compliance",
            .ViolationPenalties = New List(Of ViolationPenalty) From {New ViolationPenalty With {.Fine = 100D}}}}
        Return VendorViolation.GetNavigationAfterVendorViolationAssessment(New List(Of VendorViolation) From {disqualifying, fined}).ToString() & "|" &
               VendorViolation.GetNavigationAfterVendorViolationAssessment(New List(Of VendorViolation) From {fined}).ToString()
    End Function

    ''' <summary>Closes months 7761 and 7762 of the agency, reopens 7762; returns the closed months' IDs | the closed IDs | is 7762's close still closed.</summary>
    Public Function ClosedMonths(StateAgencyID As Integer) As String
        Call New MonthEndClose With {.StateAgencyID = StateAgencyID, .ParticipationMonthID = 7761, .MonthClosedOnDateTime = Date.Now}.Save()
        Dim reopened As New MonthEndClose With {.StateAgencyID = StateAgencyID, .ParticipationMonthID = 7762, .MonthClosedOnDateTime = Date.Now}
        reopened.ID = reopened.Save()
        reopened.IsMonthReopen = True
        reopened.Save()
        Return String.Join(",", MonthEndClose.GetAllClosedMonths(StateAgencyID).Select(Function(c) c.ParticipationMonthID)) & "|" &
               String.Join(",", MonthEndClose.GetClosedParticipationMonthIDs(StateAgencyID)) & "|" &
               Not MonthEndClose.GetMonthEndCloseByParticipationMonth(7762, StateAgencyID).IsMonthReopen
    End Function

    ''' <summary>Saves an approved and a new request to the warehouse and an approved one elsewhere; returns the status names of the approved requests to it.</summary>
    Public Function SearchTransferRequests(ToWarehouseID As Integer) As String
        For Each request In {Tuple.Create(ToWarehouseID, 2), Tuple.Create(ToWarehouseID, 1), Tuple.Create(ToWarehouseID + 1, 2)}
            Call New InventoryTransferRequest With {.ToWarehouseID = request.Item1, .ctInventoryTransferRequestStatusID = request.Item2, .RequestDate = Date.Today}.Save()
        Next
        Return String.Join(",", InventoryTransferRequest.SearchInventoryTransferRequests(ToWarehouseID, 0, InventoryTransferRequestStatus.Approved, Nothing, 0).Select(Function(r) r.InventoryTransferRequest.InventoryTransferRequestStatusName))
    End Function

    ''' <summary>Takes the item into the warehouse (type 10) and issues it to a family; returns the types of the item's transactions.</summary>
    Public Function ItemTransactionTypes(WarehouseID As Integer, ItemID As Integer) As String
        Dim store As New Warehouse With {.ID = WarehouseID}
        store.ReturnBreastPumpToInventory(New Lookup.TransactionType With {.ID = 10}, New Item With {.ID = ItemID}, 1, False, Date.Today)
        store.IssueItemFromInventory(ItemID, 1, 5, 0, Date.Today, Nothing)
        Return String.Join(",", InventoryTransaction.GetInventoryTransactionByItemID(ItemID).Select(Function(t) t.TransactionType.ID))
    End Function

    Public Function SearchTransferRequestsWithNothingPicked(ToWarehouseID As Integer) As String
        Call New InventoryTransferRequest With {.ToWarehouseID = ToWarehouseID, .ctInventoryTransferRequestStatusID = 2, .RequestDate = Date.Today}.Save()
        Call New InventoryTransferRequest With {.ToWarehouseID = ToWarehouseID, .ctInventoryTransferRequestStatusID = 1, .RequestDate = Date.Today}.Save()
        Dim noneChosen As Integer? = Nothing
        Return String.Join(",", InventoryTransferRequest.SearchInventoryTransferRequests(ToWarehouseID, 0, noneChosen, Nothing, noneChosen).Select(Function(r) r.InventoryTransferRequest.InventoryTransferRequestStatusName))
    End Function

    Private Shared Function StockedItem(WarehouseID As Integer, ItemID As Integer) As Warehouse
        DataServicesFactory.GetInventoryDataService().SaveItem(New Item With {.ID = ItemID, .WICSerialNumber = "BP-" & ItemID, .WarehouseID = WarehouseID})
        Dim store As New Warehouse With {.ID = WarehouseID}
        store.TransferIn(ItemID, 1)
        Return store
    End Function

    ''' <summary>Issues the item as a loan, keeps the contact with the transaction's ID and reads it back: "type warehouse serial".</summary>
    Public Function IssueBreastPumpAndReadContact(WarehouseID As Integer, ItemID As Integer, IndividualID As Integer) As String
        Dim issued = StockedItem(WarehouseID, ItemID).IssueItemFromInventory(ItemID, 1, 0, 0, Date.Today, Nothing)
        Call New BreastPumpIssuanceContact With {.ProductTypeID = ProductTypes.Breast_Pump, .InventoryTransactionID = issued.ID, .IssuedDate = Date.Today}.AddorUpdateBreastPumpIssuanceContact(IndividualID)
        Dim loan = BreastPumpIssuanceContact.GetBreastPumpIssuanceContact(IndividualID).Single(Function(c) c.InventoryTransaction.ctTransactionTypeID = TransactionTypes.Breast_Pump_Issuance)
        Return loan.InventoryTransaction.ctTransactionTypeID & " " & loan.InventoryTransaction.WarehouseID & " " & loan.InventoryTransaction.Item.WICSerialNumber
    End Function

    ''' <summary>Reserves the item for the family and issues it to them; returns the family still holding a reservation on it (0: none).</summary>
    Public Function ReserveThenIssue(WarehouseID As Integer, ItemID As Integer, FamilyID As Integer) As Integer
        Dim store = StockedItem(WarehouseID, ItemID)
        store.ReserveItemFromInventory(ItemID, 1, FamilyID, 0, False)
        store.IssueItemFromInventory(ItemID, 1, FamilyID, 0, Date.Today, Nothing)
        Return InventoryTransaction.GetCurrentlyReservedFamilyID(ItemID)
    End Function

    ''' <summary>Sends the item out of one warehouse into the other (as the transfer screen does); returns the item's warehouse.</summary>
    Public Function TransferItem(FromWarehouseID As Integer, ToWarehouseID As Integer, ItemID As Integer) As Integer
        StockedItem(FromWarehouseID, ItemID).TransferOut(ItemID, 1, ToWarehouseID)
        Call New Warehouse With {.ID = ToWarehouseID}.TransferIn(ItemID, 1)
        Return Item.GetItem(ItemID).WarehouseID.Value
    End Function

    ''' <summary>Two instruments of the month (quantities 2 and 3), one paid: "issued count quantity|voided count|redeemed count quantity".</summary>
    Public Function MonthBenefitSummaries(ParticipationMonthID As Integer, SubcategoryID As Integer) As String
        DataServicesFactory.GetFoodDataService().SaveFoodSubcategory(New FoodSubcategory With {.ID = SubcategoryID, .FoodCategoryID = SubcategoryID, .Description = "Milk"})
        For Each quantity In {2, 3}
            DataServicesFactory.GetFoodDataService().SaveFoodInstrument(0, New FoodInstrument With {.ClinicID = 1, .ParticipationMonthID = ParticipationMonthID, .PaidAmount = If(quantity = 2, 9.5D, CType(Nothing, Decimal?)),
                .FoodInstrumentDetails = New List(Of FoodInstrumentDetail) From {New FoodInstrumentDetail With {.FoodSubcategoryID = SubcategoryID, .Quantity = quantity}}})
        Next
        Dim issued As New List(Of CatHelper), voided As New List(Of CatHelper), redeemed As New List(Of CatHelper)
        MonthEndClose.GetFoodBenefitDetails(issued, voided, redeemed, New ParticipationMonth With {.ID = ParticipationMonthID}, 1)
        Return issued.Sum(Function(c) c.CatQuantity) & " " & issued.Sum(Function(c) c.DecimalCatQuantity) & "|" & voided.Count & "|" & redeemed.Sum(Function(c) c.CatQuantity) & " " & redeemed.Sum(Function(c) c.DecimalCatQuantity)
    End Function

    ''' <summary>A new grant as Manage Grant makes it (the first grant type, today's dates) and saves it: "type|title|documents|letters" read back.</summary>
    Public Function SaveNewGrant(Title As String) As String
        Dim added As New Grant With {.GrantStartDate = Date.Today, .GrantEndDate = Date.Today, .GrantType = Tormevo.Model.Configuration.Current.GrantTypes(0), .GrantStatusID = 2, .StateAgencyID = 1, .GrantTitle = Title}
        added.AddorUpdate()
        Dim saved = Grant.GetAllGrants(added.GrantType.ID, Date.Today.Year).Single(Function(g) g.ID = added.ID)
        Return saved.GrantTypeID & "|" & saved.GrantTitle & "|" & saved.GrantAwardDocuments.Count & "|" & saved.LetterOfCredits.Count
    End Function

    ''' <summary>
    ''' A chart entry (seeded fund, a new level 1 code) in the current state fiscal year, as Maintain Chart of Accounts adds it;
    ''' then the agency's reserve and encumbrance on the entry of that code in the year the reserve page takes: "reserve|encumbrance by method".
    ''' </summary>
    Public Function ReserveAndEncumber(LocalAgencyID As Integer) As String
        Dim code = Level1.AddorUpdateLevel1(New Level1 With {.Name = "Food 4303", .Code = "4303", .IsEnabled = True})
        Call New LevelInfo With {.FiscalYearID = FiscalYear.GetCurrent(YearTypeEnum.SFY).ID, .FundID = Fund.GetAllFunds().First().ID, .Level1ID = code, .IsExpense = True}.Save()
        Dim year = FiscalYear.GetCurrent(YearTypeEnum.FiscalYear)
        Dim entry = LevelInfo.GetLevelInfosbyFiscalYearId(year.ID).Single(Function(l) l.Level1ID = code)
        For Each category In {2, 3}
            Call New StateAccountingPreTransaction With {.AccountingPreTransactionCategoryID = category, .Name = "On 4303", .LevelInfoID = entry.ID, .Amount = If(category = 2, 250D, 100D),
                .StartDate = Date.Today, .IsManuallyEntered = True, .LocalAgencyID = LocalAgencyID, .EncumbranceMethodID = If(category = 3, Tormevo.Model.Configuration.Current.EncumbranceMethod.First().ID, CType(Nothing, Integer?))}.Save()
        Next
        Dim booked = Function(category As Integer) StateAccountingPreTransaction.GetTransactionsByDate(category, 1, LocalAgencyID, year.StartDate, year.EndDate).Single(Function(t) t.LevelInfoID = entry.ID)
        Return booked(2).Amount & "|" & booked(3).Amount & " by " & booked(3).EncumbranceMethodID
    End Function

    ''' <summary>
    ''' A case file of the WIC ID with a case sanction claiming Claim; then, as Participant Collections does, the collection of
    ''' that case number is adjusted by Adjustment with the first adjustment reason: "initial|balance|reason of its history row".
    ''' </summary>
    Public Function AdjustClaim(WICID As Integer, Claim As Decimal, Adjustment As Decimal) As String
        Dim file = CaseFile.CreateCaseFile(WICID)
        CaseSanction.Save(New CaseSanction With {.CaseFileID = file.ID, .TotalClaimAmount = Claim, .ClaimDueDate = Date.Today.AddMonths(1)})
        Dim filter As New SanctionFilter With {.SanctionType = Sanction.SanctionType.Participant, .CaseNumber = CStr(file.CaseFileNumber)}
        Dim collection = Sanction.GetPage(0, 10, Nothing, filter).Single()
        Sanction.SaveTransaction(New SanctionToPayment With {.SanctionID = collection.ID, .lkSanctionTransactionTypeID = Tormevo.Model.Configuration.Current.SanctionTransactionTypes(0).ID, .AdjustmentAmount = Adjustment, .AdjustmentDate = Date.Now})
        Dim adjusted = Sanction.GetPage(0, 10, Nothing, filter).Single()
        Dim reason = adjusted.TransactionHistory.Single().lkSanctionTransactionTypeID.Value
        Return collection.InitialAmount & "|" & adjusted.BalanceDue & "|" & Tormevo.Model.Configuration.Current.SanctionTransactionTypes.Single(Function(t) t.ID = reason).Name
    End Function

End Class
