Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food basket record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodBasket
        Inherits ModelBase

    End Class

End Namespace
