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
        ''' <summary>The quantity as printed, with its unit; formula in cans as of the first use and issue dates.</summary>
        Public Function QuantityString(FirstUseDate As Date, IssueDate As Date) As String
            Dim subcategory = TryCast(FoodSubCategory, FoodSubcategory)
            If subcategory Is Nothing Then Return (Quantity.ToString() & " " & UoM).Trim()
            Return subcategory.GetQuantityStringbyCategoryCode(Quantity, FirstUseDate, IssueDate)
        End Function
        Public Property UoM As String

    End Class

End Namespace
