Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategory
        Inherits ModelBase

        Public Property AlternateSubcategory As Object
        Public Property BabyFoodSubstitutionRate As Decimal
        Public Property CanAlter As Boolean
        Public Property CanChooseOptional As Boolean
        Public Property CanProrate As Boolean
        Public Property CanRoundUp As Boolean
        Public Property CanSubstituteForBabyFood As Boolean
        Public Property CanSubstituteForCash As Boolean
        Public Property CanSubstituteForEgg As Boolean
        Public Property CanSubstituteForMilk As Boolean
        Public Property CashSubstitutionRate As Decimal
        Public Property ChooseOptionalSubcategory As Object
        Public Property Description As String
        Public Property DescriptionWithOptionalFoodSubcategory As String
        Public Property DisplayOrder As Integer
        Public Property EggSubstitutionRate As Decimal
        Public Property ExcludeFromFamilyAggregation As String
        Public Property FoodCategory As FoodCategory
        Public Property FoodCategoryID As Integer
        Public Property FoodDistributionRule As Lookup.FoodDistributionRule
        Public Property FoodDistributionRuleMaximumQuantityPerFI As String
        Public Property IsExcessFrontLoaded As Boolean
        Public Property MaximumQuantityPerFI As String
        Public Property MilkSubstitutionRate As Decimal
        Public Property MinimumProratedQuantity As Integer
        Public Property ProrationType As String
        Public Property ReconstitutedFluidOunces As String
        Public Property ShortenedDescription As String
        Public Property SubcategoryCode As String
        Public Property UnitOfMeasure As Lookup.UnitOfMeasure

            Public Shared Function GetFoodSubcategory(FoodSubcategoryID As Integer) As FoodSubcategory
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategory(FoodSubcategoryID)
        End Function

        Public Property IsFruitAndVegetablesCashValue As Boolean

        Public Property IsFormula As Boolean

        Public Shared Function GetQuantityStringbyCategoryCode(DecimalQuantity As Object, MvCurrentDate As Date, IssueDateTime As Date) As Object
            Return DataServicesFactory.GetFoodDataService().GetQuantityStringbyCategoryCode(DecimalQuantity, MvCurrentDate, IssueDateTime)
        End Function

        Public Shared Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetAllFoodSubcategoriesAllowed(ID)
        End Function

        Public Shared Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategoriesActiveNow(ID)
        End Function

        Public Property IsMilk As Boolean

        Public Shared Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As Object
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategoryMaintenanceONLY(ID)
        End Function

        Public Shared Function GetFoodSubcategories(ID As Integer) As List(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategories(ID)
        End Function

        Public Property IsTofu As Boolean

        Public Property IsEgg As Boolean

        Public Property IsJuice As Boolean

        Public Shared Function RoundUp(FirstIssueDateTime As Date) As Object
            Return DataServicesFactory.GetFoodDataService().RoundUp(FirstIssueDateTime)
        End Function
    End Class

End Namespace
