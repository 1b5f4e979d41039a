Namespace Tormevo.Model

    ''' <summary>
    ''' Age: data passed between the view models and the data services; made from a birth date it
    ''' holds the completed months of age on a day.
    ''' </summary>
    Public Class Age

        Public Property AgeInMonths As Integer
        ''' <summary>The months of age the food package goes by: completed months, as for AgeInMonths.</summary>
        Public Property FoodAgeInMonths As Integer

        Public Sub New()
        End Sub

        ''' <summary>The age today (TormevoDate).</summary>
        Public Sub New(DateOfBirth As Date)
            Me.New(DateOfBirth, TormevoDate.Today)
        End Sub

        ''' <summary>The age on AsOf: a month is completed on the day of the month of birth (or the month's last day).</summary>
        Public Sub New(DateOfBirth As Date, AsOf As Date)
            Dim months As Integer = (AsOf.Year - DateOfBirth.Year) * 12 + AsOf.Month - DateOfBirth.Month
            If months > 0 AndAlso DateOfBirth.Date.AddMonths(months) > AsOf.Date Then months -= 1
            AgeInMonths = Math.Max(months, 0)
            FoodAgeInMonths = AgeInMonths
        End Sub

        ''' <summary>The days from birth to the first birthday (365, or 366 across a 29 February): how long one counts as an infant.</summary>
        Public Shared Function GetDaysInYearToDetermineInfantWicCategory(DateOfBirth As Date) As Integer
            Return (DateOfBirth.Date.AddYears(1) - DateOfBirth.Date).Days
        End Function

        ''' <summary>Completed years of age.</summary>
        Public ReadOnly Property AgeInYears As Integer
            Get
                Return AgeInMonths \ 12
            End Get
        End Property

        ''' <summary>The age as the screens show it (the growth chart's age at conception), e.g. "2 Years and 3 Months".</summary>
        Public Overrides Function ToString() As String
            Return AgeInYears & " Years and " & (AgeInMonths - AgeInYears * 12) & " Months"
        End Function

    End Class

End Namespace
