Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the data sync data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class DataSyncDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IDataSyncDataService)
        Implements Model.IDataSyncDataService

        ''' <summary>
        ''' The base constructor builds m_Svc from "DataSyncService" straight away, before any
        ''' operation below is called.
        ''' </summary>
        Public Sub New()
            MyBase.New("DataSyncService")
        End Sub

        Public Sub CanConnect() Implements Model.IDataSyncDataService.CanConnect
            ' CanConnect returns nothing, so success means only that the call completed; a
            ' communication failure reaches the caller as an exception, because nothing here
            ' catches it.
            Service.CanConnect()
        End Sub

        Public Function GetCheckOutInfo(ClinicID As Integer) As Tormevo.Framework.DataSyncCheckOutInfo Implements Model.IDataSyncDataService.GetCheckOutInfo
            Return Service.GetCheckOutInfo(ClinicID)
        End Function

        ' Forced check-in
        Public Function GetCheckouts() As List(Of Model.Checkout) Implements Model.IDataSyncDataService.GetCheckouts
            Return Service.GetCheckouts()
        End Function

        Public Sub SaveCheckouts(Checkouts As List(Of Model.Checkout)) Implements Model.IDataSyncDataService.SaveCheckouts
            ' The whole list is sent in one call and nothing comes back to the caller.
            Service.SaveCheckouts(Checkouts)
        End Sub

        Public Function GetForcedCheckIns(MachineName As String) As List(Of Model.Checkout) Implements Model.IDataSyncDataService.GetForcedCheckIns
            ' MachineName is sent exactly as given; nothing here trims it or changes its case.
            Return Service.GetForcedCheckIns(MachineName)
        End Function

    End Class

End Namespace
