Namespace Tormevo.Model
    ''' <summary>
    ''' Projection record, as the view models read it.
    ''' </summary>
    Public Class Projection
        ''' <summary>
        ''' One month of the forecast, pairing the current figures with the projected ones.
        ''' </summary>
        Public Property ParticipationMonth As ParticipationMonth
        Public Property MonthDescription As String
        ''' <summary>
        ''' Current and Projected are separate ProjectionDetail objects, and each one is Nothing
        ''' until it is set.
        ''' </summary>
        Public Property Current As ProjectionDetail
        Public Property Projected As ProjectionDetail
        Public Property FundsToSpend As Decimal
        Public Property IsMonthClosed As Boolean
        Public Property TargetedSpendingLevel As Decimal
        Public Property Variation As Decimal
        Public Property AdditionalParticipants As Integer
        Public Property IncreasedCostPerParticipant As Decimal
    End Class
End Namespace
