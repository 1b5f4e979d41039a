Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis FIType record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysisFIType
        Inherits ModelBase

        Public Property Details As List(Of VendorRiskAnalysisFITypeDetail)
        Public Property Selected As Boolean
    End Class
End Namespace
