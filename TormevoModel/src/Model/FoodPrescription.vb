Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription record, as the view models read it.
    ''' </summary>
    Public Class FoodPrescription
        Inherits ModelBase

        Public Property FoodClassificationID As Integer
        Public Property Individual As Individual
        Public Property IsExpiredMedicalDocumentation As Boolean
        Public Property PrescriptionDate As Date

        ''' <summary>Whether the subcategory's items may be substituted for milk.</summary>
        Public Shared Function CanSubstituteForMilk(Subcategory As FoodSubcategory) As Boolean
            Return Subcategory IsNot Nothing AndAlso Subcategory.CanSubstituteForMilk
        End Function

        Public Shared Function CanSubstituteForEggs(Subcategory As FoodSubcategory) As Boolean
            Return Subcategory IsNot Nothing AndAlso Subcategory.CanSubstituteForEgg
        End Function

        Public Shared Function CanSubstituteForCash(Subcategory As FoodSubcategory) As Boolean
            Return Subcategory IsNot Nothing AndAlso Subcategory.CanSubstituteForCash
        End Function


        ''' <summary>
        ''' How much milk the default food package of that food classification prescribes: the
        ''' initial quantities of its milk foods added up.
        ''' </summary>
        Public Shared Function DetermineMilkQuantityForDefaultPrescription(FoodClassificationID As Integer) As Decimal
            Return Food.GetFoodsForAllSubcategories().
                Where(Function(_F) _F.FoodClassificationID = FoodClassificationID AndAlso _F.InitialQuantity.GetValueOrDefault() > 0).
                Where(Function(_F)
                          Dim _Subcategory = _F.GetFoodSubcategory()
                          Return _Subcategory IsNot Nothing AndAlso _Subcategory.IsMilk
                      End Function).
                Sum(Function(_F) CDec(_F.InitialQuantity.GetValueOrDefault()))
        End Function
    End Class

End Namespace
