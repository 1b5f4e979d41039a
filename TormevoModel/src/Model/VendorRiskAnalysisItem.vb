Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Risk Analysis Item record, as the view models read it.
    ''' </summary>
    Public Class VendorRiskAnalysisItem
        Public Property TotalHighRiskAssessment As Decimal
        Public Property UnderInvestigation As Investigation
    End Class
End Namespace
