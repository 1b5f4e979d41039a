Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysis
        Public Property StartDate As Date?
        Public Property EndDate As Date?
        Public Property AnalysisDate As Date
        Public Property VendorRiskAnalysisSettingsID As Integer
        Public Property VendorRiskAnalysisFISettingsID As Integer
        Public Property VendorToVendorRiskAnalysis As VendorToVendorRiskAnalysis
    End Class
End Namespace
