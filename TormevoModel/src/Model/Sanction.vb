Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction record, as the view models read it.
    ''' </summary>
    Public Class Sanction
        Inherits ModelBase

        Public Enum SanctionType
            Vendor
            Participant
        End Enum
        Public Property TransactionHistory As List(Of SanctionTransactionHistory)
        Public Property CommentThreadID As Integer?
        Public Property HasScannedDocuments As Boolean
        Public Property VendorID As Integer?
        Public Property BalanceDue As Decimal
        Public Property StateAccountingPreTransactionID As Integer
        Public Property ScannedDocuments As List(Of SanctionScannedDocument)
        Public Property AlternateID As String
        Public Property Name As String
        Public Property CaseNumber As String
        Public Property DueDate As Date
        Public Property InitialAmount As Decimal
    End Class
End Namespace
