Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Slot record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarSlot
        Inherits ModelBase

        Public Property OpenAccessBits As Long
        Public Property StartTime As TimeSpan
        Public Property EndTime As DateTime
        Public Property IsOverbooking As Boolean
        Public Property WICStaffID As Integer?
        Public Property GenericStaffRoleID As Integer?
        Public Property IntervalMinutes As Integer
        Public Property WICStaff As WICStaff
        Public Property GenericStaffRole As GenericStaffRole
        Public Property Languages As String
        Public Property Appointments As List(Of Appointment)
        Public Property AvailabilityBits As Long
        Public Property AppointmentTypes As List(Of AppointmentType)
        Public Property MasterCalendarDay As MasterCalendarDay
        Public Property MasterCalendarDayID As Integer

        Public Shared Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot)))
            Return DataServicesFactory.GetAppointmentDataService().GetMasterCalendarSlotsForSelectedDates(ID, SelectedDates)
        End Function
    End Class
End Namespace
