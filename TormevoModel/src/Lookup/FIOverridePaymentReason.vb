Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' FI override payment reason lookup item.
    ''' </summary>
    Public Class FIOverridePaymentReason
        Inherits LookupBase

        Public Property SelectVendor As Vendor

    End Class

End Namespace
