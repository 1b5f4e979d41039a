Namespace Tormevo.Model

    ''' <summary>
    ''' Who a customer service issue is assigned to resolve: a role at the state agency, a local
    ''' agency or a clinic (one of the three location IDs is set).
    ''' </summary>
    Public Class CustomerServiceIssueAssignment
        Inherits ModelBase

        Public Property StateAgencyID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property ClinicID As Integer?
        Public Property AppRoleID As Integer?

        ''' <summary>The user (the one who made the assignment) of that ID.</summary>
        Public Shared Function GetPersonByID(AppUserID As Integer) As AppUser
            Return DataServicesFactory.GetSecurityDataservice().GetUser(AppUserID)
        End Function

        ''' <summary>Saves the assignment; returns it as saved (with its ID).</summary>
        Public Shared Function InsertOrUpdateCustomerServiceIssueAssignment(Assignment As CustomerServiceIssueAssignment) As CustomerServiceIssueAssignment
            Return DataServicesFactory.GetCommonDataservice().InsertOrUpdateCustomerServiceIssueAssignment(Assignment)
        End Function

    End Class

End Namespace
