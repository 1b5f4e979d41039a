Namespace Tormevo.Model

    ''' <summary>
    ''' Call list criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class CallListCriteria

        Public Property AgeInDay As Object
        Public Property AgeInMonth As Integer?
        Public Property AgeInYear As Integer?
        Public Property ClinicID As Integer?
        Public Property EffectiveDate As Date
        Public Property ID As Integer
        Public Property IsActive As Boolean
        Public Property LocalAgencyID As Integer?
        Public Property StateAgencyID As Integer?
        Public Property PriorityLevelID As Integer?
        Public Property WICCategoryID As Integer

    End Class

End Namespace
