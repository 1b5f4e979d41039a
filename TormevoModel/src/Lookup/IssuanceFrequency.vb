Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Issuance Frequency lookup value, as the view models read it.
    ''' </summary>
    Public Class IssuanceFrequency
        Inherits LookupBase
    End Class
End Namespace
