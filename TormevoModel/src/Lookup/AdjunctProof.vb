Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Adjunct proof lookup item.
    ''' </summary>
    Public Class AdjunctProof
        Inherits LookupBase

    End Class

End Namespace
