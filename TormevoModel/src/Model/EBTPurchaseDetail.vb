Namespace Tormevo.Model

    ''' <summary>
    ''' EBT purchase detail record, as the view models read it.
    ''' </summary>
    Public Class EBTPurchaseDetail
        Inherits ModelBase

        Public Sub New()
        End Sub

        ''' <summary>The purchase line of the redemption line: the product bought, the benefit it took from and the amounts.</summary>
        Public Sub New(Detail As EBTRedemptionTransactionDetail)
            ID = Detail.ID
            UPCCode = Detail.UPCCode
            UPCDescription = Detail.UPCDescription
            BenefitUnitDescription = Detail.BenefitUnitDescription
            PaidQuantity = Detail.PaidQuantity
            RequestedPurchaseAmount = Detail.RequestedPurchaseAmount
            PaidAmount = Detail.PaidAmount
        End Sub

        ''' <summary>The UPC bought.</summary>
        Public Property UPCCode As String
        ''' <summary>What the UPC is.</summary>
        Public Property UPCDescription As String
        ''' <summary>The unit of the benefit the purchase took from.</summary>
        Public Property BenefitUnitDescription As String
        ''' <summary>How many were paid for.</summary>
        Public Property PaidQuantity As Integer
        ''' <summary>The amount the vendor asked for.</summary>
        Public Property RequestedPurchaseAmount As Decimal
        ''' <summary>The amount paid.</summary>
        Public Property PaidAmount As Decimal

    End Class

End Namespace
