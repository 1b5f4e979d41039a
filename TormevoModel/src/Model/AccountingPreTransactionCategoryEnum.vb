Namespace Tormevo.Model

    ''' <summary>
    ''' The categories of a state accounting pre-transaction (AccountingPreTransactionCategoryID), as
    ''' StateAccountingPreTransaction.AccountingPreTransactionCategory numbers them, with the expense
    ''' a rebate invoice posts.
    ''' </summary>
    Public Enum AccountingPreTransactionCategoryEnum
        Income = 1
        Reserve = 2
        Encumbrance = 3
        StateAgencyInvoice = 4
        StateWarrant = 5
        TransferOut = 6
        USDA = 7
        Expense = 8
    End Enum

End Namespace
