Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor High Risk Analysis Filter record, as the view models read it.
    ''' </summary>
    Public Class VendorHighRiskAnalysisFilter
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property StateID As Integer
        Public Property PeerGroupIDs As List(Of Integer)
        Public Property GeographicAreaIDs As List(Of Integer)
        Public Property StoreTypeIDs As List(Of Integer)
        Public Property FormulaSupplierIDs As List(Of Integer)
        Public Property Settings As VendorRiskAnalysisSetting
        Public Property FoodInstrumentTypeIDs As List(Of Integer)
        Public Property ExcludeVendorStatusIDs As List(Of Integer)
    End Class
End Namespace
