Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' FI override payment reason lookup item.
    ''' </summary>
    Public Class FIOverridePaymentReason
        Inherits LookupBase

    End Class

End Namespace
