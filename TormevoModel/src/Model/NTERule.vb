Namespace Tormevo.Model
    ''' <summary>
    ''' NTERule record, as the view models read it.
    ''' </summary>
    Public Class NTERule
        Inherits ModelBase

        Public Property Name As String
        Public Property NTEAlgorithmID As Integer
        Public Property AlgorithmFactor As Decimal
        Public Property MinimumCountToAutomaticallyAccept As String
        Public Property ActiveDate As Date
        Public Property NTEDataInputID As Integer
        Public Property SpanInDays As Integer
        Public Property AlertPercentageThreshold As Decimal
    End Class
End Namespace
