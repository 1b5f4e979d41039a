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
        Public Property IsOrOptionSelected As Boolean
        Public Property Quantity As Integer
        Public Property QuantityString As String


        ''' <summary>The images of the redeemed check (front, back); an item is Nothing when the bank sent no such image.</summary>
        Public Shared Function GetCheckImage(FoodInstrument As FoodInstrument) As Tuple(Of Byte(), Byte())
            Return DataServicesFactory.GetFoodDataService().GetCheckImage(FoodInstrument.SerialNumber)
        End Function
    End Class

End Namespace
