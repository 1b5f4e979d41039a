Namespace Tormevo.Model

    ''' <summary>
    ''' Food category record, as the view models read it.
    ''' </summary>
    Public Class FoodCategory
        Inherits ModelBase

        Public Property ActiveFoodSubcategories As List(Of FoodSubcategory)
        Public Property ActualFoodSubCategories As List(Of Object)
        Public Property CategoryCode As String
        Public Property Description As Object
        Public Property DisplayOrder As Integer?
        Public Property FoodSubcategories As List(Of FoodSubcategory)
        Public Property IsFormula As Boolean

    End Class

End Namespace
