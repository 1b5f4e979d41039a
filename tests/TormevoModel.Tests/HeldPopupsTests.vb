<Collection("DataServices")>
Public Class HeldPopupsTests

    Private ReadOnly m_Client As HeldPopupsClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of HeldPopupsClient)()
    End Sub

    <Fact>
    Public Sub CaseFileCloseKeepsTheFinalAssessmentAndComments()
        Assert.Equal("4801 Resolved True", m_Client.CloseCaseFile(48001, 4801, "Resolved"))
    End Sub

    <Fact>
    Public Sub EditDashboardLinkSavedWithItsGroupIsListedWithTheGroup()
        Assert.Equal("Grants site", m_Client.SaveLinkInNewGroup("Held popups links", "Grants site"))
    End Sub

    <Fact>
    Public Sub VendorAppealRepresentativeActsForTheVendor()
        Assert.Contains("Vera Appell", m_Client.SaveRepresentativeForVendor(48010, "Vera", "Appell"))
    End Sub

    <Fact>
    Public Sub FundBreakdownByGrantListsTheStateAgencysGrants()
        Assert.Equal({"First grant 100", "Second grant 250"}, m_Client.StateBreakdown(48020, 48021))
    End Sub

    <Fact>
    Public Sub ViewFundConversionRowsCarryTheConvertedAmount()
        Assert.Equal({1234D}, m_Client.ConvertedAmounts(48030, 48031, 1234D))
    End Sub

End Class

''' <summary>The model calls of the popups the pages now hold, as the pages make them.</summary>
Public Class HeldPopupsClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Opens a case file and closes it as CaseFile does on the CaseFileClose popup's save; answers the closed
    ''' case file as the search finds it: "assessment comments closed-today".
    ''' </summary>
    Public Function CloseCaseFile(WICID As Integer, FinalAssessmentID As Integer, Comments As String) As String
        CaseFile.CreateCaseFile(WICID).Close(FinalAssessmentID, Comments)
        Dim closed = CaseFile.GetCaseFiles("", Nothing, "Closed", WICID.ToString(), 0).Single()
        Return closed.CaseFileFinalAssessmentID & " " & closed.Comments & " " & (closed.DateClosed = Date.Today)
    End Function

    ''' <summary>
    ''' Saves a new group and the link the EditDashboardLink popup added to it, as EditDashboard's save does;
    ''' answers the group's links as EditDashboard reloads them.
    ''' </summary>
    Public Function SaveLinkInNewGroup(GroupTitle As String, LinkTitle As String) As String
        Dim group = New NavDashboardGroup With {.Title = GroupTitle, .DashboardTypeID = 2, .DisplayOrder = 1}.AddOrUpdateNavDashboardGroup()
        Call New NavDashboardItem With {.NavDashboardGroupID = group.ID, .Title = LinkTitle, .DisplayOrder = 1, .IsExternalCommand = True,
            .ExternalNavCommand = "http://localhost/grants"}.AddOrUpdateNavDashboardItem()
        Dim reloaded = New NavDashboardGroup().GetAllNavDashboardGroups().Single(Function(g) g.ID = group.ID)
        Return String.Join(", ", reloaded.NavDashboardItems.Select(Function(i) i.Title))
    End Function

    ''' <summary>
    ''' Saves a representative as the VendorRepresentative popup does, then links it to the vendor as VendorAppeal
    ''' does; answers the vendor's representatives as the training attendees popup lists them.
    ''' </summary>
    Public Function SaveRepresentativeForVendor(VendorID As Integer, FirstName As String, LastName As String) As String()
        Dim representative As New VendorRepresentative With {.FirstName = FirstName, .LastName = LastName}
        VendorRepresentative.Save(representative)
        representative.VendorToVendorRepresentatives = New List(Of VendorToVendorRepresentative) From {
            New VendorToVendorRepresentative With {.VendorID = VendorID, .VendorRepresentativeID = representative.ID}}
        VendorRepresentative.Save(representative)
        Return DataServicesFactory.GetVendorDataservice().GetAllRepresentatives().
            Where(Function(r) r.VendorToVendorRepresentatives IsNot Nothing AndAlso r.VendorToVendorRepresentatives.Any(Function(l) l.VendorID = VendorID)).
            Select(Function(r) r.FirstName & " " & r.LastName).ToArray()
    End Function

    ''' <summary>Two grants of state agency 1 put money into the fund; answers FundBreakdownByGrant's rows for the state agency.</summary>
    Public Function StateBreakdown(FundID As Integer, FiscalYearID As Integer) As String()
        For Each grantAmount In {Tuple.Create("First grant", 100D), Tuple.Create("Second grant", 250D)}
            Dim grant As New Grant With {.StateAgencyID = 1, .GrantTitle = grantAmount.Item1, .GrantStartDate = #1/1/2026#, .GrantEndDate = #12/31/2026#}
            grant.AddGrantAllocation(New GrantAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID, .AllocationAmount = grantAmount.Item2})
            grant.AddorUpdate()
        Next
        Return Fund.GetBreakdownByFiscalYear(FundID, FiscalYearID, 1).Select(Function(t) t.Item1 & " " & t.Item2.ToString("0")).ToArray()
    End Function

    ''' <summary>
    ''' Stores a conversion into a transaction of that amount, as NewFundConversion's save does; answers the amounts
    ''' that ViewFundConversion's rows show for the fiscal year and state agency.
    ''' </summary>
    Public Function ConvertedAmounts(FiscalYearID As Integer, StateAgencyID As Integer, Amount As Decimal) As Decimal()
        Dim toTransaction As New StateAccountingTransaction With {.TransactionAmount = Amount, .FederalFiscalYearID = FiscalYearID, .StateAgencyID = StateAgencyID}
        Call New FundConversion With {.FiscalYearID = FiscalYearID, .StateAgencyID = StateAgencyID, .ConversionDate = Date.Today,
            .ToStateAccountingTransactionID = toTransaction.SaveTransaction()}.save()
        Return FundConversion.GetFundConversionByFiscalYearAndStateAgency(FiscalYearID, StateAgencyID).Select(Function(c) c.ToStateAccountingTransaction.TransactionAmount).ToArray()
    End Function

End Class
