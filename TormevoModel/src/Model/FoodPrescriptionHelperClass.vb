Namespace Tormevo.Model

    ''' <summary>
    ''' Food prescription helper class: data passed between the view models and the data services.
    ''' </summary>
    Public Class FoodPrescriptionHelperClass

        Public Property Description As String
        Public Property Quantity As Integer
        Public Property UOM As Lookup.UnitOfMeasure
        Public Property UOMName As String

    End Class

End Namespace
