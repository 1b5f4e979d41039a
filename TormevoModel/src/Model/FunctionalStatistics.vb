Namespace Tormevo.Model

    ''' <summary>
    ''' Functional statistics: result passed between the view models and the data services.
    ''' </summary>
    Public Class FunctionalStatistics

    End Class

End Namespace
