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
        Public Property RiskScore As Integer?
        Public Property IsActive As Boolean
        Public Property IsNoWaitList As Boolean
        Public Property HighRisk As Boolean?
        Public Property AgeInYear As Integer?
        Public Property AgeInMonth As Integer?
        Public Property AgeInDay As Integer?

        Public Shared Function GetWaitListCriteriaByID(ID As Integer) As WaitListCriteria
            Return DataServicesFactory.GetFamilyDataservice().GetWaitListCriteria(ID)
        End Function

        Public Shared Function GetWaitListCriterias(IncludeInactive As Boolean) As List(Of WaitListCriteria)
            Return DataServicesFactory.GetFamilyDataservice().GetWaitListCriterias(IncludeInactive)
        End Function

        ''' <summary>Marks the criteria inactive; False when there is none of that ID.</summary>
        Public Shared Function DeleteWaitListCriteria(ID As Integer) As Boolean
            Return DataServicesFactory.GetFamilyDataservice().DeleteWaitListCriteria(ID)
        End Function

        ''' <summary>True when active criteria of the same kind (wait list or forecast-only) already start on that date at that state agency, local agency and clinic.</summary>
        Public Shared Function WaitListCriteriaRepeated(StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?, EffectiveDate As Date, IsNoWaitList As Boolean) As Boolean
            Return GetWaitListCriterias(False).Any(Function(c) Nullable.Equals(c.StateAgencyID, StateAgencyID) AndAlso Nullable.Equals(c.LocalAgencyID, LocalAgencyID) AndAlso
                Nullable.Equals(c.ClinicID, ClinicID) AndAlso c.EffectiveDate.Date = EffectiveDate.Date AndAlso c.IsNoWaitList = IsNoWaitList)
        End Function

        Public Sub Save()
            ID = DataServicesFactory.GetFamilyDataservice().SaveWaitListCriteria(Me)
        End Sub
    End Class
End Namespace
