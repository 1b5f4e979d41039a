Namespace Tormevo.Model
    ''' <summary>
    ''' Master Calendar Day Asset record, as the view models read it.
    ''' </summary>
    Public Class MasterCalendarDayAsset
        Inherits ModelBase

        Public Property StartTime As TimeSpan
        Public Property EndTime As TimeSpan
        Public Property Asset As Asset
        Public Property AssetID As Integer
        Public Shared Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset)))
            Return GetMasterCalendarDayAssetsForSelectedDates(ID, New List(Of Date) From {SelectedDates})
        End Function

        ''' <summary>The clinic's asset hours on each of the dates, one entry per date, in the dates' order.</summary>
        Public Shared Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset)))
            Return DataServicesFactory.GetAppointmentDataService().GetMasterCalendarDayAssetsForSelectedDates(ID, SelectedDates)
        End Function

        ''' <summary>
        ''' The asset's hours on the day cut into pieces of the interval, from its start time on; the
        ''' last piece ends at the asset's end time. Each piece is an available time slot.
        ''' </summary>
        Public Function GetAvailableTimes(Interval As TimeSpan) As List(Of TimeSlot)
            Dim _Times As New List(Of TimeSlot)
            If Interval <= TimeSpan.Zero Then Return _Times
            Dim _Start As TimeSpan = StartTime
            While _Start < EndTime
                Dim _End As TimeSpan = If(_Start.Add(Interval) < EndTime, _Start.Add(Interval), EndTime)
                _Times.Add(New TimeSlot With {.StartTime = StartTime, .EndTime = EndTime, .CalculatedStart = _Start, .CalculatedEnd = _End,
                                              .Type = "Available"})
                _Start = _End
            End While
            Return _Times
        End Function

        ''' <summary>The calendar day the asset is booked on.</summary>
        Public Property MasterCalendarDayID As Integer

    End Class
End Namespace
