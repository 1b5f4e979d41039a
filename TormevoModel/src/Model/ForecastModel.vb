Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast model record, as the view models read it.
    ''' </summary>
    Public Class ForecastModel
        Inherits ModelBase

    End Class

End Namespace
