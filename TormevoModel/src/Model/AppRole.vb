Namespace Tormevo.Model

    ''' <summary>
    ''' App role record, as the view models read it.
    ''' </summary>
    Public Class AppRole
        Inherits ModelBase

        Public Property IsActive As Boolean
        Public Property IsStateRole As Boolean
        Public Property Name As String
        ''' <summary>What the role grants, each with its access level.</summary>
        Public Property AppPermissions As List(Of AppPermission)

        Public Shared Function GetAllAppRoles() As List(Of AppRole)
            Return DataServicesFactory.GetSecurityDataservice().GetAllAppRoles()
        End Function

        ''' <summary>Deletes the role; False when the server refused (the role is still assigned).</summary>
        Public Function DeleteAppRole() As Boolean
            Return DataServicesFactory.GetSecurityDataservice().DeleteAppRole(ID)
        End Function

        ''' <summary>Saves the role (a new one gets its ID).</summary>
        Public Sub SaveAppRole()
            ID = DataServicesFactory.GetSecurityDataservice().SaveAppRole(Me)
        End Sub

    End Class

End Namespace
