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

        ''' <summary>The dashboard groups, with their links, shown to the user at the location (0 for the levels not in use).</summary>
        Public Function GetNavDashboardGroupsForUser(AppUserID As Integer, StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of NavDashboardGroup)
            Return DataServicesFactory.GetCommonDataService().GetNavDashboardGroupsForUser(AppUserID, StateAgencyID, LocalAgencyID, ClinicID)
        End Function

        ''' <summary>Stores the group (not its links); returns it as stored (with its ID).</summary>
        Public Function AddOrUpdateNavDashboardGroup() As NavDashboardGroup
            ID = DataServicesFactory.GetCommonDataService().SaveNavDashboardGroup(Me)
            Return Me
        End Function

        ''' <summary>Removes the group and its links.</summary>
        Public Sub DeleteNavDashboardGroup()
            DataServicesFactory.GetCommonDataService().DeleteNavDashboardGroup(ID)
        End Sub
    End Class
End Namespace
