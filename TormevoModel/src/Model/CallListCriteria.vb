Namespace Tormevo.Model

    ''' <summary>
    ''' Call list criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class CallListCriteria
        Inherits ModelBase

        Public Property AgeInDay As Integer?
        Public Property AgeInMonth As Integer?
        Public Property AgeInYear As Integer?
        Public Property ClinicID As Integer?
        Public Property EffectiveDate As Date
        Public Property IsActive As Boolean
        Public Property LocalAgencyID As Integer?
        Public Property StateAgencyID As Integer?
        Public Property PriorityLevelID As Integer?
        Public Property WICCategoryID As Integer
        Public Property IsWaitListForecastComponent As Boolean

        Public Shared Function GetCallListCriterias(IncludeInactive As Boolean) As List(Of CallListCriteria)
            Return DataServicesFactory.GetCommonDataservice().GetCallListCriterias().Where(Function(c) IncludeInactive OrElse c.IsActive).ToList()
        End Function

        Public Sub Save()
            ID = DataServicesFactory.GetCommonDataservice().SaveCallListCriteria(Me)
        End Sub

        ' Deleting a criterion makes it inactive; False when there is no such criterion.
        Public Shared Function DeleteCallListCriteria(ID As Integer) As Boolean
            Dim criteria As CallListCriteria = DataServicesFactory.GetCommonDataservice().GetCallListCriterias().FirstOrDefault(Function(c) c.ID = ID)
            If criteria Is Nothing Then Return False
            criteria.IsActive = False
            criteria.Save()
            Return True
        End Function

        ' True when an active criterion of the same kind already starts that day at that location.
        Public Shared Function CallListCriteriaRepeated(StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?, EffectiveDate As Date, IsWaitListForecastComponent As Boolean) As Boolean
            Return GetCallListCriterias(False).Any(Function(c) Nullable.Equals(c.StateAgencyID, StateAgencyID) AndAlso Nullable.Equals(c.LocalAgencyID, LocalAgencyID) AndAlso
                Nullable.Equals(c.ClinicID, ClinicID) AndAlso c.EffectiveDate.Date = EffectiveDate.Date AndAlso c.IsWaitListForecastComponent = IsWaitListForecastComponent)
        End Function

    End Class

End Namespace
