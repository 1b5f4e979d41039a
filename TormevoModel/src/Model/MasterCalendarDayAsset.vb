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
    End Class
End Namespace
