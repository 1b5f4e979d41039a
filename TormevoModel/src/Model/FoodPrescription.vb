Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription record, as the view models read it.
    ''' </summary>
    Public Class FoodPrescription
        Inherits ModelBase

        Public Property CanSubstituteForCash As Boolean
        Public Property CanSubstituteForEggs As Boolean
        Public Property CanSubstituteForMilk As Boolean
        Public Property FoodClassificationID As Integer
        Public Property Individual As Individual
        Public Property IsExpiredMedicalDocumentation As Boolean
        Public Property IsMomOf6MonthOldAndIsPrescribedTooMuchFood As Boolean
        Public Property PrescriptionDate As Date

    End Class

End Namespace
