Namespace Tormevo.Model
    ''' <summary>
    ''' One level of the wait list tree: one criterion of the setting that is active, under the
    ''' criteria of the levels above it, with the number of applicants meeting them all.
    ''' </summary>
    Public Class WaitListCriteriaNode
        ''' <summary>The next level down (the criterion of next priority).</summary>
        Public Property Children As List(Of WaitListCriteriaNode)
        ''' <summary>What the level takes, as shown, e.g. "WIC Category" or "Age".</summary>
        Public Property PriorityLevel As String
        Public Property ParticipationCount As Integer
        ''' <summary>The criterion of the level: WICCategory, PriorityLevel, HighRisk, RiskScore or Age.</summary>
        Public Property CriterionName As String

        ''' <summary>
        ''' The tree of the setting's active criteria, by their priority (1 first; one without a
        ''' priority after those with one): each level is the only child of the level above.
        ''' Returns the top level (empty when no criterion is active).
        ''' </summary>
        Public Shared Function CreateWaitListTree(Criteria As WaitOrCallListCriteria, Setting As WaitListCriteriaSetting) As List(Of WaitListCriteriaNode)
            Dim levels As New List(Of Tuple(Of String, String, Integer?))
            If Setting IsNot Nothing Then
                If Setting.WICCategoryActive Then levels.Add(Tuple.Create("WICCategory", "WIC Category", Setting.WICCategoryPriority))
                If Setting.PriorityLevelActive Then levels.Add(Tuple.Create("PriorityLevel", "Priority Level", Setting.PriorityLevelPriority))
                If Setting.HighRiskActive Then levels.Add(Tuple.Create("HighRisk", "High Risk", Setting.HighRiskPriority))
                If Setting.RiskScoreActive Then levels.Add(Tuple.Create("RiskScore", "Risk Score", Setting.RiskScorePriority))
                If Setting.AgeActive Then levels.Add(Tuple.Create("Age", "Age", Setting.AgePriority))
            End If
            Dim roots As New List(Of WaitListCriteriaNode)
            Dim parent As WaitListCriteriaNode = Nothing
            For Each level In levels.OrderBy(Function(l) If(l.Item3, Integer.MaxValue))
                Dim node As New WaitListCriteriaNode With {.CriterionName = level.Item1, .PriorityLevel = level.Item2, .Children = New List(Of WaitListCriteriaNode)}
                If parent Is Nothing Then roots.Add(node) Else parent.Children.Add(node)
                parent = node
            Next
            Return roots
        End Function

        ''' <summary>
        ''' Counts the applicants on the call list of the criteria's location meeting the criteria
        ''' of each level and the levels above it, writes each level's count, and returns the
        ''' count of the lowest level (all applicants of the location when there is no level).
        ''' </summary>
        Public Shared Function CalculateParticipationCount(Nodes As List(Of WaitListCriteriaNode), Criteria As WaitOrCallListCriteria, Setting As WaitListCriteriaSetting) As Integer
            Dim chain As New List(Of WaitListCriteriaNode)
            Dim level = If(Nodes, New List(Of WaitListCriteriaNode)).FirstOrDefault()
            While level IsNot Nothing
                chain.Add(level)
                level = If(level.Children, New List(Of WaitListCriteriaNode)).FirstOrDefault()
            End While
            Dim counts = DataServicesFactory.GetFamilyDataservice().GetWaitListParticipationCounts(Criteria, chain.Select(Function(n) n.CriterionName).ToList())
            For i = 0 To chain.Count - 1
                chain(i).ParticipationCount = counts(i + 1)
            Next
            Return counts.Last()
        End Function
    End Class
End Namespace
