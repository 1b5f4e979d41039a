Namespace Tormevo.Model

    ''' <summary>
    ''' IDs of the inventory transaction types (ctTransactionTypeID) the food screens post: food
    ''' issued from a local inventory to a participant, moved to a local agency's inventory, and
    ''' special milk issued for a local agency. Deployment is InventoryTransactionTypeEnum's.
    ''' </summary>
    Public Enum TransactionTypes
        Deployment = InventoryTransactionTypeEnum.Deployment
        FoodLocalIssuance = 20
        FoodLocalTransfer = 21
        FoodMilkSpecial = 22
        ''' <summary>A breast pump issued to a participant (as Warehouse.IssueItemFromInventory posts it and the return screen reads it).</summary>
        Breast_Pump_Issuance = InventoryTransactionTypeEnum.Deployment
    End Enum

    ''' <summary>Product type IDs (ProductTypeID) the participant screens name, as ProductTypeEnum numbers them.</summary>
    Public Enum ProductTypes
        Breast_Pump = ProductTypeEnum.BreastPump
        ''' <summary>The ID cards of the fictional participants of compliance and educational buys.</summary>
        Card = 4
    End Enum

End Namespace
