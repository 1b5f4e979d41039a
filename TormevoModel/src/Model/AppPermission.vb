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

    End Class

End Namespace
