Namespace Tormevo.Model
    ''' <summary>
    ''' One side (current or projected) of a month's projection: the figures the forecast screens chart.
    ''' </summary>
    Public Class ProjectionDetail
        Public Property NumberOfParticipants As Integer
        Public Property CostPerParticipant As Decimal
        Public Property FoodExpenditures As Decimal
        Public Property Rebates As Decimal
        Public Property FoodCost As Decimal
        Public Property SpendingLevel As Decimal
    End Class
End Namespace
