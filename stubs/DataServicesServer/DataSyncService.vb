''' <summary>
''' Stand-in for the data-sync service: answers the check-outs kept in the store.
''' </summary>
Public Class DataSyncService
    Implements IDataSyncDataService

    Public Sub CanConnect() Implements IDataSyncDataService.CanConnect
    End Sub

    Public Function GetCheckOutInfo(ClinicID As Integer) As Tormevo.Framework.DataSyncCheckOutInfo Implements IDataSyncDataService.GetCheckOutInfo
        Dim info As Tormevo.Framework.DataSyncCheckOutInfo = Nothing
        CheckOuts.TryGetValue(ClinicID, info)
        Return info
    End Function

    ' Forced check-in
    Public Function GetCheckouts() As List(Of Checkout) Implements IDataSyncDataService.GetCheckouts
        Return Table(Of Checkout).Where(Function(c) Not c.CheckInDate.HasValue)
    End Function

    Public Sub SaveCheckouts(Checkouts As List(Of Checkout)) Implements IDataSyncDataService.SaveCheckouts
        Checkouts.ForEach(Sub(c) Table(Of Checkout).Save(c))
    End Sub

    Public Function GetForcedCheckIns(MachineName As String) As List(Of Checkout) Implements IDataSyncDataService.GetForcedCheckIns
        Return Table(Of Checkout).Where(Function(c) c.CheckInByAppUserID.HasValue AndAlso String.Equals(c.MachineName, MachineName, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
