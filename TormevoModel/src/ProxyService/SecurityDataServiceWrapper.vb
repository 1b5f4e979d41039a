Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the security data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class SecurityDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ISecurityDataService)
        Implements Model.ISecurityDataService

        Public Sub New()
            MyBase.New("SecurityService")
        End Sub

        Public Function GetConfigurationValue(key As String) As String Implements Model.IConfigurationDataService.GetConfigurationValue
            Return Service.GetConfigurationValue(key)
        End Function

        Public Sub RecordSucessfulLogin(AppUserID As Integer, UserName As String) Implements Model.ISecurityDataService.RecordSucessfulLogin
            Service.RecordSucessfulLogin(AppUserID, UserName)
        End Sub

        Public Function GetDatabaseConnectionInfo() As String Implements Model.ISecurityDataService.GetDatabaseConnectionInfo
            Return Service.GetDatabaseConnectionInfo()
        End Function

    End Class

End Namespace
