Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Appeal Status lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorAppealStatus
        Inherits LookupBase
    End Class
End Namespace
