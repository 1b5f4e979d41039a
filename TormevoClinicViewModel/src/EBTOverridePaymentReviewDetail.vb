''' <summary>
''' Wraps one EBTRedemptionOverridePayment model object so a review detail view can read its fields.
''' Each read-only property reads straight through to the model on every access, so nothing is
''' cached and later changes to the wrapped object show up on the next read. Some values are turned
''' into strings, while the nullable amount and date values pass through unchanged.
''' </summary>
Public Class EBTOVerridePaymentReviewDetail
    Inherits ViewModelBase
    Private m_EBTRedemptionOverridePayment As Tormevo.Model.EBTRedemptionOverridePayment
    Public Sub New(EBTRedemptionOverridePayment As Tormevo.Model.EBTRedemptionOverridePayment)
        ' The reference is stored without a null check, so a Nothing argument makes every property
        ' getter fail when it is read.
        m_EBTRedemptionOverridePayment = EBTRedemptionOverridePayment
    End Sub

    Public ReadOnly Property EBTRedemptionOverride As Tormevo.Model.EBTRedemptionOverride
        Get
            Return m_EBTRedemptionOverridePayment.EBTRedemptionOverride
        End Get
    End Property

    Public ReadOnly Property UniqueTransactionNumber As String
        Get
            Return m_EBTRedemptionOverridePayment.UniqueTransactionNumber.ToString
        End Get
    End Property

    Public ReadOnly Property VendorName As String
        Get
            Return m_EBTRedemptionOverridePayment.VendorName
        End Get
    End Property

    Public ReadOnly Property VendorID As String
        Get
            ' The text comes from the model's VendorWicIdForDisplay value, not from a field named
            ' VendorID.
            Return m_EBTRedemptionOverridePayment.VendorWicIdForDisplay.ToString
        End Get
    End Property

    ''' <summary>
    ''' A Nothing from the model reaches the view as Nothing rather than as zero.
    ''' </summary>
    Public ReadOnly Property AdjustedAmount As Nullable(Of Decimal)
        Get
            Return m_EBTRedemptionOverridePayment.AdjustedAmount
        End Get
    End Property

    Public ReadOnly Property AdjustedByUser As String
        Get
            Return m_EBTRedemptionOverridePayment.AdjustedByUser
        End Get
    End Property
    Public ReadOnly Property AdjustedDate As Nullable(Of DateTime)
        Get
            Return m_EBTRedemptionOverridePayment.AdjustedDate
        End Get
    End Property

    Public ReadOnly Property ACHPaymentRequestTrace As String
        Get
            Return m_EBTRedemptionOverridePayment.ACHPaymentRequestTrace
        End Get
    End Property

    Public ReadOnly Property ACHFileName As String
        Get
            Return m_EBTRedemptionOverridePayment.ACHFileName
        End Get
    End Property

    Public ReadOnly Property ACHPaymentRequestTransmittedDateTime As Nullable(Of DateTime)
        Get
            Return m_EBTRedemptionOverridePayment.ACHPaymentRequestTransmittedDateTime
        End Get
    End Property
    Public ReadOnly Property notCommunicatedToEBT As Boolean
        Get
            ' The value is the model's canDelete flag, exposed under a different name.
            Return m_EBTRedemptionOverridePayment.canDelete
        End Get
    End Property
End Class
