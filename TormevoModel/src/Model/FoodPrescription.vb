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

    End Class

End Namespace
