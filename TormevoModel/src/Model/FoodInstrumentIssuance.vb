Namespace Tormevo.Model

    ''' <summary>
    ''' Food instrument issuance record, as the view models read it.
    ''' </summary>
    Public Class FoodInstrumentIssuance
        Inherits ModelBase

        Public Property Certification As Certification
        Public Property FirstBenefitProration As String
        Public Property HasMedicaidFood As Boolean
        Public Property HasMedicaidPrescription As Boolean
        Public Property Individual As Individual
        Public Property IsEnable As Boolean
        Public Property IssuanceFrequency As Lookup.IssuanceFrequency
        Public Property MaximumBenefit As String
        Public Property NutritionEducationClassAttendee As NutritionEducationClassAttendee

    End Class

End Namespace
