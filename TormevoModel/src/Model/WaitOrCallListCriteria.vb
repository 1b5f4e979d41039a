Namespace Tormevo.Model
    ''' <summary>
    ''' The criteria of a wait list or of a call list, read the same way: the location (state
    ''' agency, local agency or clinic) and the applicants it takes (WIC category, priority level,
    ''' high risk, risk score, age not over years/months/days).
    ''' </summary>
    Public Class WaitOrCallListCriteria
        Public Property StateAgencyID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property ClinicID As Integer?
        Public Property WICCategoryID As Integer?
        Public Property PriorityLevelID As Integer?
        Public Property HighRisk As Boolean?
        Public Property RiskScore As Integer?
        Public Property AgeInYear As Integer?
        Public Property AgeInMonth As Integer?
        Public Property AgeInDay As Integer?

        Public Sub New()
        End Sub

        ''' <summary>The criteria of a wait list.</summary>
        Public Sub New(Criteria As WaitListCriteria)
            StateAgencyID = Criteria.StateAgencyID
            LocalAgencyID = Criteria.LocalAgencyID
            ClinicID = Criteria.ClinicID
            WICCategoryID = Criteria.WICCategoryID
            PriorityLevelID = Criteria.PriorityLevelID
            HighRisk = Criteria.HighRisk
            RiskScore = Criteria.RiskScore
            AgeInYear = Criteria.AgeInYear
            AgeInMonth = Criteria.AgeInMonth
            AgeInDay = Criteria.AgeInDay
        End Sub

        ''' <summary>The criteria of a call list (it has no high risk or risk score).</summary>
        Public Sub New(Criteria As CallListCriteria)
            StateAgencyID = Criteria.StateAgencyID
            LocalAgencyID = Criteria.LocalAgencyID
            ClinicID = Criteria.ClinicID
            WICCategoryID = If(Criteria.WICCategoryID > 0, Criteria.WICCategoryID, CType(Nothing, Integer?))
            PriorityLevelID = Criteria.PriorityLevelID
            AgeInYear = Criteria.AgeInYear
            AgeInMonth = Criteria.AgeInMonth
            AgeInDay = Criteria.AgeInDay
        End Sub
    End Class
End Namespace
