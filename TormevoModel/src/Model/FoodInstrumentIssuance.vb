Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument issuance record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentIssuance
        Inherits ModelBase

        Public Property Certification As Certification
        Public Property FirstBenefitProration As ProrationRule
        Public Property HasMedicaidPrescription As Boolean
        Public Property Individual As Individual
        Public Property IsEnable As Boolean
        Public Property IssuanceFrequency As Lookup.IssuanceFrequency
        Public Property MaximumBenefit As String
        Public Property NutritionEducationClassAttendee As NutritionEducationClassAttendee


        ''' <summary>The member's food prescription in effect on that day (the first day to use the benefits); Nothing when there is none.</summary>
        Public Function RetrieveFoodPrescription(AsOfDate As Date) As FoodPrescription
            If Individual Is Nothing Then Return Nothing
            Return FoodPrescription.GetFoodPrescription(Individual.ID, AsOfDate)
        End Function

        ''' <summary>Whether the prescription in effect that day has food paid by another funding source (Medicaid).</summary>
        Public Function HasMedicaidFood(AsOfDate As Date) As Boolean
            Dim prescription = RetrieveFoodPrescription(AsOfDate)
            Return prescription IsNot Nothing AndAlso prescription.FoodPrescriptionDetails IsNot Nothing AndAlso
                prescription.FoodPrescriptionDetails.Any(Function(d) d.ctAlternateFundingSouceID.HasValue AndAlso d.Quantity > 0)
        End Function
    End Class

End Namespace
