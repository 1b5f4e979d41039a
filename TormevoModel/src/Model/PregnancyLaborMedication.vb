Namespace Tormevo.Model
    ''' <summary>
    ''' Labor medication given in a pregnancy, as the view models read it.
    ''' </summary>
    Public Class PregnancyLaborMedication
        Public Property LaborMedicationID As Integer
    End Class
End Namespace
