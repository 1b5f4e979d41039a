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

End Class
