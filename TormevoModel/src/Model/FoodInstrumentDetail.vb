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
        ''' <summary>The quantity as printed, without its unit; formula in cans as of the first use and issue dates.</summary>
        Public Function QuantityString(FirstUseDate As Date, IssueDate As Date) As String
            Dim subcategory = If(FoodSubcategory, FoodSubcategory.GetFoodSubcategory(FoodSubcategoryID))
            If subcategory Is Nothing Then Return Quantity.ToString()
            Return subcategory.GetQuantityStringbyCategoryCode(Quantity, FirstUseDate, IssueDate)
        End Function

        ''' <summary>The images of the redeemed check (front, back); an item is Nothing when the bank sent no such image.</summary>
        Public Shared Function GetCheckImage(FoodInstrument As FoodInstrument) As Tuple(Of Byte(), Byte())
            Return DataServicesFactory.GetFoodDataService().GetCheckImage(FoodInstrument.SerialNumber)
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
