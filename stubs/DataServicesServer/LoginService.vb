''' <summary>
''' Stand-in for the login service: this machine's name, the caller's address, and whether this
''' server is an offline hub (its IsDisconnectedHub setting); users, navigation pages and sign-in history
''' kept in the store.
''' </summary>
Public Class LoginService
    Implements ILoginDataService

    Public Function IsDisconnectedHub() As Boolean Implements ILoginDataService.IsDisconnectedHub
        Return Boolean.Parse(If(ConfigurationManager.AppSettings("IsDisconnectedHub"), "false"))
    End Function

    Public Function GetServerName() As String Implements ILoginDataService.GetServerName
        Return Environment.MachineName
    End Function

    Public Function GetIPAddress() As String Implements ILoginDataService.GetIPAddress
        Return CType(OperationContext.Current.IncomingMessageProperties(Channels.RemoteEndpointMessageProperty.Name), Channels.RemoteEndpointMessageProperty).Address
    End Function

    Public Function GetUserByUserName(UserName As String) As AppUser Implements ILoginDataService.GetUserByUserName
        Return UserNamed(UserName)
    End Function

    Public Sub SaveNewUser(AppUser As AppUser, Person As Person) Implements ILoginDataService.SaveNewUser
        Table(Of Person).Save(Person)
        AppUser.Person = Person
        Table(Of AppUser).Save(AppUser)
    End Sub

    Public Function GetNavPageByView(View As String) As NavPage Implements ILoginDataService.GetNavPageByView
        Return Table(Of NavPage).Where(Function(p) String.Equals(p.View, View, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
    End Function

    Public Sub AddOrUpdateLoginHistory(LoginHistory As LoginHistory) Implements ILoginDataService.AddOrUpdateLoginHistory
        Table(Of LoginHistory).Save(LoginHistory)
    End Sub

End Class
