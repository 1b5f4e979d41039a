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
        Public Shared Function GetNavPages() As IList(Of NavPage)
            Return DataServicesFactory.GetCommonDataService().GetNavPages()
        End Function

        Public Property Icon As Object

        Public Property LinkTextWithAccessKey As Object
    End Class
End Namespace
