Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Referral Refused Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class ReferralRefusedReason
        Inherits LookupBase
    End Class
End Namespace
