Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Year End Conversion record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingYearEndConversion
        Inherits ModelBase

        Public Property ScannedDocuments As New List(Of YearEndConversionToScannedDocument)
        Public Property CommentThreadID As Integer?
        Public Property CalculatedAmount As Decimal
        Public Property StateAccountingTransactionFromID As Integer
        Public Property StateAccountingTransactionToID As Integer
        Public Property FiscalYearID As Integer
        Public Property FundID As Integer
        Public Property StateAgencyID As Integer
        ''' <summary>True for a back spend; False for a forward spend (spend forward).</summary>
        Public Property IsBackSpend As Boolean
        ''' <summary>Whether the conversion is reported on the FNS-798.</summary>
        Public Property ReportOn798 As Boolean
        Public Property ConversionByAppUserID As Integer
        Public Property ConversionDateTime As Date

        ''' <summary>
        ''' The state agency's net balance of the fund over the fiscal year: the sum of its transactions
        ''' in the year, spending counting negative.
        ''' </summary>
        Public Shared Function GetNetRemainingBalance(FiscalYear As FiscalYear, StateAgencyID As Integer, FundID As Integer) As Decimal
            Return StateAccountingTransaction.GetSpendingByStateAgencyAndFund(StateAgencyID, FundID, FiscalYear.StartDate, FiscalYear.EndDate)
        End Function

        ''' <summary>The back spend saved for the fiscal year and fund; Nothing when there is none yet.</summary>
        Public Shared Function GetYearEndConversionforBackSpend(FiscalYear As FiscalYear, FundID As Integer) As StateAccountingYearEndConversion
            Return DataServicesFactory.GetFinanceDataService().GetStateAccountingYearEndConversions(FiscalYear.ID, True).FirstOrDefault(Function(c) c.FundID = FundID)
        End Function

        ''' <summary>
        ''' The forward spend saved for the fiscal year, as the pair SaveForwardSpend makes: entry 0 the
        ''' NSA-to-NSA conversion, entry 1 the NSA-to-MIS one. Empty when there is none.
        ''' </summary>
        Public Shared Function GetForwardSpendByFiscalYearID(FiscalYearID As Integer) As List(Of StateAccountingYearEndConversion)
            Return DataServicesFactory.GetFinanceDataService().GetStateAccountingYearEndConversions(FiscalYearID, False)
        End Function

        Public Shared Sub UpdateStateAccYearEndConversion(Conversion As StateAccountingYearEndConversion)
            Conversion.ID = DataServicesFactory.GetFinanceDataService().SaveStateAccountingYearEndConversion(Conversion)
        End Sub

        ''' <summary>
        ''' Records a back spend of Helper.totalBackSpendAmount in the fund: a From transaction taking
        ''' the amount out and a To transaction putting it in, and the conversion linking them. Returns
        ''' the conversion's ID.
        ''' </summary>
        Public Shared Function SaveBackSpend(Helper As SpendForwardOrBackSpendHelperClass) As Integer
            Return Save(Helper, Helper.FundID, Helper.totalBackSpendAmount, Helper.totalBackSpendAmount, "Back Spend", Helper.ScannedDocuments)
        End Function

        ''' <summary>
        ''' Records a forward spend as two conversions in the NSA fund, in this order: NSA to NSA for
        ''' Helper.NSAActualConversion, then NSA to MIS for Helper.MISActualConversion, each carrying the
        ''' total conversion. The scanned documents go with the first. Returns both IDs in that order.
        ''' </summary>
        Public Shared Function SaveForwardSpend(Helper As SpendForwardOrBackSpendHelperClass) As List(Of Integer)
            Return New List(Of Integer) From {
                Save(Helper, Helper.FundID, Helper.NSAActualConversion, Helper.TotalConversion, "Forward Spend NSA to NSA", Helper.ScannedDocuments),
                Save(Helper, Helper.FundID, Helper.MISActualConversion, Helper.TotalConversion, "Forward Spend NSA to MIS", Nothing)}
        End Function

        Private Shared Function Save(Helper As SpendForwardOrBackSpendHelperClass, FundID As Integer, Amount As Decimal, CalculatedAmount As Decimal, Description As String, Documents As List(Of YearEndConversionToScannedDocument)) As Integer
            Dim year As FiscalYear = Helper.FiscalYear
            ' The transactions are dated today, kept within the fiscal year.
            Dim day As Date = If(TormevoDate.Today < year.StartDate, year.StartDate, If(TormevoDate.Today > year.EndDate, year.EndDate, TormevoDate.Today))
            Dim transfer = Function(Sign As Integer) New StateAccountingTransaction With {
                .TransactionAmount = Sign * Amount, .Description = Description, .AccountingString = Description,
                .TransactionDateTime = day, .FederalFiscalYearID = year.ID, .StateAgencyID = Helper.StateAgencyID, .FundID = FundID}
            Dim conversion As New StateAccountingYearEndConversion With {
                .StateAccountingTransactionFromID = transfer(-1).SaveTransaction(),
                .StateAccountingTransactionToID = transfer(1).SaveTransaction(),
                .CalculatedAmount = CalculatedAmount, .FiscalYearID = year.ID, .FundID = FundID, .StateAgencyID = Helper.StateAgencyID,
                .IsBackSpend = Helper.IsBackSpend, .ReportOn798 = Helper.ReportonFNS, .CommentThreadID = Helper.CommentThreadID,
                .ConversionByAppUserID = If(Helper.ConversionByAppUserID <> 0, Helper.ConversionByAppUserID, AppUser.LoggedInUserID),
                .ConversionDateTime = TormevoDateTime.Now,
                .ScannedDocuments = If(Documents, New List(Of YearEndConversionToScannedDocument))}
            UpdateStateAccYearEndConversion(conversion)
            Return conversion.ID
        End Function
    End Class

    ''' <summary>What the spend-forward and back-spend screens hand to SaveForwardSpend / SaveBackSpend.</summary>
    Public Class SpendForwardOrBackSpendHelperClass
        Public Property FiscalYear As FiscalYear
        Public Property FundID As Integer
        Public Property StateAgencyID As Integer
        Public Property CommentThreadID As Integer?
        Public Property ReportonFNS As Boolean
        Public Property IsBackSpend As Boolean
        Public Property ConversionByAppUserID As Integer
        Public Property ScannedDocuments As List(Of YearEndConversionToScannedDocument)
        Public Property totalBackSpendAmount As Decimal
        Public Property NSAActualConversion As Decimal
        Public Property MISActualConversion As Decimal
        Public Property TotalConversion As Decimal
        Public Property ExpenseRevenuecategoryID As Integer
    End Class
End Namespace
