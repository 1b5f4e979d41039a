Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Future Issuance Status record, as the view models read it.
    ''' </summary>
    Public Class IndividualFutureIssuanceStatus
        Public Property MonthDescription As String
        Public Property StatusDescription As String
    End Class
End Namespace
