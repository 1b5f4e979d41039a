Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption override payment record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionOverridePayment
        Inherits ModelBase

        ''' <summary>
        ''' The ACH file name, trace and transmission time describe the payment request sent for the
        ''' override; this class only holds them and computes none of them.
        ''' </summary>
        Public Property ACHFileName As String
        Public Property ACHPaymentRequestTrace As String
        Public Property ACHPaymentRequestTransmittedDateTime As Date
        Public Property AdjustedAmount As Decimal
        Public Property AdjustedByUser As String
        Public Property AdjustedDate As Date
        ''' <summary>
        ''' The override being paid; its TotalPayment is what the redeemed item is paid once that
        ''' override is saved.
        ''' </summary>
        Public Property EBTRedemptionOverride As EBTRedemptionOverride
        Public Property UniqueTransactionNumber As Integer
        Public Property VendorName As String
        Public Property VendorWicIdForDisplay As Object
        Public Property canDelete As String

    End Class

End Namespace
