Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Proof Of Foster Care lookup value, as the view models read it.
    ''' </summary>
    Public Class ProofOfFosterCare
        Inherits LookupBase
    End Class
End Namespace
