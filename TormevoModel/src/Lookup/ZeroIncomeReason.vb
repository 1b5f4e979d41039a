Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Zero Income Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class ZeroIncomeReason
        Inherits LookupBase
    End Class
End Namespace
