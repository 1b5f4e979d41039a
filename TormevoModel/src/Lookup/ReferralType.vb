Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Referral Type lookup value, as the view models read it.
    ''' </summary>
    Public Class ReferralType
        Inherits LookupBase

        Public Property IsSystemDefined As Boolean
    End Class
End Namespace
