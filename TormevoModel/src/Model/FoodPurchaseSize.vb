Namespace Tormevo.Model

    ''' <summary>
    ''' Food purchase size record, as the view models read it.
    ''' </summary>
    Public Class FoodPurchaseSize
        Inherits ModelBase

        Public Property ConversionFactor As Decimal
        Public Property Name As String

        ''' <summary>The food subcategory the size is bought in.</summary>
        Public Property FoodSubcategoryID As Integer

        ''' <summary>The purchase sizes of the food subcategory.</summary>
        Public Function GetPurchaseSizes(FoodSubcategoryID As Integer) As List(Of FoodPurchaseSize)
            Return DataServicesFactory.GetFoodDataService().GetFoodPurchaseSizes(FoodSubcategoryID)
        End Function

        ''' <summary>Adds this size (name and conversion factor) as a new purchase size of the subcategory.</summary>
        Public Sub AddFoodPurchaseSize(FoodSubcategoryID As Integer)
            Me.FoodSubcategoryID = FoodSubcategoryID
            ID = 0
            ID = DataServicesFactory.GetFoodDataService().SaveFoodPurchaseSize(Me)
        End Sub

        ''' <summary>Deletes this purchase size.</summary>
        Public Function DeleteFoodPurchaseSize() As Boolean
            Return DataServicesFactory.GetFoodDataService().DeleteFoodPurchaseSize(ID)
        End Function

    End Class

End Namespace
