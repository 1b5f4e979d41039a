Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory pricing tier record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategoryPricingTier
        Inherits ModelBase

        Public Property Description As String
        Public Property DisplayOrder As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property IsDefault As Boolean
        Public Property TierName As String

    End Class

End Namespace
