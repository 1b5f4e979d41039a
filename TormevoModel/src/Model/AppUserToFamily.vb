Namespace Tormevo.Model

    ''' <summary>
    ''' Links a user account to the family the user belongs to (a participant's own account).
    ''' </summary>
    Public Class AppUserToFamily
        Inherits ModelBase

        Public Property AppUserID As Integer
        Public Property FamilyID As Integer

        ''' <summary>The ID of the family the user belongs to; 0 when the user is in none.</summary>
        Public Shared Function GetAppUserToFamilyByAppUserID(AppUserID As Integer) As Integer
            Return DataServicesFactory.GetSecurityDataservice().GetAppUserToFamilyByAppUserID(AppUserID)
        End Function

    End Class

End Namespace
