Namespace Tormevo.Model
    ''' <summary>
    ''' Peer Group record, as the view models read it.
    ''' </summary>
    Public Class PeerGroup
        Inherits ModelBase

        Public Property Name As String
        Public Property Inactive As Boolean

        ''' <summary>The active peer groups.</summary>
        Public Shared Function GetAllPeerGroups() As List(Of PeerGroup)
            Return DataServicesFactory.GetVendorDataservice().GetPeerGroups(False)
        End Function

        Public Shared Function GetAllPeerGroupsIncludingInactive() As List(Of PeerGroup)
            Return DataServicesFactory.GetVendorDataservice().GetPeerGroups(True)
        End Function

        ''' <summary>The active peer groups without the hidden MAR group the system configuration names.</summary>
        Public Shared Function GetPeerGroupsExcludingMAR() As List(Of PeerGroup)
            Dim MARID As Integer = SystemConfiguration.Current.HiddenMARPeerGroupID
            Return GetAllPeerGroups().Where(Function(g) g.ID <> MARID).ToList()
        End Function

        Public Shared Function GetPeerGroup(ID As Integer) As PeerGroup
            Return DataServicesFactory.GetVendorDataservice().GetPeerGroup(ID)
        End Function

        Public Shared Function GetCriteriaForAllPeerGroups() As List(Of PeerGroupCriteria)
            Return DataServicesFactory.GetVendorDataservice().GetPeerGroupCriteria()
        End Function

        Public Shared Function GetActiveSettings() As PeerGroupCriteriaSetting
            Return PeerGroupCriteriaSetting.GetActiveSettings()
        End Function

        ''' <summary>The name of a peer group whose criteria use the geographic area; Nothing when none does.</summary>
        Public Shared Function CheckGeographicAreaForPeerGroup(GeographicAreaID As Integer) As String
            Dim Criteria = GetCriteriaForAllPeerGroups().FirstOrDefault(Function(c) c.GeographicAreaID = GeographicAreaID)
            If Criteria Is Nothing Then Return Nothing
            Return GetPeerGroup(Criteria.PeerGroupID)?.Name
        End Function

        ''' <summary>Stores the peer group (a new one when ID is 0) with its criteria, which replace those it had; the group takes its ID, which is returned.</summary>
        Public Shared Function SavePeerGroup(Group As PeerGroup, Criteria As PeerGroupCriteria) As Integer
            Group.ID = DataServicesFactory.GetVendorDataservice().SavePeerGroup(Group, Criteria)
            If Criteria IsNot Nothing Then Criteria.PeerGroupID = Group.ID
            Return Group.ID
        End Function

        Public Sub DeletePeerGroup(Group As PeerGroup)
            DataServicesFactory.GetVendorDataservice().DeletePeerGroup(Group.ID)
        End Sub

        ''' <summary>How many vendors are currently assigned to that peer group.</summary>
        Public Shared Function GetVendorCountByPeerGroup(PeerGroupID As Integer) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetVendorCountByPeerGroup(PeerGroupID)
        End Function
    End Class
End Namespace
