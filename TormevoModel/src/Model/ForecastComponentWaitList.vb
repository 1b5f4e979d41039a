Namespace Tormevo.Model

    ''' <summary>
    ''' Forecast component wait list record, as the view models read it.
    ''' </summary>
    Public Class ForecastComponentWaitList
        Inherits ModelBase

        Public Property Name As String
        Public Property ctForecastComponentTypeID As Integer
        Public Property WaitListCriteriaID As Integer
    End Class

End Namespace
