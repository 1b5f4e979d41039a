Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor High Risk Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorHighRiskReason
        Inherits LookupBase
    End Class
End Namespace
