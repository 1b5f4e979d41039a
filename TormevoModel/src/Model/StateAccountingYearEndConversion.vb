Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Year End Conversion record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingYearEndConversion
        Inherits ModelBase

        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property CommentThreadID As Integer?
        Public Property CalculatedAmount As Decimal
        Public Property StateAccountingTransactionFromID As Integer
        Public Property StateAccountingTransactionToID As Integer
    End Class
End Namespace
