Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours of operation record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursOfOperation
        Inherits ModelBase

        Public Property CalendarDate As Date
        Public Property OperatingHours As List(Of Object)

    End Class

End Namespace
