Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component food category inflation record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentFoodCategoryInflation
        Inherits ModelBase

    End Class

End Namespace
