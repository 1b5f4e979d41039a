Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory authorization record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategoryAuthorization
        Inherits ModelBase

        Public Property EndDate As Date?
        Public Property FoodSubcategoryID As Integer
        Public Property ReconstitutedFluidOunces As Object
        Public Property StartDate As Date

        ''' <summary>The food category of the subcategory.</summary>
        Public Property FoodCategoryID As Integer

        ''' <summary>The authorization timeframes of the food subcategory of that category.</summary>
        Public Shared Function GetAuthorizations(FoodCategoryID As Integer, FoodSubcategoryID As Integer) As List(Of FoodSubcategoryAuthorization)
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategoryAuthorizations(FoodCategoryID, FoodSubcategoryID)
        End Function

        ''' <summary>Saves the authorization timeframe under that food category; returns its ID.</summary>
        Public Shared Function SaveAuthorization(Authorization As FoodSubcategoryAuthorization, FoodCategoryID As Integer) As Integer
            Authorization.FoodCategoryID = FoodCategoryID
            Return DataServicesFactory.GetFoodDataService().SaveFoodSubcategoryAuthorization(Authorization)
        End Function

        ''' <summary>Deletes the authorization timeframe (of a subcategory of that food category).</summary>
        Public Shared Function DeleteAuthorization(ID As Integer, FoodCategoryID As Integer) As Boolean
            Return DataServicesFactory.GetFoodDataService().DeleteFoodSubcategoryAuthorization(ID)
        End Function

    End Class

End Namespace
