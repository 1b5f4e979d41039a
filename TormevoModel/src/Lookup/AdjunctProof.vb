Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Adjunct proof lookup item.
    ''' </summary>
    Public Class AdjunctProof
        Inherits LookupBase

        Public Property AdjunctProgramID As Integer

    End Class

End Namespace
