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

        ''' <summary>
        ''' The wrapper adds no check, cache or fallback, and it has no Try block. Any exception
        ''' raised by Service reaches the caller unchanged.
        ''' </summary>
        Public Function IsDisconnectedHub() As Boolean Implements Model.ILoginDataService.IsDisconnectedHub
            Return Service.IsDisconnectedHub()
        End Function

        Public Function GetServerName() As String Implements Model.ILoginDataService.GetServerName
            Return Service.GetServerName()
        End Function

        Public Function GetIPAddress() As String Implements Model.ILoginDataService.GetIPAddress
            Return Service.GetIPAddress()
        End Function

        ''' <summary>
        ''' SecurityDataServiceWrapper has an operation of the same name. This one is bound to
        ''' ILoginDataService and goes to this wrapper's own Service.
        ''' </summary>
        Public Function GetUserByUserName(UserName As String) As Model.AppUser Implements Model.ILoginDataService.GetUserByUserName
            Return Service.GetUserByUserName(UserName)
        End Function

        ''' <summary>
        ''' Both records go out in a single call. Because this is a Sub, nothing the service assigns
        ''' to them, such as keys, comes back through this wrapper.
        ''' </summary>
        Public Sub SaveNewUser(AppUser As Model.AppUser, Person As Model.Person) Implements Model.ILoginDataService.SaveNewUser
            Service.SaveNewUser(AppUser, Person)
        End Sub

        Public Function GetNavPageByView(View As String) As Model.NavPage Implements Model.ILoginDataService.GetNavPageByView
            Return Service.GetNavPageByView(View)
        End Function

        ''' <summary>
        ''' The wrapper does not choose between insert and update. The record goes to the service
        ''' exactly as the caller built it.
        ''' </summary>
        Public Sub AddOrUpdateLoginHistory(LoginHistory As Model.LoginHistory) Implements Model.ILoginDataService.AddOrUpdateLoginHistory
            Service.AddOrUpdateLoginHistory(LoginHistory)
        End Sub

    End Class

End Namespace
