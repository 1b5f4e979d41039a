Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Income Proof lookup value, as the view models read it.
    ''' </summary>
    Public Class IncomeProof
        Inherits LookupBase
    End Class
End Namespace
