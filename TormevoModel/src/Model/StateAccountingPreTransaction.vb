Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Pre Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingPreTransaction
        Inherits ModelBase

        Public Enum AccountingPreTransactionCategory
            Income = 1
            Reserve = 2
            Encumbrance = 3
            StateAgencyInvoice
            StateWarrant
            TransferOut
            USDA
        End Enum
        Public Property LevelInfoID As Integer
        Public Property Amount As Decimal
        Public Property StartDate As Date
        Public Property CommentThreadID As Integer?
        Public Property AccountingPreTransactionCategoryID As Integer?
        Public Property Name As String
        Public Property AlertDate As Date?
        Public Property ReconciledDateTime As Date?
        Public Property IsManuallyEntered As Boolean?
        Public Property EncumbranceMethodID As Integer?
        Public Property StateAgencyID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property FundID As Integer?
        ''' <summary>The tracking number (e.g. the invoice number) the pre-transaction is filed under.</summary>
        Public Property TrackingData As String

        Public Function Save() As Integer
            ID = DataServicesFactory.GetFinanceDataService().SaveStateAccountingPreTransaction(Me)
            Return ID
        End Function

        Public Function Delete() As Boolean
            Return DataServicesFactory.GetFinanceDataService().DeleteStateAccountingPreTransaction(ID)
        End Function

        Public Shared Function GetTransactionsByID(ID As Integer) As StateAccountingPreTransaction
            Return DataServicesFactory.GetFinanceDataService().GetStateAccountingPreTransactionByID(ID)
        End Function

        ''' <summary>The agency's pre-transactions of the category starting in the period; IsLocalAgency 1 for a local agency, 0 for a state agency.</summary>
        Public Shared Function GetTransactionsByDate(CategoryID As Integer, IsLocalAgency As Integer, AgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of StateAccountingPreTransaction)
            Return GetInRange(StartDate, EndDate).Where(Function(t) t.AccountingPreTransactionCategoryID.GetValueOrDefault() = CategoryID AndAlso If(IsLocalAgency = 1, t.LocalAgencyID, t.StateAgencyID).GetValueOrDefault() = AgencyID).ToList()
        End Function

        ''' <summary>Every pre-transaction starting in the period.</summary>
        Public Shared Function GetInRange(StartDate As Date, EndDate As Date) As List(Of StateAccountingPreTransaction)
            Return DataServicesFactory.GetFinanceDataService().GetStateAccountingPreTransactionsInRange(StartDate, EndDate)
        End Function

        ''' <summary>The total the state agency has encumbered from the fund in the period.</summary>
        Public Shared Function GetEncumbrancesByStateAgency(StateAgencyID As Integer, FundID As Integer, StartDate As Date, EndDate As Date) As Decimal
            Return GetTransactionsByDate(AccountingPreTransactionCategory.Encumbrance, 0, StateAgencyID, StartDate, EndDate).Where(Function(t) t.FundID.GetValueOrDefault() = FundID).Sum(Function(t) t.Amount)
        End Function

        ''' <summary>The income the state agency collected (from vendors) on the fiscal year's chart of accounts.</summary>
        Public Shared Function GetVendorCollections(StateAgencyID As Integer, FiscalYearID As Integer) As Decimal
            Dim codes = LevelInfo.GetLevelInfosbyFiscalYearId(FiscalYearID).Select(Function(l) l.ID).ToList()
            Return GetInRange(Date.MinValue, Date.MaxValue).Where(Function(t) t.AccountingPreTransactionCategoryID.GetValueOrDefault() = AccountingPreTransactionCategory.Income AndAlso t.StateAgencyID.GetValueOrDefault() = StateAgencyID AndAlso codes.Contains(t.LevelInfoID)).Sum(Function(t) t.Amount)
        End Function

        ''' <summary>True once the transaction's amount is allocated to its funds.</summary>
        Public Property IsAllocated As Boolean
    End Class
End Namespace
