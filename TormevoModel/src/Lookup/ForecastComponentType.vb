Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Forecast component type lookup item.
    ''' </summary>
    Public Class ForecastComponentType
        Inherits LookupBase

    End Class

End Namespace
