Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction Transaction record, as the view models read it.
    ''' </summary>
    Public Class SanctionTransaction
        Inherits ModelBase

        ''' <summary>
        ''' This has the same fields as SanctionToPayment, in the same order. Rows come only from
        ''' the vendor data service, a page at a time.
        ''' </summary>
        Public Property lkSanctionTransactionTypeID As Integer?
        Public Property TransactionDate As Date
        Public Property AdjustmentAmount As Decimal
        Public Property TransactionAmount As Decimal
        Public Property SanctionID As Integer
        Public Property AdjustmentDate As Date
        Public Property IsPayment As Boolean
        Public Property TransactionDeleted As Boolean
        Public Property IsClaimed As Boolean
        Public Property Description As String

        ''' <summary>A page (StartRecord counts from 0) of the sanction payments the filter finds.</summary>
        Public Shared Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As SanctionTransactionFilter) As List(Of SanctionTransaction)
            ' StartRecord counts from 0, so StartRecord 20 with RecordCount 10 asks for the 21st
            ' to 30th records the filter finds.
            Return DataServicesFactory.GetVendorDataservice().GetSanctionTransactionPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        ''' <summary>
        ''' Pass the same filter as GetPage so that the count matches the pages. For example, a
        ''' count of 45 read 10 at a time gives 5 pages, and the last page holds 5.
        ''' </summary>
        Public Shared Function GetRecordCount(Filter As SanctionTransactionFilter) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetSanctionTransactionCount(Filter)
        End Function
    End Class
End Namespace
