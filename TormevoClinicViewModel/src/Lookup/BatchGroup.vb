Namespace Lookup

    ''' <summary>
    ''' Display side of a batch group (Model.Lookup.BatchGroups) on the process detail screens.
    ''' </summary>
    Public Class BatchGroup

        ''' <summary>
        ''' The group's enum name split into words, e.g. CreateMaroFile gives "Create Maro File".
        ''' </summary>
        Public Shared Function GetName(ByVal Group As Tormevo.Model.Lookup.BatchGroups) As String
            Return System.Text.RegularExpressions.Regex.Replace(Group.ToString(), "(?<=[a-z0-9])(?=[A-Z])", " ")
        End Function
    End Class

End Namespace
