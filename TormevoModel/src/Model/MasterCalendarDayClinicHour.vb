Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Day Clinic Hour record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarDayClinicHour
        Inherits ModelBase

        Public Property StartTime As TimeSpan

        Public Property EndTime As TimeSpan

        Public Shared Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarDayClinicHour)))
            Return GetMasterCalendarDayClinicHoursForSelectedDates(ID, New List(Of Date) From {SelectedDates})
        End Function

        ''' <summary>The clinic's hours stored for each of the dates, one entry per date, in the dates' order.</summary>
        Public Shared Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayClinicHour)))
            Return DataServicesFactory.GetAppointmentDataService().GetMasterCalendarDayClinicHoursForSelectedDates(ID, SelectedDates)
        End Function

        ''' <summary>The calendar day these hours belong to.</summary>
        Public Property MasterCalendarDayID As Integer

    End Class
End Namespace
