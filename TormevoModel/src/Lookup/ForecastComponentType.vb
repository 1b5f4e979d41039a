Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Forecast component type lookup item.
    ''' </summary>
    Public Class ForecastComponentType
        Inherits LookupBase

        ''' <summary>The kind of component last picked on the maintain forecast components screen.</summary>
        Public Shared Property SelectedForecastComponentTypeID As Integer
    End Class

End Namespace
