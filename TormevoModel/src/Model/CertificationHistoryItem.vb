Namespace Tormevo.Model
    ''' <summary>
    ''' One certification of an individual as the certification history lists it.
    ''' </summary>
    Public Class CertificationHistoryItem
        Public Property CertificationID As Integer
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property WicCategory As WicCategory
        Public Property IsHighRisk As Boolean
        Public Property PriorityLevelID As Integer
    End Class
End Namespace
