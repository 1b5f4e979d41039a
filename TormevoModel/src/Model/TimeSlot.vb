Namespace Tormevo.Model
    ''' <summary>
    ''' Time Slot record, as the view models read it.
    ''' </summary>
    Public Class TimeSlot
        Inherits ModelBase

        ''' <summary>Time of day the slot ends.</summary>
        Public Property EndTime As TimeSpan
        ''' <summary>Time of day the slot starts.</summary>
        Public Property StartTime As TimeSpan
        Public Property Type As String
        Public Property Attendees As String
        Public Property Subject As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property PhoneNumber As String
        Public Property Address As Address

        ''' <summary>The master calendar slot the time slot was cut from, when it was cut from one.</summary>
        Public Property MasterCalendarSlot As MasterCalendarSlot

        ''' <summary>Where the time slot starts once cut to the calendar's interval.</summary>
        Public Property CalculatedStart As TimeSpan

        ''' <summary>Where the time slot ends once cut to the calendar's interval.</summary>
        Public Property CalculatedEnd As TimeSpan

        ''' <summary>An opening span of a clinic's default hours read as a time slot.</summary>
        Public Shared Widening Operator CType(Hours As ClinicDefaultHoursOfOperation) As TimeSlot
            If Hours Is Nothing Then Return Nothing
            Return New TimeSlot With {.ID = Hours.ID, .StartTime = Hours.StartTime, .EndTime = Hours.EndTime, .CalculatedStart = Hours.StartTime, .CalculatedEnd = Hours.EndTime}
        End Operator
    End Class
End Namespace
