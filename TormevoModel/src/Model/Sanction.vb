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

        ''' <summary>A page (StartRecord counts from 0) of the sanctions the filter finds.</summary>
        Public Shared Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As SanctionFilter) As List(Of Sanction)
            Return DataServicesFactory.GetVendorDataservice().GetSanctionPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Shared Function GetRecordCount(Filter As SanctionFilter) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetSanctionCount(Filter)
        End Function

        ''' <summary>Applies the payment to the sanction of that state accounting pre-transaction.</summary>
        Public Shared Sub LinkPayment(StateAccountingPreTransactionID As Integer, PaymentID As Integer)
            DataServicesFactory.GetVendorDataservice().LinkSanctionPayment(StateAccountingPreTransactionID, PaymentID)
        End Sub

        ''' <summary>Takes the payment off the sanction it was applied to.</summary>
        Public Shared Sub UnlinkPayment(PaymentID As Integer)
            DataServicesFactory.GetVendorDataservice().UnlinkSanctionPayment(PaymentID)
        End Sub

        ''' <summary>Stores an adjustment of a sanction; returns its ID.</summary>
        Public Shared Function SaveTransaction(Transaction As SanctionToPayment) As Integer
            Return DataServicesFactory.GetVendorDataservice().SaveSanctionTransaction(Transaction)
        End Function

        ''' <summary>Deletes the adjustment, taking its amount off the sanction's balance.</summary>
        Public Shared Sub DeleteTransaction(TransactionID As Integer)
            DataServicesFactory.GetVendorDataservice().DeleteSanctionTransaction(TransactionID)
        End Sub

        Public Shared Sub SaveScannedDocuments(Documents As List(Of SanctionScannedDocument))
            DataServicesFactory.GetVendorDataservice().SaveSanctionScannedDocuments(Documents)
        End Sub

        ''' <summary>Links the comment thread to the sanction.</summary>
        Public Shared Sub SaveCommentThread(SanctionID As Integer, CommentThreadID As Integer)
            DataServicesFactory.GetVendorDataservice().SaveSanctionCommentThread(SanctionID, CommentThreadID)
        End Sub
    End Class
End Namespace
