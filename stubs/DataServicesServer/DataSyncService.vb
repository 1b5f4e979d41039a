''' <summary>
''' Stand-in for the data-sync service: answers the check-outs kept in the store.
''' </summary>
Public Class DataSyncService
    Implements IDataSyncDataService

    Public Sub CanConnect() Implements IDataSyncDataService.CanConnect
    End Sub

    ''' <summary>The open check-out that holds the clinic: the machine it went to and when; Nothing when the clinic is not checked out.</summary>
    Public Function GetCheckOutInfo(ClinicID As Integer) As Tormevo.Framework.DataSyncCheckOutInfo Implements IDataSyncDataService.GetCheckOutInfo
        Dim checkout = GetCheckouts().LastOrDefault(Function(c) c.ClinicCheckouts IsNot Nothing AndAlso c.ClinicCheckouts.Any(Function(cc) cc.ClinicID = ClinicID))
        Return If(checkout Is Nothing, Nothing, New Tormevo.Framework.DataSyncCheckOutInfo With {.Username = checkout.MachineName, .CheckoutDate = checkout.CheckOutDate})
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
