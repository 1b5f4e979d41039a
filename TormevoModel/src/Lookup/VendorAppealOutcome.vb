Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Appeal Outcome lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorAppealOutcome
        Inherits LookupBase
    End Class
End Namespace
