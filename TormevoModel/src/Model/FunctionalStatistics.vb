Namespace Tormevo.Model

    ''' <summary>
    ''' Functional statistics: result passed between the view models and the data services.
    ''' </summary>
    Public Class FunctionalStatistics

        Public Property AggregateTime As Integer
        Public Property AverageFunctionTime As Double?
        Public Property FunctionFrequency As String
        Public Property FunctionName As String

    End Class

End Namespace
