Namespace Tormevo.Model

    ''' <summary>
    ''' Food classification record, as the view models read it.
    ''' </summary>
    Public Class FoodClassification
        Inherits ModelBase

        Public Property IsFoodPackageVII As Boolean
        Public Property IsOnePointFive As Boolean
        Public Property ctFoodAgeCategoryID As Integer
        Public Property ctFormulaGivenAmountID As Integer
        Public Property ctWicCategoryID As Integer

        Public Shared Function GetByID(ID As Integer) As FoodClassification
            Return DataServicesFactory.GetFoodDataService().GetFoodClassificationByID(ID)
        End Function

        Public Shared Function GetAll() As List(Of FoodClassification)
            Return DataServicesFactory.GetFoodDataService().GetAllFoodClassifications()
        End Function

    End Class

End Namespace
