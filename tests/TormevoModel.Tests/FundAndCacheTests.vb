''' <summary>Funds by chart-of-accounts category, grant amounts, fund allocation versions and the record cache, through the model against the stand-in.</summary>
<Collection("DataServices")>
Public Class FundAndCacheTests

    Private ReadOnly m_Client As FundAndCacheClient
    ''' <summary>
    ''' Kept so the cache test can save its family through the fixture's own client before this
    ''' client reads it.
    ''' </summary>
    Private ReadOnly m_Fixture As DataServicesFixture

    Public Sub New(Fixture As DataServicesFixture)
        m_Fixture = Fixture
        m_Client = Fixture.CreateClient(Of FundAndCacheClient)()
    End Sub

    <Fact>
    Public Sub FundOfACategoryIsTheOneItsChartOfAccountsLineBooksToThatYear()
        ' Category 81 books to fund 31 in year 41 and to fund 32 in year 42.
        m_Client.SaveLevelInfo(FundID:=31, CategoryID:=81, FiscalYearID:=41)
        m_Client.SaveLevelInfo(FundID:=32, CategoryID:=81, FiscalYearID:=42)

        Assert.Equal(32, m_Client.FundIDOf(81, 42))
        ' No line books category 81 in year 43, so the lookup answers 0.
        Assert.Equal(0, m_Client.FundIDOf(81, 43))
        ' Both years' funds come back together, whatever the year.
        Assert.Equal({31, 32}, m_Client.AllFundIDsOf(81))
    End Sub

    <Fact>
    Public Sub FundAmountSumsOnlyTheAgencysGrantsThatAreNotDeleted()
        ' Agency 5 has 100 and 50 live, 7 deleted, and agency 6 has 1000 on the same fund and
        ' year.
        m_Client.SaveGrant(StateAgencyID:=5, FundID:=51, FiscalYearID:=61, Amount:=100D, IsDeleted:=False)
        m_Client.SaveGrant(StateAgencyID:=5, FundID:=51, FiscalYearID:=61, Amount:=50D, IsDeleted:=False)
        m_Client.SaveGrant(StateAgencyID:=5, FundID:=51, FiscalYearID:=61, Amount:=7D, IsDeleted:=True)
        m_Client.SaveGrant(StateAgencyID:=6, FundID:=51, FiscalYearID:=61, Amount:=1000D, IsDeleted:=False)

        ' 100 + 50 = 150: the deleted 7 and the other agency's 1000 are left out.
        Assert.Equal(150D, m_Client.FundAmount(5, 51, 61))
        ' No grant of year 62, so the sum is 0.
        Assert.Equal(0D, m_Client.FundAmount(5, 51, 62))
    End Sub

    <Fact>
    Public Sub EachNewAllocationIsTheNextVersionAndTheLatestIsReturned()
        ' Two saves of the same fund and year, so the second should become version 2.
        m_Client.SaveFundAllocation(FundID:=71, FiscalYearID:=81, StateAllocation:=10)
        m_Client.SaveFundAllocation(FundID:=71, FiscalYearID:=81, StateAllocation:=20)

        Assert.Equal({1, 2}, m_Client.AllocationVersions(71, 81))
        Assert.Equal(20, m_Client.LatestStateAllocation(71, 81))
    End Sub

    <Fact>
    Public Sub CacheKeepsAFamilyUntilItIsRemoved()
        ' The family is stored first so the cache has a record to load.
        Dim familyID = m_Fixture.Client.SaveFamily(9001)

        Assert.True(m_Client.CachedFamilyIsKept(familyID))
        Assert.False(m_Client.CachedFamilyIsKeptAfterRemove(familyID))
    End Sub

End Class

''' <summary>The calls of FundAndCacheTests, made in the client's domain.</summary>
Public Class FundAndCacheClient
    Inherits MarshalByRefObject

    Public Sub SaveLevelInfo(FundID As Integer, CategoryID As Integer, FiscalYearID As Integer)
        ' Call is needed to invoke Save on a New expression as a statement.
        Call New LevelInfo With {.FundID = FundID, .ExpenseRevenueCategoryID = CategoryID, .FiscalYearID = FiscalYearID}.Save()
    End Sub

    Public Function FundIDOf(CategoryID As Integer, FiscalYearID As Integer) As Integer
        Return Fund.GetFundIDByExpenseRevenueCategory(CategoryID, FiscalYearID)
    End Function

    Public Function AllFundIDsOf(CategoryID As Integer) As Integer()
        ' Sorted so the array comparison doesn't depend on the order the lookup returns.
        Return Fund.GetAllFundIDsByExpenseRevenueCategory(CategoryID).OrderBy(Function(i) i).ToArray()
    End Function

    Public Function SaveGrant(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer, Amount As Decimal, IsDeleted As Boolean) As Integer
        Dim Grant As New Grant With {.StateAgencyID = StateAgencyID, .GrantTitle = "Grant", .IsDeleted = IsDeleted, .GrantStartDate = #1/1/2026#, .GrantEndDate = #12/31/2026#}
        ' The allocation is added before AddorUpdate so it is saved with the grant.
        Grant.AddGrantAllocation(New GrantAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID, .AllocationAmount = Amount})
        Grant.AddorUpdate()
        Return Grant.ID
    End Function

    Public Function FundAmount(StateAgencyID As Integer, FundID As Integer, FiscalYearID As Integer) As Decimal
        Return GrantAllocation.GetFundAmountByFiscalYear(StateAgencyID, FundID, FiscalYearID)
    End Function

    Public Sub SaveFundAllocation(FundID As Integer, FiscalYearID As Integer, StateAllocation As Integer)
        Call New FundAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID, .StateAllocation = StateAllocation}.AddOrUpdate()
    End Sub

    Public Function AllocationVersions(FundID As Integer, FiscalYearID As Integer) As Integer()
        ' The versions are the dictionary's keys, sorted so the test can compare them to {1, 2}.
        Return FundAllocation.GetVersions(FundID, FiscalYearID).Keys.OrderBy(Function(v) v).ToArray()
    End Function

    Public Function LatestStateAllocation(FundID As Integer, FiscalYearID As Integer) As Integer
        Return FundAllocation.GetLastestAllocationAllAgencies(FundID, FiscalYearID).StateAllocation
    End Function

    Public Function CachedFamilyIsKept(FamilyID As Integer) As Boolean
        ' Is compares references: True only when the cache hands back the same instance both
        ' times.
        Return Cache.Retrieve(Of Family)(FamilyID) Is Cache.Retrieve(Of Family)(FamilyID)
    End Function

    Public Function CachedFamilyIsKeptAfterRemove(FamilyID As Integer) As Boolean
        ' Holds the instance from before the remove so it can be compared with what comes after
        ' it.
        Dim Before = Cache.Retrieve(Of Family)(FamilyID)
        Cache.Remove(GetType(Family), FamilyID)
        ' After Remove, Retrieve must give a different instance, so Is yields False.
        Return Before Is Cache.Retrieve(Of Family)(FamilyID)
    End Function

End Class
