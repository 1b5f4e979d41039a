Namespace Tormevo.Model

    ''' <summary>
    ''' Data service base: data passed between the view models and the data services.
    ''' </summary>
    Public Class DataServiceBase

        ''' <summary>
        ''' The credentials a service client presents: the signed-in user's name and password when
        ''' AsSignedInUser is True and someone is signed in, else the name of the account the
        ''' program runs under (as the logging client does before and after sign-in).
        ''' </summary>
        Public Function GetClientCredentials(AsSignedInUser As Boolean) As System.ServiceModel.Description.ClientCredentials
            Dim credentials As New System.ServiceModel.Description.ClientCredentials()
            If AsSignedInUser AndAlso AppUser.LoggedInUser IsNot Nothing Then
                credentials.UserName.UserName = AppUser.LoggedInUser.UserName
                credentials.UserName.Password = AppUser.LoggedInUser.Password
            Else
                credentials.UserName.UserName = Environment.UserName
            End If
            Return credentials
        End Function

    End Class

End Namespace
