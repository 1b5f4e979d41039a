''' <summary>
''' Builds the first and last moment of the current day as TormevoDateTime gives it. It copies the
''' time-of-day parts from Date.MinValue and Date.MaxValue, which yields 00:00:00.000 and
''' 23:59:59.999 at millisecond precision.
''' </summary>
Public Class TimeHelper
    Public Shared Function CurrentDayMinimumTime() As Date
        Return New Date(Tormevo.Model.TormevoDateTime.Year, Tormevo.Model.TormevoDateTime.Month, Tormevo.Model.TormevoDateTime.Day, Date.MinValue.Hour, Date.MinValue.Minute, Date.MinValue.Second, Date.MinValue.Millisecond)
    End Function

    Public Shared Function CurrentDayMaximumTime() As Date
        Return New Date(Tormevo.Model.TormevoDateTime.Year, Tormevo.Model.TormevoDateTime.Month, Tormevo.Model.TormevoDateTime.Day, Date.MaxValue.Hour, Date.MaxValue.Minute, Date.MaxValue.Second, Date.MaxValue.Millisecond)
    End Function
End Class
