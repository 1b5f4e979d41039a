Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food cost inflation record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodCostInflation
        Inherits ModelBase

    End Class

End Namespace
