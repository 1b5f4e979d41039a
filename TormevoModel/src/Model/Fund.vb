Namespace Tormevo.Model

    ''' <summary>
    ''' Fund record, as the view models read it.
    ''' </summary>
    Public Class Fund
        Inherits ModelBase

        Public Property Name As String

        Public Shared Function GetAllFunds() As List(Of Fund)
            Return DataServicesFactory.GetFinanceDataService().GetAllFunds()
        End Function

        Public Shared Function GetFundByID(ID As Integer) As Fund
            Return DataServicesFactory.GetFinanceDataService().GetFundByID(ID)
        End Function

        ''' <summary>The fund the chart-of-accounts line (LevelInfo) books to; Nothing when there is none.</summary>
        Public Shared Function GetFundByLevelInfoID(LevelInfoID As Integer) As Fund
            Return DataServicesFactory.GetFinanceDataService().GetFundByLevelInfoID(LevelInfoID)
        End Function

        ''' <summary>
        ''' The fund the chart of accounts books the expense or revenue category to in the fiscal year;
        ''' 0 when none does.
        ''' </summary>
        Public Shared Function GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer, FiscalYearID As Integer) As Integer
            Return DataServicesFactory.GetFinanceDataService().GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID, FiscalYearID, Nothing)
        End Function

        ''' <summary>As above, for the fiscal year the date falls in.</summary>
        Public Shared Function GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer, AsOf As Date) As Integer
            Return DataServicesFactory.GetFinanceDataService().GetFundIDByExpenseRevenueCategory(ExpenseRevenueCategoryID, Nothing, AsOf)
        End Function

        ''' <summary>Every fund the chart of accounts books the category to, in any fiscal year.</summary>
        Public Shared Function GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID As Integer) As List(Of Integer)
            Return DataServicesFactory.GetFinanceDataService().GetAllFundIDsByExpenseRevenueCategory(ExpenseRevenueCategoryID)
        End Function

        ''' <summary>
        ''' What each of the state agency's grants put into the fund for the fiscal year: (grant title, amount).
        ''' </summary>
        Public Shared Function GetBreakdownByFiscalYear(FundID As Integer, FiscalYearID As Integer, StateAgencyID As Integer) As List(Of Tuple(Of String, Decimal))
            Return DataServicesFactory.GetFinanceDataService().GetFundBreakdownByFiscalYear(FundID, FiscalYearID, StateAgencyID)
        End Function

        ''' <summary>The funds closed on the year-end closing of other funds (those the main year-end closing leaves out).</summary>
        Public Shared Function GetFundsExclude() As List(Of Fund)
            Return DataServicesFactory.GetFinanceDataService().GetFundsExclude()
        End Function

        ''' <summary>True for a fund the main year-end closing leaves out: it is closed on the year-end closing of other funds.</summary>
        Public Property IsExcludedFromYearEndClose As Boolean
    End Class

End Namespace
