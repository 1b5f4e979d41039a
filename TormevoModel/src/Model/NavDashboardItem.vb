Namespace Tormevo.Model
    ''' <summary>
    ''' Nav Dashboard Item record, as the view models read it.
    ''' </summary>
    Public Class NavDashboardItem
        Inherits ModelBase
        ''' <summary>The dashboard group the link shows in.</summary>
        Public Property NavDashboardGroupID As Integer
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

        ''' <summary>Stores the link; returns it as stored (with its ID).</summary>
        Public Function AddOrUpdateNavDashboardItem() As NavDashboardItem
            ID = DataServicesFactory.GetCommonDataService().SaveNavDashboardItem(Me)
            Return Me
        End Function

        Public Sub DeleteNavDashboardItem()
            DataServicesFactory.GetCommonDataService().DeleteNavDashboardItem(ID)
        End Sub
    End Class
End Namespace
