Namespace Tormevo.Model

    ''' <summary>
    ''' EBT redemption transaction record, as the view models read it.
    ''' </summary>
    Public Class EBTRedemptionTransaction
        Inherits ModelBase

        Public Property AcquiringInstitutionId As Integer
        Public Property DiscountAmount As Decimal
        Public Property EBTCardInventoryItemID As Integer
        ''' <summary>
        ''' The transaction's detail lines. The list has no initializer, so it is Nothing until a
        ''' data service fills it; check it before iterating. Each line maps to an EBTPurchaseDetail
        ''' through that class's constructor.
        ''' </summary>
        Public Property EBTRedemptionTransactionDetails As List(Of EBTRedemptionTransactionDetail)
        Public Property EBTTransactionDateTime As Date
        Public Property EBTUniqueTransactionID As Integer
        ''' <summary>
        ''' This ID is nullable, unlike the other IDs here, so readers must test HasValue before
        ''' using it.
        ''' </summary>
        Public Property FamilyID As Integer?
        Public Property FamilyWicID As Integer
        ''' <summary>
        ''' These dates are nullable here, unlike the first and last use dates of
        ''' EBTBenefitActivity, so a transaction may carry neither date.
        ''' </summary>
        Public Property FirstUseDate As Date?
        Public Property ForwardingInstitutionId As Integer
        Public Property IndividualID As Integer
        Public Property IsDebit As Boolean
        Public Property IsReconciled As Boolean
        Public Property LastUseDate As Date?
        Public Property MockParticipantID As Integer
        Public Property PaidAmount As Decimal
        Public Property PaidDate As Date
        ''' <summary>
        ''' Both the month object and its ID are held, and nothing in this class keeps them
        ''' matching, so set both together.
        ''' </summary>
        Public Property ParticipationMonth As ParticipationMonth
        Public Property ParticipationMonthID As Integer
        Public Property PeerGroupID As Integer
        Public Property PeerGroupName As String
        Public Property ReceivingInstitutionId As Integer
        Public Property RequestedAmount As Decimal
        Public Property StateAgencyID As Integer
        ''' <summary>
        ''' This adjustment is held as text, not as a Decimal like the other amounts, so it must be
        ''' parsed before any arithmetic.
        ''' </summary>
        Public Property TotalNTEAdjustment As String
        Public Property VendorCardTerminalId As Integer
        Public Property VendorID As Integer
        Public Property VendorTransactionDateTime As Date
        Public Property VendorWicId As Integer
        ''' <summary>
        ''' The display form sits beside the integer VendorWicId; EBTRedemptionOverridePayment has a
        ''' property of the same name typed as Object.
        ''' </summary>
        Public Property VendorWicIdForDisplay As String
        Public Property Vendorname As String
        Public Property ctEBTRedemptionTransactionTypeID As Integer
        Public Property lkEBTRejectionReasonID As Integer

        ''' <summary>
        ''' GetStateAgencyID is passed first as the state agency ID, then ID; the food data service
        ''' computes the total.
        ''' </summary>
        Public Shared Function CalculateTotalRedemptionAmount(GetStateAgencyID As Integer, ID As Integer) As Decimal
            Return DataServicesFactory.GetFoodDataService().CalculateTotalRedemptionAmount(GetStateAgencyID, ID)
        End Function

        Public Shared Function GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID As Integer) As EBTRedemptionTransaction
            Return DataServicesFactory.GetFoodDataService().GetEBTRedemptionTransactionByID(EBTRedemptionTransactionID)
        End Function

        Public Shared Function GetAllEBTTransactionDetailsForClinicView(StartDate As Date, EndDate As Date, ID As Integer) As List(Of JournalTransactionHistory)
            Return DataServicesFactory.GetFoodDataService().GetAllEBTTransactionDetailsForClinicView(StartDate, EndDate, ID)
        End Function

        ''' <summary>
        ''' Pass the same filter to this call and to the count below, so both use one set of dates,
        ''' vendor and sort fields.
        ''' </summary>
        Public Shared Function GetAllEBTTransactionDetailsForVendorView(Filter As EBTTransactionByVendorSearchCriteria) As List(Of JournalTransactionHistory)
            Return DataServicesFactory.GetFoodDataService().GetAllEBTTransactionDetailsForVendorView(Filter)
        End Function

        Public Shared Function GetAllEBTTransactionCountForVendorView(Filter As EBTTransactionByVendorSearchCriteria) As Integer
            Return DataServicesFactory.GetFoodDataService().GetAllEBTTransactionCountForVendorView(Filter)
        End Function

        ''' <summary>The transaction of that ID with its detail lines (Item1), the card holder's first and last name and the card's number (Item2).</summary>
        Public Function GetEBTRedemptionTransactionDetails(EBTRedemptionTransactionID As Integer) As Tuple(Of EBTRedemptionTransaction, Tuple(Of String, String, String))
            ' This method uses no instance state, so any instance, even a new empty one, returns
            ' the transaction of the given ID rather than itself.
            Return DataServicesFactory.GetFoodDataService().GetEBTRedemptionTransactionDetails(EBTRedemptionTransactionID)
        End Function
    End Class

End Namespace
