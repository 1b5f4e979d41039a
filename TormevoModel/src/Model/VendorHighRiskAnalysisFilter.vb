Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor High Risk Analysis Filter record, as the view models read it.
    ''' </summary>
    Public Class VendorHighRiskAnalysisFilter
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property StateID As Integer
        Public Property PeerGroupIDs As String
        Public Property GeographicAreaIDs As String
        Public Property StoreTypeIDs As String
        Public Property FormulaSupplierIDs As String
        Public Property Settings As String
        Public Property FoodInstrumentTypeIDs As String
        Public Property ExcludeVendorStatusIDs As String
    End Class
End Namespace
