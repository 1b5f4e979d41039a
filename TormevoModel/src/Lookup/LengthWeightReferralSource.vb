Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Length Weight Referral Source lookup value, as the view models read it.
    ''' </summary>
    Public Class LengthWeightReferralSource
        Inherits LookupBase
    End Class
End Namespace
