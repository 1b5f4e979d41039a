Namespace Tormevo.Model

    ''' <summary>
    ''' Breast pump issuance contact record, as the view models read it.
    ''' </summary>
    Public Class BreastPumpIssuanceContact
        Inherits ModelBase

        Public Property ActualReturnDate As Date?
        Public Property ExpectedReturnDate As Date?
        Public Property FollowUpCommentThreadID As Integer?
        Public Property FollowUpDate As Date?
        Public Property InventoryTransaction As Object
        Public Property InventoryTransactionID As Integer
        Public Property IssuanceCommentThreadID As Integer
        Public Property IssuanceReason As Object
        Public Property ProductType As ProductType
        Public Property ProductTypeID As Integer
        Public Property ReservedDate As Date?
        Public Property ReturnCommentThreadID As Integer?
        Public Property ReturnSignature As Signature
        Public Property ReturnSignatureID As Integer?

    End Class

End Namespace
