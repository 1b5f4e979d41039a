Namespace Tormevo.Model

    ''' <summary>
    ''' Product type IDs (Product.ProductTypeID) the screens name: 3 breast pumps, 5 EBT cards, and the
    ''' farmers' market booklets kept in inventory.
    ''' </summary>
    Public Enum ProductTypeEnum
        BreastPump = 3
        EBT = 5
        FarmersMarket = 6
    End Enum

End Namespace
