Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation detail search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class FundAllocationDetailSearchResult

        Public Property LastModifiedByAppUserID As Integer
        Public Property LastModifiedDate As Date

        Public Property CreatedByAppUserID As Integer
        Public Property CreatedDate As Date
    End Class

End Namespace
