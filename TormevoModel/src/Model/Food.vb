Namespace Tormevo.Model

    ''' <summary>
    ''' Food record, as the view models read it.
    ''' </summary>
    Public Class Food
        Inherits ModelBase

        ''' <summary>
        ''' The three IDs tie the food to its category, classification and subcategory;
        ''' GetFoodClassification and GetFoodSubcategory below resolve two of them.
        ''' </summary>
        Public Property FoodCategoryID As Integer
        Public Property FoodClassificationID As Integer
        Public Property FoodSubcategoryID As Integer
        ''' <summary>
        ''' Decimal, unlike the Integer quantities beside it, so an initial quantity can be
        ''' fractional.
        ''' </summary>
        Public Property InitialQuantity As Decimal
        Public Property MaximumQuantity As Integer
        ''' <summary>
        ''' Nullable, so Nothing (no quantity kept) stays distinct from a quantity of zero.
        ''' </summary>
        Public Property MedicalDocumentationQuantity As Integer?

        ''' <summary>A copy that the food package screen edits, leaving this food as it was.</summary>
        Public Function Clone() As Food
            ' MemberwiseClone copies every field at once; the properties of this class are all
            ' value types, so changing the copy's IDs or quantities leaves this food untouched,
            ' though the copy is shallow for any reference field of ModelBase.
            Return DirectCast(MemberwiseClone(), Food)
        End Function

        Public Function GetFoodClassification() As FoodClassification
            ' Looks the classification up by the current FoodClassificationID on every call, so
            ' the food holds no reference that could go stale after the ID changes.
            Return FoodClassification.GetByID(FoodClassificationID)
        End Function

        Public Shared Function GetMaximumFoodQuantityBySubCategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Integer
            Return DataServicesFactory.GetFoodDataService().GetMaximumFoodQuantityBySubCategory(FoodClassificationID, FoodSubcategoryID)
        End Function

        ''' <summary>
        ''' Passes the four values to the food data service and returns its Boolean unchanged;
        ''' nothing here raises on False, so the caller has to check it.
        ''' </summary>
        Public Shared Function UpdateFoodListByFoodCategory(FoodClassificationID As Integer, ID As Integer, MaximumQuantity As Integer, Quantity As Integer) As Boolean
            Return DataServicesFactory.GetFoodDataService().UpdateFoodListByFoodCategory(FoodClassificationID, ID, MaximumQuantity, Quantity)
        End Function

        Public Shared Function GetFoodsByFoodClassificationIDMaintenanceONLY(ID As Integer) As List(Of Food)
            Return DataServicesFactory.GetFoodDataService().GetFoodsByFoodClassificationIDMaintenanceONLY(ID)
        End Function

        Public Function GetFoodSubcategory() As FoodSubcategory
            Return FoodSubcategory.GetFoodSubcategory(FoodSubcategoryID)
        End Function

        Public Shared Function GetFoodsForAllSubcategories() As List(Of Food)
            Return DataServicesFactory.GetFoodDataService().GetFoodsForAllSubcategories()
        End Function

        Public Shared Function GetFoodsByFoodClassificationID(FoodClassificationID As Integer) As List(Of Food)
            Return DataServicesFactory.GetFoodDataService().GetFoodsByFoodClassificationID(FoodClassificationID)
        End Function

        ''' <summary>
        ''' The list of medically prescribed subcategory IDs goes to the service as given, including
        ''' Nothing or an empty list.
        ''' </summary>
        Public Shared Function GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID As Integer, FoodCategoryID As Integer, MedicallyPrescribedSubcatIDs As List(Of Integer)) As List(Of FoodSubcategory)
            Return DataServicesFactory.GetFoodDataService().GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(FoodClassificationID, FoodCategoryID, MedicallyPrescribedSubcatIDs)
        End Function

        Public Shared Function GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID As Integer, FoodSubcategoryID As Integer) As Food
            Return DataServicesFactory.GetFoodDataService().GetFoodByFoodClassificationAndFoodSubcategory(FoodClassificationID, FoodSubcategoryID)
        End Function

        Public Shared Function GetFoodsBySubcategoryMaintenanceONLY(ID As Integer) As List(Of Food)
            Return DataServicesFactory.GetFoodDataService().GetFoodsBySubcategoryMaintenanceONLY(ID)
        End Function

        Public Shared Function GetDefaultFoodPrescription(FoodClassificationID As Integer) As List(Of Food)
            Return DataServicesFactory.GetFoodDataService().GetDefaultFoodPrescription(FoodClassificationID)
        End Function

        Public Shared Function GetAllAllowableFood(FoodClassificationID As Integer) As List(Of Food)
            Return DataServicesFactory.GetFoodDataService().GetAllAllowableFood(FoodClassificationID)
        End Function
        ''' <summary>Saves the foods (their quantities per food package).</summary>
        Public Sub UpdateFoodDetails(Foods As List(Of Food))
            ' An instance method that saves only the list it is given, not this food unless the
            ' list holds it; all go to the service in one call.
            DataServicesFactory.GetFoodDataService().SaveFoods(Foods)
        End Sub

    End Class

End Namespace
