Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingTransaction
        Inherits ModelBase

        Public Property TransactionAmount As Decimal
        Public Property Description As String
        Public Property LevelInfoID As Integer
        Public Property AccountingTransactionId As Integer
        Public Property TransactionDateTime As Date
        ''' <summary>The tracking number (or a note such as "Fund Conversion") the transaction is filed under.</summary>
        Public Property AccountingString As String
        Public Property FederalFiscalYearID As Integer
        Public Property StateAgencyID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property FundID As Integer?
        ''' <summary>The chart of accounts row of LevelInfoID, filled by the expenditure queries.</summary>
        Public Property Levelinfo As LevelInfo

        ''' <summary>Saves the transaction; returns its ID.</summary>
        Public Function SaveTransaction() As Integer
            ID = DataServicesFactory.GetFinanceDataService().SaveStateAccountingTransaction(Me)
            Return ID
        End Function

        Public Shared Function GetStateAccountingTransactionByID(ID As Integer) As StateAccountingTransaction
            Return DataServicesFactory.GetFinanceDataService().GetStateAccountingTransactionByID(ID)
        End Function

        Public Shared Function GetStateAccountingTransactionByAccountingString(AccountingString As String) As List(Of StateAccountingTransaction)
            Return DataServicesFactory.GetFinanceDataService().GetStateAccountingTransactionsByAccountingString(AccountingString)
        End Function

        ''' <summary>The state agency's own expenditures of the fund in the period, each with its Levelinfo.</summary>
        Public Shared Function GetExpenditureDetailsByLevelinfoes(StateAgencyID As Integer, FundID As Integer, StartDate As Date, EndDate As Date) As List(Of StateAccountingTransaction)
            Return DataServicesFactory.GetFinanceDataService().GetExpenditureDetails(StateAgencyID, False, FundID, StartDate, EndDate)
        End Function

        ''' <summary>The local agency's expenditures of the fund in the period, each with its Levelinfo.</summary>
        Public Shared Function GetLocalAgencyExpenditureDetailsByLevelinfoes(LocalAgencyID As Integer, FundID As Integer, StartDate As Date, EndDate As Date) As List(Of StateAccountingTransaction)
            Return DataServicesFactory.GetFinanceDataService().GetExpenditureDetails(LocalAgencyID, True, FundID, StartDate, EndDate)
        End Function

        ''' <summary>The sum of the state agency's transactions of the fund in the period (spending counts negative).</summary>
        Public Shared Function GetSpendingByStateAgencyAndFund(StateAgencyID As Integer, FundID As Integer, StartDate As Date, EndDate As Date) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetExpenditureDetails(StateAgencyID, False, FundID, StartDate, EndDate).Sum(Function(t) t.TransactionAmount)
        End Function
    End Class
End Namespace
