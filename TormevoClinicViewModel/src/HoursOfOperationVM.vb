''' <summary>
''' One day of an organization's hours as the referral map shows it: the day and its opening and
''' closing times (stored as minutes after midnight), or that it is closed or open 24 hours.
''' </summary>
Public Class HoursOfOperationVM
    Inherits ViewModelBase

    Private ReadOnly m_HoursOfOperation As Model.HoursOfOperation

    Public Sub New(ByVal HoursOfOperation As Model.HoursOfOperation)
        m_HoursOfOperation = HoursOfOperation
    End Sub

    Public ReadOnly Property HoursOfOperation As Model.HoursOfOperation
        Get
            Return m_HoursOfOperation
        End Get
    End Property

    ''' <summary>The day's name (DayOfWeek numbered from Sunday = 0).</summary>
    Public ReadOnly Property DayName As String
        Get
            Return CType(m_HoursOfOperation.DayOfWeek, System.DayOfWeek).ToString()
        End Get
    End Property

    ''' <summary>"Monday 8:00 AM - 5:00 PM"; "Monday closed" or "Monday open 24 hours"; a missing time shows blank.</summary>
    Public ReadOnly Property FullDisplayValue As String
        Get
            If m_HoursOfOperation.Closed Then Return DayName & " closed"
            If m_HoursOfOperation.TwentyFourHour Then Return DayName & " open 24 hours"
            Return DayName & " " & TimeText(m_HoursOfOperation.StartTime) & " - " & TimeText(m_HoursOfOperation.EndTime)
        End Get
    End Property

    Private Shared Function TimeText(ByVal Minutes As Short?) As String
        If Not Minutes.HasValue Then Return String.Empty
        Return Date.Today.AddMinutes(Minutes.Value).ToString("h:mm tt", Globalization.CultureInfo.GetCultureInfo("en-US"))
    End Function

End Class
