Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory pricing tier record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategoryPricingTier
        Inherits ModelBase

    End Class

End Namespace
