''' <summary>
''' Tests state accounting year-end conversions: a back spend for one fund and a forward spend split
''' into NSA and MIS parts. Each test asks a client from the shared fixture to save through
''' StateAccountingYearEndConversion. The client then reads the records back by fiscal year and fund
''' and loads their linked transactions by ID. The tests use separate fiscal year IDs, 7301 and
''' 7302, so each one's lookups see only its own records.
''' </summary>
<Collection("DataServices")>
Public Class YearEndConversionTests

    Private ReadOnly m_Client As YearEndConversionClient

    Public Sub New(Fixture As DataServicesFixture)
        m_Client = Fixture.CreateClient(Of YearEndConversionClient)()
    End Sub

    <Fact>
    Public Sub BackSpendMovesTheAmountBetweenALinkedPairAndIsFoundByItsFund()
        ' The result is From amount, To amount, then calculated amount, so 500 leaves one
        ' transaction and enters its pair.
        Dim result = m_Client.SaveBackSpend(7301, 41, 500D)

        Assert.Equal({-500D, 500D, 500D}, result)
        ' The lookup needs the fund as well as the year, so fund 42 in the same year finds
        ' nothing.
        Assert.False(m_Client.BackSpendExists(7301, 42))
        ' Saving a back spend adds nothing to the year's forward spends.
        Assert.Empty(m_Client.ForwardSpendIDs(7301))
    End Sub

    <Fact>
    Public Sub ForwardSpendIsKeptAsTheNsaThenMisPairCarryingTheTotal()
        Dim ids = m_Client.SaveForwardSpend(7302, 300D, 200D)

        ' Reading back gives the saved IDs in the same order.
        Assert.Equal(ids, m_Client.ForwardSpendIDs(7302))
        ' Each From transaction holds its part negated: NSA 300 gives -300, then MIS 200 gives
        ' -200.
        Assert.Equal({-300D, -200D}, m_Client.FromAmounts(7302))
    End Sub

End Class

''' <summary>The year-end conversion calls of the tests, made in the client's domain.</summary>
Public Class YearEndConversionClient
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The year spans six months either side of today, so today always falls inside it.
    ''' </summary>
    Private Shared Function Year(ID As Integer) As FiscalYear
        Return New FiscalYear With {.ID = ID, .StartDate = Date.Today.AddMonths(-6), .EndDate = Date.Today.AddMonths(6)}
    End Function

    ''' <summary>The From and To amounts of the saved back spend, then its calculated amount.</summary>
    Public Function SaveBackSpend(FiscalYearID As Integer, FundID As Integer, Amount As Decimal) As Decimal()
        StateAccountingYearEndConversion.SaveBackSpend(New SpendForwardOrBackSpendHelperClass With {.FiscalYear = Year(FiscalYearID), .FundID = FundID, .IsBackSpend = True, .totalBackSpendAmount = Amount})
        Dim saved = StateAccountingYearEndConversion.GetYearEndConversionforBackSpend(Year(FiscalYearID), FundID)
        Return {StateAccountingTransaction.GetStateAccountingTransactionByID(saved.StateAccountingTransactionFromID).TransactionAmount,
                StateAccountingTransaction.GetStateAccountingTransactionByID(saved.StateAccountingTransactionToID).TransactionAmount, saved.CalculatedAmount}
    End Function

    Public Function BackSpendExists(FiscalYearID As Integer, FundID As Integer) As Boolean
        Return StateAccountingYearEndConversion.GetYearEndConversionforBackSpend(Year(FiscalYearID), FundID) IsNot Nothing
    End Function

    Public Function SaveForwardSpend(FiscalYearID As Integer, NSA As Decimal, MIS As Decimal) As Integer()
        ' The total is passed as NSA + MIS, for example 300 + 200 = 500, and the fund is fixed at
        ' 1.
        Return StateAccountingYearEndConversion.SaveForwardSpend(New SpendForwardOrBackSpendHelperClass With {.FiscalYear = Year(FiscalYearID), .FundID = 1, .NSAActualConversion = NSA, .MISActualConversion = MIS, .TotalConversion = NSA + MIS}).ToArray()
    End Function

    Public Function ForwardSpendIDs(FiscalYearID As Integer) As Integer()
        Return StateAccountingYearEndConversion.GetForwardSpendByFiscalYearID(FiscalYearID).Select(Function(c) c.ID).ToArray()
    End Function

    Public Function FromAmounts(FiscalYearID As Integer) As Decimal()
        Return StateAccountingYearEndConversion.GetForwardSpendByFiscalYearID(FiscalYearID).Select(Function(c) StateAccountingTransaction.GetStateAccountingTransactionByID(c.StateAccountingTransactionFromID).TransactionAmount).ToArray()
    End Function

End Class
