' Orders CommunicationTypeGroup objects for sorting through the non-generic IComparer. Groups
' outside functional area 1 sort after those inside it and are ordered among themselves by ID.
' Area-1 groups are ordered by the group name that matches the current user's location context.
Imports System.Collections
Imports System.Collections.Generic
Imports Tormevo.Model


Public Class CommunicationTypeGroupSort
    Implements IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

        Dim c1 As CommunicationTypeGroup = x
        Dim c2 As CommunicationTypeGroup = y

        ' shouldn't have to do this, but system groups have an unusually jumbled set of IDs. Just sort them in a reasonable order instead.
        If c1.CommunicationFunctionalAreaID <> 1 AndAlso _
            c2.CommunicationFunctionalAreaID <> 1 Then
            Return New CaseInsensitiveComparer().Compare(c1.ID, c2.ID)
        End If
        ' Reached only when at least one group is in area 1; two system-defined appointment groups
        ' still fall back to ID order.
        If c1.IsSystemDefinedAppointment AndAlso c2.IsSystemDefinedAppointment Then
            Return New CaseInsensitiveComparer().Compare(c1.ID, c2.ID)
        End If
        ' Example: c1 in area 2 and c2 in area 1 returns 1, so c1 sorts after c2.
        If c1.CommunicationFunctionalAreaID <> 1 Then
            Return 1
        End If
        If c2.CommunicationFunctionalAreaID <> 1 Then
            Return -1
        End If


        Dim group1 As String = String.Empty
        Dim group2 As String = String.Empty
        If AppUser.LocationContext = LocationContext.Agency Then
            group1 = c1.LocalAgencyGroupName
            group2 = c2.LocalAgencyGroupName
        ElseIf AppUser.LocationContext = LocationContext.Clinic Then
            group1 = c1.ClinicGroupName
            group2 = c2.ClinicGroupName
        End If
        ' A context other than Agency or Clinic leaves both names empty, giving 0; a blank name
        ' sorts ahead of any named group.
        If String.IsNullOrEmpty(group1) AndAlso String.IsNullOrEmpty(group2) Then
            Return 0
        ElseIf String.IsNullOrEmpty(group1) Then
            Return -1
        ElseIf String.IsNullOrEmpty(group2) Then
            Return 1
        Else
            Return New CaseInsensitiveComparer().Compare(group1, group2)
        End If

    End Function
End Class
