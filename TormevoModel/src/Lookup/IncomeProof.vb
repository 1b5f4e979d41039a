Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Income Proof lookup value, as the view models read it.
    ''' </summary>
    Public Class IncomeProof
        Inherits LookupBase
        ''' <summary>The choice that stands for "no proof shown".</summary>
        Public Property IsNoProof As Boolean?
    End Class
End Namespace
