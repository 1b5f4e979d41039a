Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Proof Of Pregnancy lookup value, as the view models read it.
    ''' </summary>
    Public Class ProofOfPregnancy
        Inherits LookupBase
    End Class
End Namespace
