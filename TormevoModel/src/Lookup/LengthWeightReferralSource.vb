Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Length Weight Referral Source lookup value, as the view models read it.
    ''' </summary>
    Public Class LengthWeightReferralSource
        Inherits LookupBase
        ''' <summary>The source that stands for the WIC clinic itself.</summary>
        Public Property IsWICClinic As Boolean
    End Class
End Namespace
