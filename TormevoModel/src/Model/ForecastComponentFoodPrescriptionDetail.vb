Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food prescription detail record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodPrescriptionDetail
        Inherits ModelBase

        Public Property FoodSubcategoryID As Integer
        Public Property Quantity As Integer

    End Class

End Namespace
