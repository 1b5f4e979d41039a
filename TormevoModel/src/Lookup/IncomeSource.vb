Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Income Source lookup value, as the view models read it.
    ''' </summary>
    Public Class IncomeSource
        Inherits LookupBase
    End Class
End Namespace
