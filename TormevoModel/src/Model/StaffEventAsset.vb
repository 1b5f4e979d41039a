Namespace Tormevo.Model
    ''' <summary>
    ''' An asset (room, location or equipment) booked for a staff event.
    ''' </summary>
    Public Class StaffEventAsset
        Inherits ModelBase

        Public Property StaffEventID As Integer
        Public Property AssetID As Integer
        Public Property Asset As Asset
        ''' <summary>The asset's master calendar day booking the event holds; Nothing when none.</summary>
        Public Property MasterCalendarDayAssetID As Integer?
    End Class
End Namespace
