Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor To Vendor Risk Analysis record, as the view models read it.
    ''' </summary>
    Public Class VendorToVendorRiskAnalysis
    End Class
End Namespace
