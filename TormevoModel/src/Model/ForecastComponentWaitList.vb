Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component wait list record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentWaitList
        Inherits ModelBase

    End Class

End Namespace
