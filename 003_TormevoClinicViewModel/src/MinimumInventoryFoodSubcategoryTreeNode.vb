''' <summary>
''' A food subcategory under a food category in the minimum inventory definitions tree.
''' </summary>
Public Class MinimumInventoryFoodSubcategoryTreeNode
    Inherits ViewModelBase

    Public Event GridNeedsUpdate()
End Class
