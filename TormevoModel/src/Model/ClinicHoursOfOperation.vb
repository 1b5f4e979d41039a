Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours of operation record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursOfOperation
        Inherits ModelBase

        Public Property CalendarDate As Date
        ''' <summary>The clinic's opening spans on that date, in start-time order.</summary>
        Public Property OperatingHours As List(Of TimeSlot)
        ''' <summary>The clinic the hours are kept for.</summary>
        Public Property ClinicID As Integer

    End Class

End Namespace
