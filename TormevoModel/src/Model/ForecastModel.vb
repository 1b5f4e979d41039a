Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast model record, as the view models read it.
    ''' </summary>
    Public Class ForecastModel
        Inherits ModelBase

        Public Property Is798Model As Boolean
        Public Property Name As String

    End Class

End Namespace
