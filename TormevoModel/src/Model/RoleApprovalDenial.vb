Namespace Tormevo.Model
    ''' <summary>
    ''' Role Approval Denial record, as the view models read it.
    ''' </summary>
    Public Class RoleApprovalDenial
        Public Property Reason As String
        Public Property DeniedItems As String
    End Class
End Namespace
