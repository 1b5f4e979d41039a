Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component base class record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentBaseClass
        Inherits ModelBase

    End Class

End Namespace
