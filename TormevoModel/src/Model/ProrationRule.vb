Namespace Tormevo.Model
    ''' <summary>
    ''' Proration Rule record, as the view models read it.
    ''' </summary>
    Public Class ProrationRule
        Inherits ModelBase

        Public Property ProrationDescription As String
        ''' <summary>The first day of the month the rule applies to.</summary>
        Public Property StartDay As Integer

        ''' <summary>The last day of the month the rule applies to.</summary>
        Public Property EndDay As Integer

        ''' <summary>The percent of a full month's foods that the first month gives (100 full, 50 half).</summary>
        Public Property ProrationPercentage As Decimal

    End Class
End Namespace
