Namespace Tormevo.Model

    ''' <summary>
    ''' Sign-in: the server the client talks to, the address it sees the client at, and whether that
    ''' server is a disconnected (offline) hub.
    ''' </summary>
    <ServiceContract()>
    Public Interface ILoginDataService

        ''' <summary>True when the server answering is an offline hub (its IsDisconnectedHub setting).</summary>
        <OperationContract()>
        Function IsDisconnectedHub() As Boolean

        <OperationContract()>
        Function GetServerName() As String

        ''' <summary>The calling client's IP address as the server sees it.</summary>
        <OperationContract()>
        Function GetIPAddress() As String

        ''' <summary>The user of that user name; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetUserByUserName(UserName As String) As AppUser

        ''' <summary>Saves the person and the new user who is that person.</summary>
        <OperationContract()>
        Sub SaveNewUser(AppUser As AppUser, Person As Person)

        ''' <summary>The navigation page of that view; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetNavPageByView(View As String) As NavPage

        <OperationContract()>
        Sub AddOrUpdateLoginHistory(LoginHistory As LoginHistory)

    End Interface

End Namespace
