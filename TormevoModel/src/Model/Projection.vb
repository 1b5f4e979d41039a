Namespace Tormevo.Model
    ''' <summary>
    ''' Projection record, as the view models read it.
    ''' </summary>
    Public Class Projection
        Public Property ParticipationMonth As ParticipationMonth
        Public Property MonthDescription As String
        Public Property Current As ProjectionDetail
        Public Property Projected As ProjectionDetail
        Public Property FundsToSpend As Decimal
    End Class
End Namespace
