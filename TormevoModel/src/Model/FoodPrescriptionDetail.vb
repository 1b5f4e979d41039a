Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription detail record, as the view models read it.
    ''' </summary>
    Public Class FoodPrescriptionDetail
        Inherits ModelBase

    End Class

End Namespace
