Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food prescription record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodPrescription
        Inherits ModelBase

        Public Property AdjustedPrice As Decimal
        Public Property CurrentPrice As Decimal
        Public Property FoodClassificationID As Integer
        Public Property FoodClassificationName As String
        Public Property ForecastComponentFoodBasketID As Integer
        Public Property ParticipationPercent As Decimal

    End Class

End Namespace
