Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Income Frequency lookup value, as the view models read it.
    ''' </summary>
    Public Class IncomeFrequency
        Inherits LookupBase
    End Class
End Namespace
