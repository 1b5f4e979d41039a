Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument detail record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentDetail
        Inherits ModelBase

        Public Property AlternateFundingSourceID As Integer
        Public Property FoodInstrumentID As Integer
        Public Property FoodSubCategoryDescription As String
        Public Property FoodSubcategory As FoodSubcategory
        Public Property FoodSubcategoryID As Integer
        Public Property IsOrOptionSelected As Boolean?
        Public Property Quantity As Integer

        ''' <summary>The quantity as its subcategory shows it for an instrument first usable that day and issued then (formula in cans).</summary>
        Public Function QuantityString(FirstUseDate As Date, IssueDateTime As Date) As String
            Dim subcategory = If(FoodSubcategory, If(FoodSubcategoryID > 0, Tormevo.Model.FoodSubcategory.GetFoodSubcategory(FoodSubcategoryID), Nothing))
            If subcategory Is Nothing Then Return Quantity.ToString()
            Return subcategory.GetQuantityStringbyCategoryCode(Quantity, FirstUseDate, IssueDateTime)
        End Function

        ''' <summary>Copies what this detail prescribes (not its ID or instrument) into the other detail.</summary>
        Public Sub CopyTo(Target As FoodInstrumentDetail)
            Target.AlternateFundingSourceID = AlternateFundingSourceID
            Target.FoodSubCategoryDescription = FoodSubCategoryDescription
            Target.FoodSubcategory = FoodSubcategory
            Target.FoodSubcategoryID = FoodSubcategoryID
            Target.IsOrOptionSelected = IsOrOptionSelected
            Target.Quantity = Quantity
        End Sub

        ''' <summary>The details of the food instrument.</summary>
        Public Shared Function GetFoodInstrumentDetailsByFoodInstrument(FoodInstrumentID As Integer) As List(Of FoodInstrumentDetail)
            Return DataServicesFactory.GetFoodDataService().GetFoodInstrumentDetails(FoodInstrumentID)
        End Function

    End Class

End Namespace
