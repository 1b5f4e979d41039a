Namespace Tormevo.Model

    ''' <summary>
    ''' Compliance buy search result: result passed between the view models and the data services.
    ''' </summary>
    Public Class ComplianceBuySearchResult

    End Class

End Namespace
