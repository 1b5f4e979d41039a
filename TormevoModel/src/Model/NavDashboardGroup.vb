Namespace Tormevo.Model
    ''' <summary>
    ''' Nav Dashboard Group record, as the view models read it.
    ''' </summary>
    Public Class NavDashboardGroup
        Inherits ModelBase

        Public Property DisplayOrder As Integer
        Public Property NavDashboardItems As List(Of NavDashboardItem)
        Public Property Title As String
        Public Property Icon As String
        Public Property DashboardTypeID As Integer
        Public Shared Function GetAllNavDashboardGroups() As List(Of NavDashboardGroup)
            Return DataServicesFactory.GetCommonDataService().GetAllNavDashboardGroups()
        End Function
    End Class
End Namespace
