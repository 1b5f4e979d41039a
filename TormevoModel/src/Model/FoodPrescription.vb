Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription record, as the view models read it.
    ''' </summary>
    Public Class FoodPrescription
        Inherits ModelBase

    End Class

End Namespace
