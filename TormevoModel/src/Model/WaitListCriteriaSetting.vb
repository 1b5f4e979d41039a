Namespace Tormevo.Model
    ''' <summary>
    ''' Wait List Criteria Setting record, as the view models read it.
    ''' </summary>
    Public Class WaitListCriteriaSetting
        Inherits ModelBase

        ''' <summary>
        ''' Each Active flag decides whether its criterion becomes a level of the tree that
        ''' WaitListCriteriaNode.CreateWaitListTree builds; the priority of an inactive criterion is
        ''' not read.
        ''' </summary>
        Public Property HighRiskActive As Boolean
        Public Property AgeActive As Boolean
        Public Property RiskScoreActive As Boolean
        Public Property PriorityLevelActive As Boolean
        Public Property WICCategoryActive As Boolean
        ''' <summary>
        ''' Levels are ordered by these priorities, lowest first, and a Nothing priority sorts after
        ''' every set one. For example, Age 1 and WIC category 2 put Age on top, with WIC Category
        ''' as its only child.
        ''' </summary>
        Public Property WICCategoryPriority As Integer?
        Public Property PriorityLevelPriority As Integer?
        Public Property HighRiskPriority As Integer?
        Public Property RiskScorePriority As Integer?
        Public Property AgePriority As Integer?

        Public Shared Function GetCurrentWaitListCriteriaSetting() As WaitListCriteriaSetting
            Return DataServicesFactory.GetFamilyDataservice().GetCurrentWaitListCriteriaSetting()
        End Function

        Public Shared Function GetWaitListCriteriaSettingByID(ID As Integer) As WaitListCriteriaSetting
            Return DataServicesFactory.GetFamilyDataservice().GetWaitListCriteriaSetting(ID)
        End Function
    End Class
End Namespace
