Namespace Tormevo.Model
    ''' <summary>
    ''' Nav Page record, as the view models read it.
    ''' </summary>
    Public Class NavPage
        Inherits ModelBase

        Public Property ParentID As Integer?
        Public Property LocationType As String
        Public Property LinkText As String
        Public Property NavModuleID As Integer
        Public Property DisplayOrder As Integer
        Public Property AllowDisconnected As Boolean
        Public Property NavModule As Lookup.NavModule
        Public Property WICCategories As List(Of Lookup.WICCategory)
        Public Property View As String
        Public Property ViewModel As String
    End Class
End Namespace
