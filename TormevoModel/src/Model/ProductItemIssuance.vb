Namespace Tormevo.Model

    ''' <summary>
    ''' An inventory item (a breast pump, supplies, farmers' market goods) issued to a family.
    ''' </summary>
    Public Class ProductItemIssuance
        Inherits ModelBase

        ''' <summary>When the item came back; Nothing while the family still has it.</summary>
        Public Property ActualReturnDate As Date?
        Public Property CommentThreadID As Integer?
        Public Property FamilyID As Integer
        Public Property InventoryTransactionID As Integer
        Public Property IssuedDate As Date
        Public Property ItemID As Integer

        ''' <summary>Adds the issuance, or updates it when it has an ID (the return screen sets ActualReturnDate).</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataservice().SaveProductItemIssuance(Me)
        End Sub

        Public Shared Function GetProductItemIssuance(ID As Integer) As ProductItemIssuance
            Return DataServicesFactory.GetInventoryDataservice().GetProductItemIssuance(ID)
        End Function

        ''' <summary>The items issued to the family, returned or not, oldest first.</summary>
        Public Shared Function GetCurrentProductItemIssuancesForFamily(FamilyID As Integer) As List(Of ProductItemIssuance)
            Return DataServicesFactory.GetInventoryDataservice().GetProductItemIssuancesForFamily(FamilyID)
        End Function

        ''' <summary>The inventory items the family has been issued and not returned.</summary>
        Public Shared Function GetItemsCurrentlyIssued(FamilyID As Integer) As List(Of ProductInventoryItemSearchResult)
            Return DataServicesFactory.GetInventoryDataservice().GetItemsCurrentlyIssued(FamilyID)
        End Function

    End Class

End Namespace
