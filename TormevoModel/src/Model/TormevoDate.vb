Namespace Tormevo.Model

    ''' <summary>
    ''' The application's date (no time of day): what the screens take as "today". Its members
    ''' read as those of a Date holding today.
    ''' </summary>
    Public NotInheritable Class TormevoDate

        ''' <summary>
        ''' The class has only Shared members, so the private constructor keeps it from being
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Today As Date
            Get
                ' Reads TormevoDateTime.Now, so Today and the members built on it follow the same
                ' clock. .Date drops the time, so 14:30 on a day yields 00:00 of that day.
                Return TormevoDateTime.Now.Date
            End Get
        End Property

        Public Shared ReadOnly Property MinValue As Date = Date.MinValue
        ''' <summary>
        ''' Each of these properties reads Today afresh, so reading Year and then Month across
        ''' midnight on December 31 can mix parts of two dates.
        ''' </summary>
        Public Shared ReadOnly Property Year As Integer
            Get
                Return Today.Year
            End Get
        End Property
        Public Shared ReadOnly Property Month As Integer
            Get
                Return Today.Month
            End Get
        End Property
        Public Shared ReadOnly Property Day As Integer
            Get
                Return Today.Day
            End Get
        End Property
        Public Shared ReadOnly Property TimeOfDay As TimeSpan
            Get
                ' Always zero, since Today is at midnight; the current time of day comes from
                ' TormevoDateTime.TimeOfDay.
                Return Today.TimeOfDay
            End Get
        End Property

        Public Shared Function AddDays(value As Double) As Date
            ' Counts from midnight, so AddDays(1.5) gives noon tomorrow, and negative values go
            ' back in time.
            Return Today.AddDays(value)
        End Function
        Public Shared Function AddMonths(months As Integer) As Date
            ' Date.AddMonths clamps to the month's last day: from January 31, AddMonths(1) gives
            ' February 28 or 29.
            Return Today.AddMonths(months)
        End Function
        Public Shared Function AddYears(value As Integer) As Date
            Return Today.AddYears(value)
        End Function
        Public Shared Function GetLastDayOfMonth() As Date
            Return Tormevo.Framework.ExtensionMethods.GetLastDayOfMonth(Today)
        End Function
        Public Shared Function ToShortDateString() As String
            Return Today.ToShortDateString()
        End Function
        ''' <summary>
        ''' Shadows hides the inherited ToString by name, so TormevoDate.ToString(format) is a
        ''' shared call that formats today.
        ''' </summary>
        Public Shared Shadows Function ToString(format As String) As String
            Return Today.ToString(format)
        End Function

    End Class

    ''' <summary>
    ''' The application's date and time of day. Its members read as those of a Date holding now.
    ''' </summary>
    ''' <summary>
    ''' The date and time the calendars count from: the clock the rest of the model reads.
    ''' </summary>
    Public NotInheritable Class TormevoServerDateAndTime

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The same value as TormevoDateTime.Now, that is, Date.Now on the machine running the
        ''' code.
        ''' </summary>
        Public Shared ReadOnly Property ServerTime As Date
            Get
                Return TormevoDateTime.Now
            End Get
        End Property

    End Class

    Public NotInheritable Class TormevoDateTime

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Now As Date
            Get
                ' The local time of the running machine. Today and ServerTime also read it, so
                ' changing it moves the model's clock.
                Return Date.Now
            End Get
        End Property

        Public Shared ReadOnly Property Year As Integer
            Get
                ' Each of these reads Now anew, like TormevoDate's date parts.
                Return Now.Year
            End Get
        End Property
        Public Shared ReadOnly Property Month As Integer
            Get
                Return Now.Month
            End Get
        End Property
        Public Shared ReadOnly Property Day As Integer
            Get
                Return Now.Day
            End Get
        End Property
        Public Shared ReadOnly Property TimeOfDay As TimeSpan
            Get
                Return Now.TimeOfDay
            End Get
        End Property

        Public Shared Function AddDays(value As Double) As Date
            Return Now.AddDays(value)
        End Function
        Public Shared Function AddHours(value As Double) As Date
            ' Keeps the time of day, unlike TormevoDate's adders, which start at midnight.
            Return Now.AddHours(value)
        End Function
        Public Shared Function AddMonths(months As Integer) As Date
            Return Now.AddMonths(months)
        End Function
        Public Shared Function AddYears(value As Integer) As Date
            Return Now.AddYears(value)
        End Function
        Public Shared Shadows Function ToString() As String
            Return Now.ToString()
        End Function

    End Class

End Namespace
