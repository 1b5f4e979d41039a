Namespace Tormevo.Model

    ''' <summary>
    ''' Reason a food instrument was rejected at redemption.
    ''' </summary>
    Public Class FIRejectedReason
        Inherits Lookup.LookupBase

        Public Property Code As String

    End Class

End Namespace
