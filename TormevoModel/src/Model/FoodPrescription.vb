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

        ''' <summary>The individual the food is prescribed for.</summary>
        Public Property IndividualID As Integer
        ''' <summary>The foods prescribed, with their quantities.</summary>
        Public Property FoodPrescriptionDetails As New List(Of FoodPrescriptionDetail)

        ''' <summary>
        ''' For each date and each of the individuals, the prescription in effect that day: the one of the
        ''' latest prescription date on or before it. A date on which an individual has none gives no pair.
        ''' </summary>
        Public Shared Function GetFoodPrescriptions(IndividualIDs As List(Of Integer), Dates As List(Of Date)) As List(Of Tuple(Of Date, FoodPrescription))
            Dim prescriptions = DataServicesFactory.GetFoodDataService().GetFoodPrescriptionsByIndividualIDs(IndividualIDs)
            Dim result As New List(Of Tuple(Of Date, FoodPrescription))
            For Each onDate In If(Dates, New List(Of Date))
                For Each personID In If(IndividualIDs, New List(Of Integer))
                    Dim inEffect = prescriptions.Where(Function(p) p.IndividualID = personID AndAlso p.PrescriptionDate.Date <= onDate.Date).
                        OrderByDescending(Function(p) p.PrescriptionDate).ThenByDescending(Function(p) p.ID).FirstOrDefault()
                    If inEffect IsNot Nothing Then result.Add(New Tuple(Of Date, FoodPrescription)(onDate, inEffect))
                Next
            Next
            Return result
        End Function

        ''' <summary>The individual's prescription in effect on that day; Nothing when there is none.</summary>
        Public Shared Function GetFoodPrescription(IndividualID As Integer, AsOfDate As Date) As FoodPrescription
            Return GetFoodPrescriptions(New List(Of Integer) From {IndividualID}, New List(Of Date) From {AsOfDate}).Select(Function(t) t.Item2).FirstOrDefault()
        End Function

        ''' <summary>Saves the prescription with its details; a new one takes its ID.</summary>
        Public Sub Save()
            If Individual IsNot Nothing AndAlso IndividualID = 0 Then IndividualID = Individual.ID
            ID = DataServicesFactory.GetFoodDataService().SaveFoodPrescription(Me)
        End Sub

        ''' <summary>Whether any prescribed food is a medical food (special infant formula or WIC-eligible medical food).</summary>
        Public Function HasMedicalFoods() As Boolean
            Return FoodPrescriptionDetails IsNot Nothing AndAlso FoodPrescriptionDetails.Any(Function(d) d.FoodSubcategory IsNot Nothing AndAlso (d.FoodSubcategory.IsInfantSpecialFormula OrElse d.FoodSubcategory.IsWEMF))
        End Function

        ''' <summary>Whether the prescription is in place: saved, with a food package and at least one food prescribed.</summary>
        Public Function IsFoodPrescriptionEstablished() As Boolean
            Return ID > 0 AndAlso FoodClassificationID > 0 AndAlso FoodPrescriptionDetails IsNot Nothing AndAlso FoodPrescriptionDetails.Any(Function(d) d.Quantity > 0)
        End Function


        ''' <summary>A copy of the prescription with copies of its details (the food subcategories themselves are shared).</summary>
        Public Function CopyWithDetails() As FoodPrescription
            Dim copy = DirectCast(MemberwiseClone(), FoodPrescription)
            copy.FoodPrescriptionDetails = If(FoodPrescriptionDetails, New List(Of FoodPrescriptionDetail)).Select(Function(d) d.CopyDetail()).ToList()
            Return copy
        End Function

        ''' <summary>
        ''' Whether a postpartum or breastfeeding woman's infant (her latest delivery on or before the
        ''' first day to use) is six months old or more by that day while the woman's prescription
        ''' still gives food (some quantity above zero) under a food package whose food age category
        ''' ends before the infant's age in months: the package of a mother of a younger infant.
        ''' </summary>
        Public Shared Function IsMomOf6MonthOldAndIsPrescribedTooMuchFood(Woman As Individual, FirstDayToUse As Date, Prescription As FoodPrescription, Certification As Certification) As Boolean
            If Woman Is Nothing OrElse Prescription Is Nothing Then Return False
            If Prescription.FoodPrescriptionDetails Is Nothing OrElse Not Prescription.FoodPrescriptionDetails.Any(Function(d) d.Quantity > 0) Then Return False
            If Certification IsNot Nothing AndAlso (Certification.ctWICCategoryID = WicCategory.Pregnant OrElse Certification.ctWICCategoryID = WicCategory.Infant OrElse Certification.ctWICCategoryID = WicCategory.Child) Then Return False
            Dim deliveries = Model.Woman.GetAllPregnancies(Woman.ID).Where(Function(p) p.DeliveryDate.HasValue AndAlso p.DeliveryDate.Value.Date <= FirstDayToUse.Date).Select(Function(p) p.DeliveryDate.Value.Date).ToList()
            If deliveries.Count = 0 Then Return False
            Dim delivered = deliveries.Max()
            Dim infantAgeInMonths = (FirstDayToUse.Year - delivered.Year) * 12 + FirstDayToUse.Month - delivered.Month - If(FirstDayToUse.Day < delivered.Day, 1, 0)
            If infantAgeInMonths < 6 Then Return False
            Dim classification = FoodClassification.GetByID(Prescription.FoodClassificationID)
            If classification Is Nothing OrElse classification.FoodAgeCategory Is Nothing Then Return False
            Return classification.FoodAgeCategory.HighValue < infantAgeInMonths
        End Function

        ''' <summary>
        ''' How much milk the default food package of that food classification prescribes: the
        ''' initial quantities of its milk foods added up.
        ''' </summary>
        Public Shared Function DetermineMilkQuantityForDefaultPrescription(FoodClassificationID As Integer) As Decimal
            Return Food.GetFoodsForAllSubcategories().
                Where(Function(_F) _F.FoodClassificationID = FoodClassificationID AndAlso _F.InitialQuantity > 0).
                Where(Function(_F)
                          Dim _Subcategory = _F.GetFoodSubcategory()
                          Return _Subcategory IsNot Nothing AndAlso _Subcategory.IsMilk
                      End Function).
                Sum(Function(_F) _F.InitialQuantity)
        End Function
    End Class

End Namespace
