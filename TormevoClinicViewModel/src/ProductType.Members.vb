''' <summary>
''' The product types the inventory screens list, each wrapped for binding.
''' </summary>
Partial Public Class ProductType

    ''' <summary>All product types when IsAll, else the active ones.</summary>
    Public Shared Function GetProductTypesByStatus(IsAll As Boolean) As List(Of ProductType)
        Return Tormevo.Model.ProductType.GetProductTypesByStatus(IsAll).ConvertAll(Function(t) New ProductType(t))
    End Function

    ''' <summary>The product type of EBT cards in inventory (the EBT card screens look their cards up under 5).</summary>
    Public Const EBT As Integer = 5

End Class
