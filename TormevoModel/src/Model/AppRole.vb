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

    End Class

End Namespace
