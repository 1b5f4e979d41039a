Namespace Tormevo.Model

    ''' <summary>
    ''' The EBT cards issued to a family or foster child, each with its card number, and the cards
    ''' deactivated; TIssuance and TDeactivation are the WIC or the farmers' market records.
    ''' </summary>
    Public Class CardIssuanceHistory(Of TIssuance, TDeactivation)

        ''' <summary>Card number and issuance.</summary>
        Public Property CardIssuances As New List(Of Tuple(Of String, TIssuance))
        Public Property CardDeactivations As New List(Of TDeactivation)

    End Class

End Namespace
