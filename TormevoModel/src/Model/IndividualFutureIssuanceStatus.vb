Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Future Issuance Status record, as the view models read it.
    ''' </summary>
    Public Class IndividualFutureIssuanceStatus
    End Class
End Namespace
