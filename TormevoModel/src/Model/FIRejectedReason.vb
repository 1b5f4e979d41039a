Namespace Tormevo.Model
    ''' <summary>
    ''' Why a food instrument was rejected at redemption (lkFIRejectedReasonID of a rejection); the
    ''' configured list is Configuration.FIRejectedReasons.
    ''' </summary>
    Public Class FIRejectedReason
        Inherits Lookup.LookupBase

        Public Property Code As String
    End Class
End Namespace
