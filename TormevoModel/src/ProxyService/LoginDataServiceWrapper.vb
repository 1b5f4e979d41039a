Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the login data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class LoginDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ILoginDataService)
        Implements Model.ILoginDataService

        Public Sub New()
            MyBase.New("LoginService")
        End Sub

        Public Function IsDisconnectedHub() As Boolean Implements Model.ILoginDataService.IsDisconnectedHub
            Return Service.IsDisconnectedHub()
        End Function

        Public Function GetServerName() As String Implements Model.ILoginDataService.GetServerName
            Return Service.GetServerName()
        End Function

        Public Function GetIPAddress() As String Implements Model.ILoginDataService.GetIPAddress
            Return Service.GetIPAddress()
        End Function

    End Class

End Namespace
