Namespace Tormevo.Model
    ''' <summary>
    ''' Projection record, as the view models read it.
    ''' </summary>
    Public Class Projection
        Public Property ParticipationMonth As ParticipationMonth
        Public Property MonthDescription As String
        Public Property Current As String
        Public Property Projected As String
        Public Property FundsToSpend As String
    End Class
End Namespace
