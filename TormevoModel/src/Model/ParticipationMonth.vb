Namespace Tormevo.Model
    ''' <summary>
    ''' Participation Month record, as the view models read it.
    ''' </summary>
    Public Class ParticipationMonth
        Inherits ModelBase

        ''' <summary>
        ''' Month and Year are read from StartDate alone, so a participation month is named by the
        ''' calendar month it starts in.
        ''' </summary>
        Public Property StartDate As Date
        Public Property Description As String
        Public Property EndDate As Date
        ''' <summary>
        ''' DaysInMonth is stored as loaded; nothing here derives it from StartDate and EndDate.
        ''' </summary>
        Public Property DaysInMonth As Integer
        Public ReadOnly Property Month As Integer
            Get
                Return StartDate.Month
            End Get
        End Property

        Public ReadOnly Property Year As Integer
            Get
                Return StartDate.Year
            End Get
        End Property

        Public Shared Function GetParticipationMonth(ParticipationMonthID As Integer) As ParticipationMonth
            ' The lookup by ID goes through the family data service, while the date lookups below
            ' go through the food data service's range query.
            Return DataServicesFactory.GetFamilyDataservice().GetParticipationMonth(ParticipationMonthID)
        End Function

        ''' <summary>The participation month holding that date.</summary>
        Public Shared Function GetParticipationMonth(Day As Date) As ParticipationMonth
            ' Any day of a month maps to that month and year; the day itself is dropped.
            Return GetByMonth(Day.Month, Day.Year)
        End Function

        Public Shared Function GetByMonth(Month As Integer, Year As Integer) As ParticipationMonth
            ' The range runs from a month to itself, so the result is its participation month, or
            ' Nothing when none is stored for it.
            Return GetInRange(Month, Year, Month, Year).FirstOrDefault()
        End Function

        ''' <summary>The participation months from FromMonth/FromYear to ToMonth/ToYear, both included.</summary>
        Public Shared Function GetInRange(FromMonth As Integer, FromYear As Integer, ToMonth As Integer, ToYear As Integer) As List(Of ParticipationMonth)
            Return DataServicesFactory.GetFoodDataService().GetParticipationMonthsInRange(FromMonth, FromYear, ToMonth, ToYear)
        End Function

        ''' <summary>The participation months of the dates' months, both included.</summary>
        Public Shared Function GetInRange(FromDate As Date, ToDate As Date) As List(Of ParticipationMonth)
            ' Only the months and years of the dates count, so a mid-month FromDate still brings
            ' in its whole first month.
            Return GetInRange(FromDate.Month, FromDate.Year, ToDate.Month, ToDate.Year)
        End Function

    End Class
End Namespace
