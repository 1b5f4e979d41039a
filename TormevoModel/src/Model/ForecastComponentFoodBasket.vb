Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food basket record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodBasket
        Inherits ModelBase

        Public Property EndDate As Date
        Public Property ForecastComponent As ForecastComponent
        Public Property Name As String
        Public Property StartDate As Date

    End Class

End Namespace
