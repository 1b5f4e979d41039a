Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor To Vendor Risk Analysis record, as the view models read it.
    ''' </summary>
    Public Class VendorToVendorRiskAnalysis
        Inherits ModelBase

        Public Property VendorRiskAnalysisID As Integer
        Public Property VendorID As Integer
        ''' <summary>Display name of the vendor.</summary>
        Public Property Name As String
        Public Property TotalHighRiskAssessment As Decimal
        Public Property HighRiskFlag As Boolean
        Public Property UnderInvestigation As Boolean
    End Class
End Namespace
