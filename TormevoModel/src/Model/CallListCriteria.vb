Namespace Tormevo.Model

    ''' <summary>
    ''' Call list criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class CallListCriteria

    End Class

End Namespace
