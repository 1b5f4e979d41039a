Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market food instrument record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketFoodInstrument
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property ExpirationDate As Date?
        Public Property FICreationStatusID As Integer
        Public Property Family As Family
        Public Property FamilyID As Integer?
        Public Property FarmersMarketFoodInstrumentParticipations As String
        Public Property FirstUseDate As Date?
        Public Property IndividualID As Integer
        Public Property LastUseDate As Date?
        Public Property ObligationAmount As Decimal?
        Public Property SerialNumber As Object

        Public Property IssuedDate As Date?
        Public Property PrintDate As Date?
        ''' <summary>The name printed on the booklet (the family's first parent or guardian).</summary>
        Public Property PrintName As String
        Public Property FarmersMarketRedemptionPeriodID As Integer?

        ''' <summary>Saves the booklet; a new one takes its ID.</summary>
        Public Sub AddOrUpdate()
            ID = DataServicesFactory.GetFoodDataService().SaveFarmersMarketFoodInstruments(New List(Of FarmersMarketFoodInstrument) From {Me}).Single()
        End Sub

        Public Shared Function GetFarmersMarketFoodInstrumentsByFamily(FamilyID As Integer) As List(Of FarmersMarketFoodInstrument)
            Return DataServicesFactory.GetFoodDataService().GetFarmersMarketFoodInstrumentsByFamily(FamilyID)
        End Function

        ''' <summary>What the family's booklets of the redemption period are worth, in all.</summary>
        Public Shared Function GetFarmersMarketRedemptionPeriodIssuanceAmountByFamily(FamilyID As Integer, FarmersMarketRedemptionPeriodID As Integer) As Decimal
            Return GetFarmersMarketFoodInstrumentsByFamily(FamilyID).Where(Function(_F) _F.FarmersMarketRedemptionPeriodID = FarmersMarketRedemptionPeriodID).Sum(Function(_F) _F.ObligationAmount.GetValueOrDefault())
        End Function

        ''' <summary>Deletes the booklets (prepared but not issued).</summary>
        Public Shared Sub DeleteFMFoodinstruments(Instruments As List(Of FarmersMarketFoodInstrument))
            DataServicesFactory.GetFoodDataService().DeleteFarmersMarketFoodInstruments(Instruments.Select(Function(_F) _F.ID).ToList())
        End Sub
        ''' <summary>The signature of whoever received the booklet.</summary>
        Public Property SignatureID As Integer?
        Public Property SignatureParentGuardianCareTakerID As Integer?
        Public Property SignatureProxyID As Integer?
        ''' <summary>When the instrument was voided; Nothing while it is not.</summary>
        Public Property VoidDate As Date?

        ''' <summary>Why it was voided (the void-and-print selection criteria).</summary>
        Public Property VoidCriteria As Integer


        ''' <summary>
        ''' Whether the booklets went to the family: every item is one of the product's, and each has an
        ''' issue (a transaction taking it out of stock) on record.
        ''' </summary>
        Public Shared Function IsFarmersMarketBookletsIssuanceSuccessful(FamilyID As Integer, WarehouseID As Integer, ProductID As Integer, ItemIDs As List(Of Integer)) As Boolean
            If ItemIDs Is Nothing OrElse ItemIDs.Count = 0 Then Return False
            For Each itemID In ItemIDs
                Dim booklet = Item.GetItem(itemID)
                If booklet Is Nothing OrElse booklet.ProductID <> ProductID Then Return False
                Dim issued = If(InventoryTransaction.GetInventoryTransactionByItemID(itemID), New List(Of InventoryTransaction))
                If Not issued.Any(Function(t) t.Quantity < 0) Then Return False
            Next
            Return True
        End Function
    End Class

End Namespace
