Namespace Tormevo.Model
    ''' <summary>
    ''' The figures an EBCI (food cost) invoice is calculated from: the food instruments paid in the
    ''' invoiced range, the rebates invoiced in it, and the paid food cost month by month.
    ''' </summary>
    Partial Public Class EBCICalculationResult

        ''' <summary>The amount paid for the food instruments redeemed in the range.</summary>
        Public Property RedeemedFoodCost As Decimal
        ''' <summary>The rebates invoiced to formula suppliers in the range (paper instruments).</summary>
        Public Property RebatesInvoiceCost As Decimal
        ''' <summary>How many food instruments were paid in the range.</summary>
        Public Property FoodInstrumentCount As Integer
        ''' <summary>The paid food cost of each participation month.</summary>
        Public Property MonthlyFoodBreakdown As List(Of FoodInstrumentCostByMonth)

        ''' <summary>The amount paid for the EBT purchases redeemed in the range.</summary>
        Public Property EBTRedeemedFoodCost As Decimal
        ''' <summary>The rebates invoiced to formula suppliers in the range (EBT).</summary>
        Public Property EBTRebatesInvoiceCost As Decimal
        ''' <summary>How many households made the EBT purchases.</summary>
        Public Property HouseholdCount As Integer
        ''' <summary>How many EBT cards the purchases were made with.</summary>
        Public Property EBTCardCount As Integer
        ''' <summary>The paid EBT food cost of each participation month.</summary>
        Public Property EBTMonthlyFoodBreakdown As List(Of FoodInstrumentCostByMonth)

        ''' <summary>The invoice figures of the state agency's food instruments paid from StartDate to EndDate.</summary>
        Public Shared Function GetEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As EBCICalculationResult
            Return DataServicesFactory.GetFinanceDataService().GetEBCICalculationResult(StartDate, EndDate, StateAgencyID, ParticipationMonthID)
        End Function

        ''' <summary>The invoice figures of the state agency's EBT purchases paid from StartDate to EndDate.</summary>
        Public Shared Function GetEBTEBCICalculationResult(StartDate As Date, EndDate As Date, StateAgencyID As Integer, ParticipationMonthID As Integer) As EBCICalculationResult
            Return DataServicesFactory.GetFinanceDataService().GetEBTEBCICalculationResult(StartDate, EndDate, StateAgencyID, ParticipationMonthID)
        End Function

        ''' <summary>The food cost of the month starting on MonthStartDate in the breakdown; 0 when the month is not in it.</summary>
        Public Shared Function GetTotalFoodCostForMonth(Breakdown As List(Of FoodInstrumentCostByMonth), MonthStartDate As Date) As Decimal
            If Breakdown Is Nothing Then Return 0D
            Return Breakdown.Where(Function(b) b.MonthStartDate.Date = MonthStartDate.Date).Sum(Function(b) b.FoodCost)
        End Function

    End Class
End Namespace
