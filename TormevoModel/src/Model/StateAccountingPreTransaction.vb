Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Pre Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingPreTransaction
        Inherits ModelBase

        Public Enum AccountingPreTransactionCategory
            Reserve
            Encumbrance
            Income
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
    End Class
End Namespace
