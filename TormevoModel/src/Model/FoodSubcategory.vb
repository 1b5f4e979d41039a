Namespace Tormevo.Model

    ''' <summary>
    ''' Food subcategory record, as the view models read it.
    ''' </summary>
    Public Class FoodSubcategory
        Inherits ModelBase

        ''' <summary>The ID of the subcategory that may be given instead of this one; Nothing for none.</summary>
        Public Property AlternateSubcategory As Integer?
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
        ''' <summary>The ID of the subcategory that may be chosen with this one (or option); Nothing for none.</summary>
        Public Property ChooseOptionalSubcategory As Integer?
        Public Property Description As String
        Public Property DescriptionWithOptionalFoodSubcategory As String
        Public Property DisplayOrder As Integer
        Public Property EggSubstitutionRate As Decimal
        Public Property ExcludeFromFamilyAggregation As Boolean
        Public Property FoodCategory As FoodCategory
        Public Property FoodCategoryID As Integer
        Public Property FoodDistributionRule As Lookup.FoodDistributionRule
        Public Property FoodDistributionRuleMaximumQuantityPerFI As FoodDistributionRuleMaximumQuantityPerFI
        Public Property IsExcessFrontLoaded As Boolean
        Public Property MaximumQuantityPerFI As Decimal?
        Public Property MilkSubstitutionRate As Decimal
        Public Property MinimumProratedQuantity As Integer
        Public Property ProrationType As ProrationType
        Public Property ReconstitutedFluidOuncesPerCan As Decimal
        Public Property ShortenedDescription As String
        Public Property SubcategoryCode As String
        Public Property UnitOfMeasure As Lookup.UnitOfMeasure

        Public Shared Function GetFoodSubcategory(FoodSubcategoryID As Integer) As FoodSubcategory
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategory(FoodSubcategoryID)
        End Function

        Public Property IsFruitAndVegetablesCashValue As Boolean

        Public Property IsFormula As Boolean


        Public Shared Function GetAllFoodSubcategoriesAllowed(ID As Integer) As IList(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetAllFoodSubcategoriesAllowed(ID)
        End Function

        Public Shared Function GetFoodSubcategoriesActiveNow(ID As Integer) As List(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategoriesActiveNow(ID)
        End Function

        Public Property IsMilk As Boolean

        Public Shared Function GetFoodSubcategoryMaintenanceONLY(ID As Integer) As FoodSubcategory
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategoryMaintenanceONLY(ID)
        End Function

        Public Shared Function GetFoodSubcategories(ID As Integer) As List(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetFoodSubcategories(ID)
        End Function

        Public Property IsTofu As Boolean

        Public Property IsEgg As Boolean

        Public Property IsJuice As Boolean

        Public Property IsInfantSpecialFormula As Boolean
        Public Property IsWEMF As Boolean

        ''' <summary>
        ''' The reconstituted fluid ounces of one can for benefits first usable on FirstUseDate and issued at
        ''' IssueDateTime; the model keeps one value per subcategory.
        ''' </summary>
        Public Function ReconstitutedFluidOunces(FirstUseDate As Date, IssueDateTime As Date) As Decimal
            Return ReconstitutedFluidOuncesPerCan
        End Function

        Public Function ConvertToOunces(Cans As Decimal, FirstUseDate As Date, IssueDateTime As Date) As Decimal
            Return Cans * ReconstitutedFluidOunces(FirstUseDate, IssueDateTime)
        End Function

        ''' <summary>The cans that hold the ounces; 0 when the subcategory has no ounces per can.</summary>
        Public Function ConvertToCans(Ounces As Decimal, FirstUseDate As Date, IssueDateTime As Date) As Decimal
            Dim perCan = ReconstitutedFluidOunces(FirstUseDate, IssueDateTime)
            Return If(perCan = 0, 0D, Ounces / perCan)
        End Function

        Public Shared Function RoundUp(Value As Decimal) As Integer
            Return CInt(Math.Ceiling(Value))
        End Function

        ''' <summary>The quantity as shown: dollars and cents for cash values, otherwise up to two decimals.</summary>
        Public Shared Function ConvertToString(IsCashValue As Boolean, Quantity As Decimal) As String
            Return If(IsCashValue, Quantity.ToString("0.00"), Quantity.ToString("0.##"))
        End Function

        ''' <summary>The unit of the quantity GetQuantityStringbyCategoryCode gives: a can for formula, otherwise the subcategory's unit of measure.</summary>
        Public Function GetUnitOfMeasureByCategoryCode() As String
            If IsFormula Then Return "Can"
            Return If(UnitOfMeasure Is Nothing, String.Empty, UnitOfMeasure.Name)
        End Function

        ''' <summary>A prescribed quantity alone, without its unit (callers read it as a number); fruit and vegetable cash values, kept in cents, in dollars.</summary>
        Public Function GetQuantityStringbyCategoryCodeForPrescription(Quantity As Decimal) As String
            If IsFruitAndVegetablesCashValue Then Return ConvertToString(True, Quantity / 100)
            Return ConvertToString(False, Quantity)
        End Function

        ''' <summary>An issued quantity alone, without its unit; formula, issued in ounces, in cans.</summary>
        Public Function GetQuantityStringbyCategoryCode(Quantity As Decimal, FirstUseDate As Date, IssueDateTime As Date) As String
            If IsFormula Then Return ConvertToString(False, ConvertToCans(Quantity, FirstUseDate, IssueDateTime))
            Return GetQuantityStringbyCategoryCodeForPrescription(Quantity)
        End Function

        Public Function GetAssociatedProduct() As Product
            Return DataServicesFactory.GetFoodDataService().GetProductByFoodSubCategoryID(ID)
        End Function

        Public Sub SaveFoodSubcategory()
            ID = DataServicesFactory.GetFoodDataService().SaveFoodSubcategory(Me)
        End Sub

        ''' <summary>The subcategories whose descriptions, and whose categories' descriptions, contain the texts.</summary>
        Public Function SearchFoodByName(CategoryDescription As String, SubCategoryDescription As String) As List(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().SearchFoodSubcategoriesByName(CategoryDescription, SubCategoryDescription)
        End Function

        ''' <summary>From when the subcategory may be prescribed; Nothing for always.</summary>
        Public Property StartDate As Date?

        ''' <summary>Until when the subcategory may be prescribed; Nothing for no end.</summary>
        Public Property EndDate As Date?

        ''' <summary>Whether the subcategory may be prescribed today: today lies within its StartDate and EndDate.</summary>
        Public ReadOnly Property IsActiveNow As Boolean
            Get
                Return (Not StartDate.HasValue OrElse StartDate.Value.Date <= TormevoDate.Today) AndAlso (Not EndDate.HasValue OrElse EndDate.Value.Date >= TormevoDate.Today)
            End Get
        End Property

        ''' <summary>
        ''' The issued quantity of the subcategory as the purchases it is printed as: one line of the
        ''' quantity in the unit given (formula in cans), with the or-option choice.
        ''' </summary>
        Public Function ConvertToFoodPurchaseSize(Quantity As Integer, UnitOfMeasure As String, IsOrOptionSelected As Boolean) As IList(Of FoodIssuanceAggregation)
            Return New List(Of FoodIssuanceAggregation) From {
                New FoodIssuanceAggregation With {.FoodSubCategory = Me, .Quantity = Quantity, .UoM = UnitOfMeasure, .IsOrOptionSelected = IsOrOptionSelected,
                    .FoodSubCategoryDescription = Description, .FoodCategoryDescription = FoodCategory?.Description}}
        End Function


        ''' <summary>True for a broadband subcategory, which stands for every subcategory of its food category.</summary>
        Public Property IsBroadband As Boolean
    End Class

End Namespace
