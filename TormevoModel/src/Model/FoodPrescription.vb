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

    End Class

End Namespace
