Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption transaction detail record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionTransactionDetail
        Inherits ModelBase

        ''' <summary>
        ''' The subcategory object and its ID are separate properties; the object may be Nothing
        ''' while the ID is set.
        ''' </summary>
        Public Property BenefitFoodSubcategory As FoodSubcategory
        Public Property BenefitFoodSubcategoryID As Integer
        Public Property BenefitUnitDescription As String
        Public Property EBTRedemptionTransactionID As Integer
        ''' <summary>
        ''' The EBTPurchaseDetail constructor copies these amounts, the UPC fields and the unit
        ''' description; it does not copy the IDs of the UPC, transaction and subcategory.
        ''' </summary>
        Public Property PaidAmount As Decimal
        Public Property PaidQuantity As Integer
        Public Property RequestedPurchaseAmount As Decimal
        Public Property UPCCode As String
        Public Property UPCDescription As String
        Public Property UPCID As Integer

        Public Shared Function GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID As Integer) As EBTRedemptionTransactionDetail
            Return DataServicesFactory.GetFoodDataService().GetEBTRedemptionTransactionDetail(EBTRedemptionTransactionDetailID)
        End Function
    End Class

End Namespace
