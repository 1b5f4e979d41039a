Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' A batch group (see BatchGroups) as kept by the common data service: its display name, and
    ''' whether the process dashboards offer to restart it (IsVisible).
    ''' </summary>
    Public Class BatchGroup
        Inherits LookupBase

        Public Property IsVisible As Boolean

        ''' <summary>The batch group of that ID; Nothing when none is kept.</summary>
        Public Shared Function GetBatchGroup(ID As Integer) As BatchGroup
            Return DataServicesFactory.GetCommonDataservice().GetBatchGroup(ID)
        End Function

        ''' <summary>The batch group's display name; the group's code name when none is kept.</summary>
        Public Shared Function GetName(Group As BatchGroups) As String
            Dim kept As BatchGroup = GetBatchGroup(Group)
            Return If(kept IsNot Nothing AndAlso kept.Name IsNot Nothing, kept.Name, Group.ToString())
        End Function

        Public Sub UpdateBatchGroup()
            DataServicesFactory.GetCommonDataservice().SaveBatchGroup(Me)
        End Sub


        ''' <summary>Whether the dashboards offer to restart the group; False when none is kept.</summary>
        Public Shared Function GetIsVisible(Group As BatchGroups) As Boolean
            Dim kept As BatchGroup = GetBatchGroup(Group)
            Return kept IsNot Nothing AndAlso kept.IsVisible
        End Function

    End Class

End Namespace
