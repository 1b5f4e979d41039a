Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Total Income Frequency lookup value, as the view models read it.
    ''' </summary>
    Public Class TotalIncomeFrequency
        Inherits LookupBase
    End Class
End Namespace
