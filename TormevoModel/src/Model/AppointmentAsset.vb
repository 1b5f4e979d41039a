Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment asset record, as the view models read it.
    ''' </summary>
    Public Class AppointmentAsset
        Inherits ModelBase

        Public Property Appointment As Appointment
        Public Property Asset As Asset
        Public Property AssetID As Integer
        Public Property MasterCalendarDayAssetID As Integer

    End Class

End Namespace
