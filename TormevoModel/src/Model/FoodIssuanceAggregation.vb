Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance aggregation: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceAggregation

        Public Property AlternateFundingSourceID As Integer
        Public Property FoodCategoryDescription As String
        Public Property FoodSubCategory As Object
        Public Property FoodSubCategoryDescription As String
        Public Property IsOrOptionSelected As Boolean
        Public Property Quantity As Integer
        Public Property QuantityString As String
        Public Property UoM As String

    End Class

End Namespace
