Namespace Tormevo.Model

    ''' <summary>
    ''' Certification detail record, as the view models read it.
    ''' </summary>
    Public Class CertificationDetail
        Inherits ModelBase

        Public Property EndDate As Date
        Public Property IsExtended As Boolean
        Public Property IsHighRisk As Boolean
        Public Property PriorityLevelID As Integer
        Public Property StartDate As Date
        Public Property WICCategoryID As Integer

        Public Property UpdatedEndDate As Date?
        ''' <summary>The WIC category of the certification (WICCategoryID).</summary>
        Public Property WICCategory As Lookup.WICCategory
    End Class

End Namespace
