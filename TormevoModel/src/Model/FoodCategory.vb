Namespace Tormevo.Model

    ''' <summary>
    ''' Food category record, as the view models read it.
    ''' </summary>
    Public Class FoodCategory
        Inherits ModelBase

        ''' <summary>
        ''' Set by whoever builds the record; GetActiveFoodSubcategories does not read or fill it
        ''' but asks the data service afresh for a given date.
        ''' </summary>
        Public Property ActiveFoodSubcategories As List(Of FoodSubcategory)
        Public Property ActualFoodSubCategories As List(Of Object)
        Public Property CategoryCode As String
        Public Property Description As String
        Public Property DisplayOrder As Integer?
        Public Property FoodSubcategories As List(Of FoodSubcategory)
        Public Property IsFormula As Boolean

        ''' <summary>
        ''' Each shared lookup here gets a food data service from DataServicesFactory on every call
        ''' and returns its result as is, with nothing cached on the class.
        ''' </summary>
        Public Shared Function GetAllFoodCategories() As List(Of FoodCategory)
            Return DataServicesFactory.GetFoodDataService().GetAllFoodCategories()
        End Function

        Public Property IsCashValue As Boolean

        Public Shared Function GetFoodCategory(FoodCategoryID As Integer) As FoodCategory
            Return DataServicesFactory.GetFoodDataService().GetFoodCategory(FoodCategoryID)
        End Function

        ''' <summary>
        ''' The categories the data service allows for the classification whose ID is passed, such
        ''' as a FoodClassification's ID.
        ''' </summary>
        Public Shared Function GetAllAllowablePerClassification(FoodClassificationID As Integer) As List(Of FoodCategory)
            Return DataServicesFactory.GetFoodDataService().GetAllAllowablePerClassification(FoodClassificationID)
        End Function

        ''' <summary>The category's subcategories that can be prescribed on the date.</summary>
        Public Function GetActiveFoodSubcategories(AsOfDate As Date) As IList(Of FoodSubcategory)
            ' Passes the ID inherited from ModelBase, so the category must carry its stored ID for
            ' the query to find its subcategories.
            Return DataServicesFactory.GetFoodDataService().GetActiveFoodSubcategories(ID, AsOfDate)
        End Function

    End Class

End Namespace
