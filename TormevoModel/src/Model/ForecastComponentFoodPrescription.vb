Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food prescription record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodPrescription
        Inherits ModelBase

    End Class

End Namespace
