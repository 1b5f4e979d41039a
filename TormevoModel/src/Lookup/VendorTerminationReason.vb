Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Termination Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorTerminationReason
        Inherits LookupBase
    End Class
End Namespace
