Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Slot record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarSlot
        Inherits ModelBase

        ''' <summary>One byte per quarter hour of the slot: 1 where the interval is open access.</summary>
        Public Property OpenAccessBits As Byte()
        Public Property StartTime As TimeSpan
        Public Property EndTime As TimeSpan
        Public Property IsOverbooking As Boolean
        Public Property WICStaffID As Integer?
        Public Property GenericStaffRoleID As Integer?
        Public Property IntervalMinutes As Integer
        Public Property WICStaff As WICStaff
        Public Property GenericStaffRole As GenericStaffRole
        Public Property Languages As List(Of MasterCalendarSlotLanguage)
        Public Property Appointments As List(Of Appointment)
        ''' <summary>One byte per quarter hour of the slot, from its start: 0 where the interval is free, else blocked.</summary>
        Public Property AvailabilityBits As Byte()
        Public Property AppointmentTypes As List(Of MasterCalendarSlotAppointmentType)
        Public Property MasterCalendarDay As MasterCalendarDay
        Public Property MasterCalendarDayID As Integer
        Public Property CanHandleHighRisk As Boolean
        Public Property CanBeBookedOnline As Boolean

        ''' <summary>The minutes each byte of AvailabilityBits and OpenAccessBits covers.</summary>
        Public Const BitMinutes As Integer = 15

        ''' <summary>A copy to edit: the bit arrays and the language list are the copy's own.</summary>
        Public Function CopyValues() As MasterCalendarSlot
            Dim _Copy = DirectCast(MemberwiseClone(), MasterCalendarSlot)
            If AvailabilityBits IsNot Nothing Then _Copy.AvailabilityBits = DirectCast(AvailabilityBits.Clone(), Byte())
            If OpenAccessBits IsNot Nothing Then _Copy.OpenAccessBits = DirectCast(OpenAccessBits.Clone(), Byte())
            If Languages IsNot Nothing Then _Copy.Languages = New List(Of MasterCalendarSlotLanguage)(Languages)
            Return _Copy
        End Function

        ''' <summary>Blocks every quarter hour of the slot that lies wholly between the two times of day.</summary>
        Public Sub MarkTimeSpanAsNotAvailable(FromTime As DateTime, ToTime As DateTime)
            SetAvailabilityBits(FromTime, ToTime, 1)
        End Sub

        ''' <summary>Frees every quarter hour of the slot that lies wholly between the two times of day.</summary>
        Public Sub MarkTimeSpanAsAvailable(FromTime As DateTime, ToTime As DateTime)
            SetAvailabilityBits(FromTime, ToTime, 0)
        End Sub

        Private Sub SetAvailabilityBits(FromTime As DateTime, ToTime As DateTime, Value As Byte)
            If AvailabilityBits Is Nothing Then Return
            For i As Integer = 0 To AvailabilityBits.Length - 1
                Dim _Start = StartTime.Add(TimeSpan.FromMinutes(i * BitMinutes))
                If _Start >= FromTime.TimeOfDay AndAlso _Start.Add(TimeSpan.FromMinutes(BitMinutes)) <= ToTime.TimeOfDay Then
                    AvailabilityBits(i) = Value
                End If
            Next
        End Sub

        Public Shared Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot)))
            Return GetMasterCalendarSlotsForSelectedDates(ID, New List(Of Date) From {SelectedDates})
        End Function

        ''' <summary>The clinic's master calendar slots on each of the dates, one entry per date, in the dates' order.</summary>
        Public Shared Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot)))
            Return DataServicesFactory.GetAppointmentDataService().GetMasterCalendarSlotsForSelectedDates(ID, SelectedDates)
        End Function

        ''' <summary>Blocks every quarter hour of the slot that lies wholly between the two times of day.</summary>
        Public Sub MarkTimeSpanAsNotAvailable(FromTime As TimeSpan, ToTime As TimeSpan)
            MarkTimeSpanAsNotAvailable(Date.MinValue.Add(FromTime), Date.MinValue.Add(ToTime))
        End Sub

        ''' <summary>Frees every quarter hour of the slot that lies wholly between the two times of day.</summary>
        Public Sub MarkTimeSpanAsAvailable(FromTime As TimeSpan, ToTime As TimeSpan)
            MarkTimeSpanAsAvailable(Date.MinValue.Add(FromTime), Date.MinValue.Add(ToTime))
        End Sub
    End Class
End Namespace
