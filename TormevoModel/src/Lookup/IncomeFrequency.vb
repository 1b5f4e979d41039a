Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Income Frequency lookup value, as the view models read it.
    ''' </summary>
    Public Class IncomeFrequency
        Inherits LookupBase
        ''' <summary>How many of these periods make a year (e.g. 12 for monthly); also the most a duration in them may be.</summary>
        Public Property CalculationFactor As Decimal
    End Class
End Namespace
