Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the versioning data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class VersioningDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IVersioningDataService)
        Implements Model.IVersioningDataService

        ''' <summary>
        ''' Each member below forwards its call unchanged to Service, supplied by the base class,
        ''' and returns the service's answer as is; no member adds checks, caching or error handling
        ''' of its own.
        ''' </summary>
        Public Sub New()
            ' The only setting this class passes to its base class is the name
            ' "VersioningService".
            MyBase.New("VersioningService")
        End Sub

        Public Function GetStateApplicationVersion() As String Implements Model.IVersioningDataService.GetStateApplicationVersion
            Return Service.GetStateApplicationVersion()
        End Function

        Public Function GetStateDatabaseVersion() As Dictionary(Of Integer, String) Implements Model.IVersioningDataService.GetStateDatabaseVersion
            Return Service.GetStateDatabaseVersion()
        End Function

        Public Function GetStateDatabaseSqlScripts() As Dictionary(Of Integer, String()) Implements Model.IVersioningDataService.GetStateDatabaseSqlScripts
            Return Service.GetStateDatabaseSqlScripts()
        End Function

        Public Function GetTormevoReleaseSourcePath() As String Implements Model.IVersioningDataService.GetTormevoReleaseSourcePath
            Return Service.GetTormevoReleaseSourcePath()
        End Function

        ''' <summary>
        ''' With no return value, the only sign of a failed check is an exception from the service
        ''' call, which propagates to the caller.
        ''' </summary>
        Public Sub OfflineCanConnnect() Implements Model.IVersioningDataService.OfflineCanConnnect
            Service.OfflineCanConnnect()
        End Sub

    End Class

End Namespace
