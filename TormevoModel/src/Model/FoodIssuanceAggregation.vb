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


        Public Sub New()
        End Sub

        ''' <summary>That quantity of the food subcategory (cash value in cents, so whole), described as the subcategory is.</summary>
        Public Sub New(FoodSubCategory As FoodSubcategory, Quantity As Decimal)
            Me.FoodSubCategory = FoodSubCategory
            Me.Quantity = CInt(Math.Round(Quantity, MidpointRounding.AwayFromZero))
            If FoodSubCategory IsNot Nothing Then
                Me.FoodSubCategoryDescription = FoodSubCategory.Description
                If FoodSubCategory.FoodCategory IsNot Nothing Then Me.FoodCategoryDescription = FoodSubCategory.FoodCategory.Description
                If FoodSubCategory.UnitOfMeasure IsNot Nothing Then Me.UoM = FoodSubCategory.UnitOfMeasure.Name
            End If
        End Sub
    End Class

End Namespace
