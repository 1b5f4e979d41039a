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
        Public Shared Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset)))
            Return DataServicesFactory.GetAppointmentDataService().GetMasterCalendarDayAssetsForSelectedDates(ID, SelectedDates)
        End Function
        ''' <summary>The calendar day the asset is booked on.</summary>
        Public Property MasterCalendarDayID As Integer

    End Class
End Namespace
