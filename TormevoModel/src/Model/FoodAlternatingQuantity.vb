Namespace Tormevo.Model

    ''' <summary>
    ''' Food alternating quantity record, as the view models read it.
    ''' </summary>
    Public Class FoodAlternatingQuantity
        Inherits ModelBase

        Public Property FoodClassificationID As Integer
        Public Property FoodSubcategoryID As Integer
        Public Property MaximumQuantity As Integer
        Public Property Month1Quantity As Integer
        Public Property Month2Quantity As Integer

        ''' <summary>Makes these quantities, and only these, the alternating quantities of the food classification.</summary>
        Public Shared Sub SaveAlternatingQuantityDefinition(FoodClassificationID As Integer, Quantities As List(Of FoodAlternatingQuantity))
            DataServicesFactory.GetFoodDataService().SaveAlternatingQuantityDefinition(FoodClassificationID, Quantities)
        End Sub

        ''' <summary>The alternating quantities of the food classification.</summary>
        Public Shared Function GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID As Integer) As List(Of FoodAlternatingQuantity)
            Return DataServicesFactory.GetFoodDataService().GetAlternatingQuantitiesByFoodClassificationID(FoodClassificationID)
        End Function

    End Class

End Namespace
