Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food prescription detail record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodPrescriptionDetail
        Inherits ModelBase

    End Class

End Namespace
