Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Residence Proof lookup value, as the view models read it.
    ''' </summary>
    Public Class ResidenceProof
        Inherits LookupBase
    End Class
End Namespace
