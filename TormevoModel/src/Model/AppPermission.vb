Namespace Tormevo.Model

    ''' <summary>
    ''' App permission record, as the view models read it.
    ''' </summary>
    Public Class AppPermission
        Inherits ModelBase

        Public Property AppPermissionCode As String
        Public Property AppPermissionParentID As Integer
        Public Property AppPermissionTypeID As Integer
        Public Property Description As String
        Public Property NavModuleID As Integer?
        Public Property NavPageID As Integer?

        ''' <summary>The permission's number, the one SecurityManager and the screens check.</summary>
        Public Property Code As Integer
        ''' <summary>What a role grants: 1 view, 2 update.</summary>
        Public Property AccessLevel As Integer
        Public Property AllowLockedFieldOverride As Boolean

    End Class

End Namespace
