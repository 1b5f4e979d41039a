Namespace Tormevo.Model

    ''' <summary>
    ''' Family issuance day record, as the view models read it.
    ''' </summary>
    Public Class FamilyIssuanceDay
        Inherits ModelBase

        Public Property IssuanceDay As Integer

        Public Sub New()
        End Sub

        ''' <summary>The issuance day of that day of the month.</summary>
        Public Sub New(IssuanceDay As Integer)
            Me.IssuanceDay = IssuanceDay
        End Sub

        ''' <summary>
        ''' The issuance month that holds today: from this family's issuance day (a day after the 28th
        ''' is taken as the 28th, which every month has) to the day before the next one. For the 10th,
        ''' on 5 March it is 10 February to 9 March; on 10 March, 10 March to 9 April.
        ''' </summary>
        Public Sub DetermineCurrentMonthIssuanceDays(ByRef IssuanceDayFrom As Date, ByRef IssuanceDayTo As Date)
            Dim today As Date = TormevoDate.Today
            Dim day As Integer = Math.Min(Math.Max(IssuanceDay, 1), 28)
            Dim first As New Date(today.Year, today.Month, day)
            If today < first Then first = first.AddMonths(-1)
            IssuanceDayFrom = first
            IssuanceDayTo = first.AddMonths(1).AddDays(-1)
        End Sub

        ''' <summary>The issuance month that follows the one from IssuanceDayFrom to IssuanceDayTo.</summary>
        Public Function GetNextFoodIssuanceAggregationDates(IssuanceDayFrom As Date, IssuanceDayTo As Date) As Tuple(Of Date, Date)
            Dim nextFrom As Date = IssuanceDayTo.Date.AddDays(1)
            Return New Tuple(Of Date, Date)(nextFrom, nextFrom.AddMonths(1).AddDays(-1))
        End Function

        ''' <summary>The family the issuance day is set for.</summary>
        Public Property FamilyID As Integer

    End Class

End Namespace
