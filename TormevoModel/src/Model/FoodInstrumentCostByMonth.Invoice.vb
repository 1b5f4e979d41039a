Namespace Tormevo.Model
    ''' <summary>
    ''' The paid food cost of one participation month.
    ''' </summary>
    Partial Public Class FoodInstrumentCostByMonth

        ''' <summary>The first day of the participation month.</summary>
        Public Property MonthStartDate As Date
        ''' <summary>The amount paid for the month's food instruments.</summary>
        Public Property FoodCost As Decimal

    End Class
End Namespace
