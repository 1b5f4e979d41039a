Namespace Tormevo.Model

    ''' <summary>
    ''' Customer service issue search criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class CustomerServiceIssueSearchCriteria

    End Class

End Namespace
