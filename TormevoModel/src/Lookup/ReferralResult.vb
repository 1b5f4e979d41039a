Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Referral Result lookup value, as the view models read it.
    ''' </summary>
    Public Class ReferralResult
        Inherits LookupBase
    End Class
End Namespace
