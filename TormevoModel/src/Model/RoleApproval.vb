Namespace Tormevo.Model
    ''' <summary>
    ''' Role Approval record, as the view models read it.
    ''' </summary>
    Public Class RoleApproval
        Public Property UserID As Integer
        Public Property ExactUserID As Integer
        Public Property FirstName As String
        Public Property ExactFirstName As String
        Public Property LastName As String
        Public Property ExactLastName As String
        Public Property Roles As String
        Public Property Locals As String
    End Class
End Namespace
