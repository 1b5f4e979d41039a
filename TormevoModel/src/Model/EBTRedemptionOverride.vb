Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption override record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionOverride
        Inherits ModelBase

        Public Property EBTRedemptionTransactionDetailID As Integer

        Public Property FIOverridePaymentReasonID As Integer

        ''' <summary>What is paid for the redeemed item once the override is saved.</summary>
        Public Property TotalPayment As Decimal
        ''' <summary>The day the override was saved.</summary>
        Public Property OverrideDate As Date?

        ''' <summary>Saves the override (a new one takes its ID); the redeemed item is then paid TotalPayment.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetFoodDataService().SaveEBTRedemptionOverride(Me)
        End Sub
    End Class

End Namespace
