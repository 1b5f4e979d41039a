''' <summary>Model parameters that the screens pass and read back, carried through to the stand-in.</summary>
<Collection("DataServices")>
Public Class CarriedParametersTests

    Private ReadOnly m_Client As CarriedParametersClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of CarriedParametersClient)()
    End Sub

    <Fact>
    Public Sub StateAgencyFundAllocationSearchShowsOnlyThatStatesLocalAgencies()
        ' The seeded local agency 1 is of state agency 1; local agency 9902 is of none.
        m_Client.SaveFundAllocation(FundID:=9171, FiscalYearID:=9181, LocalAgencyIDs:={1, 9902})

        Assert.Equal({"Denver Local Agency"}, m_Client.StateAgencyRows(FundID:=9171, FiscalYearID:=9181, StateAgencyID:=1))
        Assert.Empty(m_Client.StateAgencyRows(FundID:=9171, FiscalYearID:=9181, StateAgencyID:=2))
    End Sub

End Class

''' <summary>The calls of CarriedParametersTests, made in the client's domain.</summary>
Public Class CarriedParametersClient
    Inherits MarshalByRefObject

    Public Sub SaveFundAllocation(FundID As Integer, FiscalYearID As Integer, LocalAgencyIDs As Integer())
        Call New FundAllocation With {.FundID = FundID, .FiscalYearID = FiscalYearID,
            .FundAllocationDetails = LocalAgencyIDs.Select(Function(id) New FundAllocationDetail With {.LocalAgencyID = id, .AllocationAmount = 100D}).ToList()}.AddOrUpdate()
    End Sub

    ''' <summary>The names of the rows the fund allocation search shows for a state agency (version 1).</summary>
    Public Function StateAgencyRows(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer) As String()
        Return FundAllocationDetailSearchResult.GetFundAllocationDetailsByStateAgencyID(FundID, FiscalYearID, StateAgencyID, 1).Select(Function(r) r.Name).ToArray()
    End Function

End Class
