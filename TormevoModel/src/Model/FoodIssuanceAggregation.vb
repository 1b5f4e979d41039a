Namespace Tormevo.Model

    ''' <summary>
    ''' Food issuance aggregation: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodIssuanceAggregation

        Public Property AlternateFundingSourceID As Integer
        Public Property FoodCategoryDescription As String
        Public Property FoodSubCategory As FoodSubcategory
        Public Property FoodSubCategoryDescription As String
        Public Property IsOrOptionSelected As Boolean
        Public Property Quantity As Integer
        ''' <summary>The quantity as printed, without its unit (UoM); formula in cans as of the first use and issue dates.</summary>
        Public Function QuantityString(FirstUseDate As Date, IssueDate As Date) As String
            If FoodSubCategory Is Nothing Then Return Quantity.ToString()
            Return FoodSubCategory.GetQuantityStringbyCategoryCode(Quantity, FirstUseDate, IssueDate)
        End Function
        Public Property UoM As String


        Public Sub New()
        End Sub

        ''' <summary>That quantity of the subcategory.</summary>
        Public Sub New(FoodSubCategory As FoodSubcategory, Quantity As Integer)
            Me.FoodSubCategory = FoodSubCategory
            Me.Quantity = Quantity
            If FoodSubCategory IsNot Nothing Then
                FoodSubCategoryDescription = FoodSubCategory.Description
                UoM = FoodSubCategory.GetUnitOfMeasureByCategoryCode()
            End If
        End Sub


        ''' <summary>That quantity of the food subcategory (cash value in cents, so whole), described as the subcategory is.</summary>
        Public Sub New(FoodSubCategory As FoodSubcategory, Quantity As Decimal)
            Me.FoodSubCategory = FoodSubCategory
            Me.Quantity = CInt(Math.Round(Quantity, MidpointRounding.AwayFromZero))
            If FoodSubCategory IsNot Nothing Then
                Me.FoodSubCategoryDescription = FoodSubCategory.Description
                If FoodSubCategory.FoodCategory IsNot Nothing Then Me.FoodCategoryDescription = FoodSubCategory.FoodCategory.Description
                Me.UoM = FoodSubCategory.GetUnitOfMeasureByCategoryCode()
            End If
        End Sub
    End Class

End Namespace
