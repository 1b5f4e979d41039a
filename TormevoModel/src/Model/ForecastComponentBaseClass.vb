Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component base class record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentBaseClass
        Inherits ModelBase

        Public Property Name As String

    End Class

End Namespace
