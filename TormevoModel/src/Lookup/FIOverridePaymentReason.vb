Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' FI override payment reason lookup item.
    ''' </summary>
    Public Class FIOverridePaymentReason
        Inherits LookupBase

        ''' <summary>Whether the override names the vendor to pay (then no amount is entered).</summary>
        Public Property SelectVendor As Boolean?

    End Class

End Namespace
