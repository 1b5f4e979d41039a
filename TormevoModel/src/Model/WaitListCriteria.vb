Namespace Tormevo.Model
    ''' <summary>
    ''' Wait List Criteria record, as the view models read it.
    ''' </summary>
    Public Class WaitListCriteria
        Inherits ModelBase

        Public Property WaitListCriteriaSettingID As Integer
        Public Property StateAgencyID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property ClinicID As Integer?
        Public Property PriorityLevelID As Integer?
        Public Property WICCategoryID As Integer?
        Public Property EffectiveDate As Date
        Public Property RiskScore As Decimal
        Public Property IsActive As Boolean
        Public Property IsNoWaitList As Boolean
        Public Property HighRisk As String
        Public Property AgeInYear As Integer
        Public Property AgeInMonth As Integer
        Public Property AgeInDay As String
    End Class
End Namespace
