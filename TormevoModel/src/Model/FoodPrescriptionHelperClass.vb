Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription helper class: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodPrescriptionHelperClass

    End Class

End Namespace
