Namespace Tormevo.Model
    ''' <summary>
    ''' Nav Dashboard Item record, as the view models read it.
    ''' </summary>
    Public Class NavDashboardItem
        Public Property AppPermission As AppPermission
        Public Property AppPermissionParentID As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property Title As String
        Public Property DisplayOrder As Integer
        Public Property Tooltip As String
        Public Property IsDeletable As Boolean
        Public Property IsExternalCommand As Boolean

        Public Property ExternalNavCommand As Object
    End Class
End Namespace
